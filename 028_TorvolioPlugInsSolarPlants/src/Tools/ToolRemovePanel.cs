/*
 * One-point tool that switches single panels of existing solar plants by clicking. The constructor
 * collects each plant's panel polygons keyed by plant Guid, pushes a panel constraint and creates
 * the CursorChoosePanel cursor. Setting CurrentPoly clears the per-view cache and rebuilds a thin
 * slab solid around the polygon, exposed as CursorSolid. On a click, the Guid map leads to the
 * plant owning the current polygon, whose panel at the polygon center is toggled and updated.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CySolid;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.PlugIns.SolarPlants.PartsList;

namespace Torvolio.PlugIns.SolarPlants.Tools
{
  public class ToolRemovePanel : ToolOnePoint
  {
    #region fields

    // data panels which can be handled by the choose tool
    private Dictionary<Guid, Poly3List> mPanels;

    // the polygon under the mouse cursor
    private Poly3 mCurPoly;
    /// <summary>
    /// Polygon recorded per view map the cursor entered; cleared whenever CurrentPoly changes.
    /// </summary>
    private readonly IDictionary<IViewMapGeo, Poly3> mViewMapPoly =
      new Dictionary<IViewMapGeo, Poly3>();

    private Solid mCursorSolid;

    /// <summary>
    /// Offset on each side of the panel plane, so the cursor slab is 0.3 thick in all.
    /// </summary>
    private const double THICKNESS = 0.15;
    #endregion

    // create the choose tool 
    public ToolRemovePanel
    (Document doc, BFoil foil) 
      : base(doc, foil, null, null, default(Tool.ExclusiveMode))
    {
      restrictToWorkingPlane = false;

      // Panel polygons are collected once, at construction.
      DeterminePlants();
      mCurPoly = null;

      // add a tool constraint
      ToolConstraintStack.Push(new ToolConstraintPanel());

      cursor = new CursorChoosePanel(this);
    }

    // some properties to be accessed by the CursorChoosePanel class
    internal Poly3 CurrentPoly
    {
      get { return mCurPoly; }
      set
      {
        // Compared by reference: setting the same polygon again leaves cache and solid untouched.
        if (mCurPoly != value)
        {
          mCurPoly = value;
          mViewMapPoly.Clear();
          UpdateCursorSolid();
        }
      }
    }

    internal Dictionary<Guid, Poly3List> Panels
    {
      get { return mPanels; }
    }
    internal BaseSolarPlant CurrentPlant
    {
      get
      {
        return FindBaseSolarPlant();
      }
    }

    internal Torvolio.CySolid.Solid CursorSolid
    {
      get { return mCursorSolid; }
    }
    internal Vector3 CursorSolidPos
    {
      get
      {
        // Polygon center lowered to the solid's minimum z; zero vector when polygon or solid is
        // missing.
        if (mCurPoly != null && mCursorSolid != null)
        {
          Vector3 centerPos = mCurPoly.GetCenter();
          IBounds bounds = mCursorSolid.GetBounds();
          centerPos.z = bounds.BoxMin.z;
          return centerPos;
        }
        else
        {
          return Vector3.zeroVector;
        }
      }
    }
    internal IDictionary<IViewMapGeo, Poly3> ViewMapPolys
    {
      get { return mViewMapPoly; }
    } 

    // this method is called when we are overmoving a different view
    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      // Each view map is recorded once; later passes over the same view keep its entry.
      if(!mViewMapPoly.ContainsKey(viewMap))
      {
        AddViewMap(viewMap);
      }
    }
    public override void SetStatusbarText()
    {
      Torvolio.CyCore.Application.StatusbarText = Strings.strStatusToolChoosePanel;
    }
    // mouse click
    protected override Tool.Result TransferPoint(Vector3 point)
    {
      base.TransferPoint (point);

      if (mCurPoly != null)
      {
        BaseSolarPlant plant = FindBaseSolarPlant();
        // TogglePanelState decides by the polygon center, and only a true result triggers the
        // update; FinalizeUpdate and DebugSave run even if the update throws.
        if (plant != null && plant.TogglePanelState(mCurPoly.GetCenter()))
        {
          bool oldState = plant.InitializeUpdate();
          try
          {
            plant.UpdateSolarPlant(false, false, true, false);
          }
          finally
          {
            plant.FinalizeUpdate(oldState);
            SolarPlants.DebugSave(plant);
          }

          return Result.Ok;
        }
      }
      return Result.Nothing;
    }

    #region private methods
    private void DeterminePlants()
    {
      if (mPanels == null)
      {
        mPanels = new Dictionary<Guid, Poly3List>();
      }
      else
      {
        mPanels.Clear();
      }
      if (document == null) return;

      // Only plants lying directly in foils of the document group are collected; a Guid seen twice
      // would make Add throw.
      foreach (IBaseObject obj in document.DocumentGroup.BaseObjectList)
      {
        BFoil foil = obj as BFoil;
        if (foil != null)
        {
          foreach (IBaseObject o in foil.BaseObjectList)
          {
            BaseSolarPlant plant = o as BaseSolarPlant;
            if (plant != null)
              mPanels.Add(plant.ObjectGuid, plant.GetPanelPolys(false));
          }
        }
      }
    }
    
    private void AddViewMap(IViewMapGeo aViewMap)
    {
      ViewMap2D viewMap = aViewMap as ViewMap2D;
      ViewMan2D viewMan = aViewMap.ViewMan as ViewMan2D;

      bool ok = viewMap != null && viewMan != null;

      // Only a 2D view map with a 2D view manager stores the current polygon; other views store
      // null.
      if (mCurPoly != null && ok)
      {
        mViewMapPoly.Add(aViewMap, mCurPoly);
      }
      else
      {
        mViewMapPoly.Add(aViewMap, null);
      }
    }
    private BaseSolarPlant FindBaseSolarPlant()
    {
      if (mCurPoly == null) return null;

      Guid guid = Guid.Empty;
      // The first plant whose list holds the polygon wins; with no match Guid.Empty leads to a
      // null result.
      foreach (KeyValuePair<Guid, Poly3List> kvp in mPanels)
      {
        if (kvp.Value.IndexOf(mCurPoly) >= 0)
        {
          guid = kvp.Key;

          break;
        }
      }

      BaseSolarPlant plant = null;
      if (guid != Guid.Empty)
      {
        plant = document.FindBaseObjectByGuid(guid) as BaseSolarPlant;
      }

      return plant;
    }
    private void UpdateCursorSolid()
    {
      // The old solid is disposed first; a missing or invalid polygon leaves no solid.
      if (mCursorSolid != null)
      {
        mCursorSolid.Dispose();
        mCursorSolid = null;
      }

      if (mCurPoly == null || !mCurPoly.IsValid) return;

      Poly3 polyTop = new Poly3(mCurPoly);
      // The polygon is moved into its own plane's frame so the offsets run along the plane normal,
      // then both copies are moved back.
      Matrix4 poly2dTrans = polyTop.GetPolygonPlane().CreateInverseMatrix();
      polyTop.Transform(poly2dTrans);

      Poly3 polyBottom = new Poly3(polyTop);
      polyTop.Translate(0.0, 0.0, -THICKNESS);
      polyBottom.Translate(0.0, 0.0, THICKNESS);

      // Transform the polygon poly back
      polyTop.Transform(poly2dTrans.Inverse());
      polyBottom.Transform(poly2dTrans.Inverse());

      mCursorSolid = new Solid();
      mCursorSolid.PolyBox(polyTop, polyBottom);
    }
    #endregion
  }
}
