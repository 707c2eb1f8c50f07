/*
 * Supplies the shape-dormer specifics to the one-point dormer tool: the object and properties
 * types, construction of BaseDormerShape from a property list, and a pick buffer of roof surfaces.
 * CreateSufaceBuffer fills mSurfaces, which PickRoofSurface then searches, so picking sees only
 * what the last buffer build collected.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa;
using Cursor = Torvolio.CyCore.Cursors.Cursor;





namespace Torvolio.PlugIns.RoofConstruction
{
  /// <summary>
  /// tool for create Dormers
  /// </summary>
  public class ToolDormerShapeOnePoint : DormerToolOnePoint
  {

    /// <summary>
    /// 
    /// </summary>
    /// <param name="doc"></param>
    /// <param name="foil"></param>
    /// <param name="undoText"></param>
    /// <param name="cursor"></param>
    /// <param name="exclusiveMode"></param>
    public ToolDormerShapeOnePoint(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
      eDormerTypes dormerType
      )
      : base(doc, foil, undoText, cursor, exclusiveMode, dormerType)
    {
    }


    #region IMPLEMENT Abstract Dormer overrides


    /// <summary>
    /// implement 
    /// </summary>
    protected override BaseDormer NewDormer(Vector2 refPoint, RoofSection pickedSection, BasePropertiesCollList propsList,
      bool cursorring
      )
    {
      // Marks each DormerShapeProperties entry with the cursoring flag and leaves other entries
      // untouched. The same list can then build a preview (true) or a real dormer (false).
      foreach (BaseProperties prop in propsList)
      {
        DormerShapeProperties lProps = prop as DormerShapeProperties;
        if (lProps != null)
          lProps.IsCursoring = cursorring;
      }

      return new BaseDormerShape(document, pickedSection, cursorring, propsList);
    }

    /// <summary>
    /// implement 
    /// </summary>
    protected override void CreateSufaceBuffer()
    {
      try
      {
        mSurfaces = new List<AECRoofSurface>();

        // get list of normal RoofSurface
        System.Type tDormerO = typeof(BaseDormerShape);
        // Keeps only roof surfaces on this foil that belong to no BaseDormerShape and have a
        // RoofSurface; every other object is skipped.
        foreach (IBaseObject baseObject in this.foil.BaseObjectList)
        {
          BaseRoofSurface surface = baseObject as BaseRoofSurface;
          if (surface != null)
          {
            AECElement parent = (AECElement)surface.FindParent(tDormerO);
            if (((parent == null) && (surface.RoofSurface != null)))
              mSurfaces.Add(surface);
          }
        }
      }
      catch (Exception ex)
      {
        // On error the buffer keeps the surfaces that were added before the failure.
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }


    /// <summary>
    /// 
    /// </summary>
    /// <param name="viewRay"></param>
    /// <param name="outInterPt"></param>
    /// <returns></returns>
    protected override AECRoofSurface PickRoofSurface(Ray viewRay, ref Vector3 outInterPt)
    {
      base.PickRoofSurface(viewRay, ref outInterPt);
      // The returned surface and outInterPt come from the buffered surfaces, so dormer surfaces
      // are never returned as hosts.
      return BaseRoofShape.PickRoofSurface(mSurfaces, viewRay, ref outInterPt);
    }



    /// <summary>
    /// implement abstract property 
    /// </summary>
    protected override System.Type DormerObjectType
    {
      get { return typeof(BaseDormerShape); }
    }
    /// <summary>
    /// implement abstract property 
    /// </summary>
    protected override System.Type DormerPropertiesType
    {
      get { return typeof(DormerShapeProperties); }
    }


    #endregion



  }

}
