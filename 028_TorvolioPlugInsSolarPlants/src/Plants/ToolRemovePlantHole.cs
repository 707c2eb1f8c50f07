using System;
using System.Collections.Generic;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
  /// <summary>
  /// Tool takes a point and removes the removes any Poly3 our base list that might contains this point
  /// </summary>
  public class ToolRemovePlantHole : ToolOnePoint
  {
    #region Member

    /// <summary>
    /// Half of the cursor solid's thickness: a hole at z = 2.0 gives a prism from z 1.75 to 2.25.
    /// </summary>
    const double upDownOffset = 0.25;

    /// <summary>
    /// Snapshot of copies of every plant's holes, keyed by plant guid, taken when the tool is
    /// built; holes added later are not listed.
    /// </summary>
    Dictionary<Guid,  Poly3List> areaHoles;
    Poly3 currentPoly = null;
    private Solid cursorSolid;
    readonly IDictionary<IViewMapGeo, Poly3> viewMapPolys = new Dictionary<IViewMapGeo, Poly3>();
    #endregion

    #region Construction

    /// <summary>
    /// The hole snapshot is taken before the constraint is pushed, since the constraint reads
    /// AreaHoles.
    /// </summary>
    public ToolRemovePlantHole(Document doc, BFoil foil)
      : base(doc, foil, null, null, default(Tool.ExclusiveMode))
    {
      restrictToWorkingPlane = false;

      //fill our dictionary of items that in theory could be deleted
      this.FillAreaHoles();

      //show what we are about to delete
      this.currentPoly = null;

      //push the custom constraint
      this.ToolConstraintStack.Push(new ToolConstraintPlantHole());

      //set a cursor that leaves axes visible
      cursor = new CursorChoosePlantHole(this);
    }

    #endregion



    #region Properties

    /// <summary>
    /// Changing the value drops the cached per-view polys and rebuilds the cursor solid; setting
    /// the same reference does nothing.
    /// </summary>
    internal Poly3 CurrentPoly
    {
      get { return this.currentPoly; }
      set
      {
        if (this.currentPoly != value)
        {//reset poly and screen representation
          this.currentPoly = value;

          //reset view map representation
          this.viewMapPolys.Clear();

          this.CreateNewCursorWindow();
        }
      }
    }

    internal Dictionary<Guid, Poly3List> AreaHoles { get { return areaHoles; } }

    internal BaseSolarPlant CurrentPlant { get { return this.GetCurrentPlant(); } }

    internal Solid CursorSolid { get { return this.cursorSolid; } }

    /// <summary>
    /// X and y come from the hole's center, z from the bottom of the cursor solid; zeroVector
    /// stands for "nothing chosen".
    /// </summary>
    internal Vector3 CursorSolidPos
    {
      get
      {
        if (this.currentPoly != null && this.cursorSolid != null)
        {
          Vector3 result = this.currentPoly.GetCenter();
          Torvolio.CyVisu.Public.IBounds bounds = this.cursorSolid.GetBounds();
          result.z = bounds.BoxMin.z;

          return result;
        }

        return Vector3.zeroVector;
      }
    }

    public IDictionary<IViewMapGeo, Poly3> ViewMapPolys { get { return this.viewMapPolys; } }

    #endregion

    /// <summary>
    /// Each view is added once; after CurrentPoly changes the cache is empty and each view is added
    /// again.
    /// </summary>
    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      //create a window only if we haven't created one before
      if (!this.viewMapPolys.ContainsKey(viewMap))
      {
        this.AddNewCursorMaskPolyWindow(viewMap);
      }
    }


    #region Tool Interface

    public override void SetStatusbarText()
    {
      Torvolio.CyCore.Application.StatusbarText = Torvolio.PlugIns.SolarPlants.Resources.Strings.strStatusToolChoosePoly2D;
    }

    protected override Result TransferPoint(Vector3 point)
    {
      //point was checked for non null when changing poly, so don't bother to redo it here
      base.TransferPoint(point);
      if (this.currentPoly != null)
      {
        var plant = this.GetCurrentPlant();
        if (plant != null)
        {
          //get list of base objects by guid
          var index = -1;
          // CurrentPoly is a copy from the snapshot, so the stored hole is found by point equality
          // and not by reference.
          for (int i = 0; i < plant.UserPlantHoles.Count; i++)
          {
            if (plant.UserPlantHoles[i].AllPointsEqual(this.currentPoly, true))
            {
              index = i;
              break;
            }
          }

          //remove poly
          if (index >= 0)
          {

            var initState = plant.InitializeUpdate();
            // FinalizeUpdate and publishing run even when removal or update throws, so the
            // begin/end bracket is always closed; the exception still reaches the caller.
            try
            {
              plant.UserPlantHoles.RemoveAt(index);
              plant.UpdateSolarPlant(false, false, true, false);
            }
            finally
            {
              plant.FinalizeUpdate(initState);

              SolarPlants.UpdatePartsList(plant);
            }

            // The snapshot is not refreshed, so the removed hole stays listed in AreaHoles for
            // this tool's lifetime.
            return Result.Success;
          }

        }
      }

      return Result.Repeat;
    }

    #endregion

    #region Private methods

    /// <summary>
    /// fills the dictionary of all object guids and their corresponding poly arrays in the current
    /// document.
    /// </summary>
    private void FillAreaHoles()
    {
      if (this.areaHoles == null)
      {
        this.areaHoles = new Dictionary<Guid, Poly3List>();
      }
      else
      {
        this.areaHoles.Clear();
      }

      if (document == null)
      {
        return;
      }
            
      //iterate through all base objects and process yield the foils, so we get all 
      //containing groups avoid the dependency layer, cause these are static objects
      foreach (var obj in document.DocumentGroup.BaseObjectList)
      {
        BFoil foil = obj as BFoil;
        if (foil != null)
        {
          //get the solar plants
          foreach (var plant in foil.BaseObjectList)
          {
            var solar = plant as BaseSolarPlant;
            if (solar != null && (solar.UserPlantHoles != null))
            {
              // A copy is stored, so editing the plant's own list does not change this snapshot.
              this.areaHoles.Add(solar.ObjectGuid, solar.UserPlantHoles.Copy());
            }
          }
        }
      }
    }

    private void AddNewCursorMaskPolyWindow(IViewMapGeo viewMap)
    {
      var viewMapGeo = viewMap as ViewMap2D;
      var viewMan = viewMap.ViewMan as ViewMan2D;

      //create a window only if we haven't created one before
      var containsViewMap = (viewMapGeo != null && viewMan != null);
      // A view that is not 2D is still recorded with null, so ModifyCursorOnReplace does not try
      // it again.
      if (this.currentPoly != null && containsViewMap)
      { 
        this.viewMapPolys.Add(viewMap, this.currentPoly);
      }
      else
      {
        this.viewMapPolys.Add(viewMap, null);
      }
    }

    private BaseSolarPlant GetCurrentPlant()
    {
      if (this.currentPoly == null) return null;

      Guid guid = Guid.Empty;

      //get the grouitd of the base object containing the alignment hit
      foreach (var entry in this.areaHoles)
      {
        // IndexOf here matches the snapshot entry that CurrentPoly came from.
        if (entry.Value.IndexOf(this.currentPoly) >= 0)
        {
          guid = entry.Key;
          break;
        }
      }

      BaseSolarPlant solarPlant = null;
      // An empty guid means no plant owns the poly, so no document lookup is made.
      if(guid != Guid.Empty )
        solarPlant = document.FindBaseObjectByGuid(guid) as BaseSolarPlant;

      return solarPlant;
    }

    private void CreateNewCursorWindow()
    {
      //create a new cursor window
      if (this.cursorSolid != null)
      {
        // The old solid is disposed before any early return so a stale cursor never stays.
        this.cursorSolid.Dispose();
        this.cursorSolid = null;
      }

      if (this.currentPoly == null || this.currentPoly.IsValid == false) return;


      //copy the poly
      Poly3 backPoly = new Poly3(this.currentPoly);
      Poly3 frontPoly = new Poly3(this.currentPoly);

      // Offsets run along world z and not along the hole's normal, so on a tilted roof the solid
      // is a z-sheared prism.
      backPoly.Translate(0.0, 0.0, -upDownOffset);
      frontPoly.Translate(0.0, 0.0, upDownOffset);
      
      //then connect it with a solid so we can do some point_in_polygon on our icon
      this.cursorSolid = new Solid();
      this.cursorSolid.PolyBox(backPoly, frontPoly);
    }

    #endregion
  }
}
