/*
 * Builds a grid row element whose solids are the base array geometry, a triangular marker cut-out
 * at the row start and, optionally, horizontal profiles swept along the field borders.
 * OnApplyingData compares incoming row properties with the current ones and stores the height
 * delta and an ignore-openings toggle. OnAppliedData then resizes the parent grid's cross grid,
 * pushes the openings flag to the fields and rebuilds the parent's visualization. Contour gives a
 * flat width-by-height rectangle. The row marker material is kept at index 0 of the visualization
 * materials.
 */
using System;
using System.Linq;
using Brivelin.CyMath;

using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Collections;

using Brivelin.CySolid;
using Brivelin.CySolid.Elements;
using Brivelin.CySolid.Elements.Owned;

using Brivelin.CyRoof.Elements;

using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Surfaces;

using Brivelin.CyCore;
using Brivelin.CyCore.Grids;
using Brivelin.CyCore.Visualize;
using Brivelin.CyCore.Materials;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Element.Owned;
using Brivelin.CyCore.PluginCustomizing;

namespace Brivelin.CyAEC.Elements
{
  [Serializable]
  public class BaseGridRowElement : BaseGridArrayElement, ISurfaceAreaDisplayElement
  {
    /// <summary>
    /// Incoming height minus current height, set in OnApplyingData and read in OnAppliedData; a
    /// value within 0.00001 of zero means no cross-grid resize.
    /// </summary>
    private double rowIgnoreHeightChanged = 0;
    /// <summary>
    /// True when the incoming IgnoreOpenings differs from the current one; cleared once the fields
    /// are updated.
    /// </summary>
    private bool   rowIgnoreOpeningsChanged = false;

    #region Constructors
    /// \brief Constructor
    /// \param doc Aktuelle Dokument
    /// \param propsList Liste mit PropertiesList
    public BaseGridRowElement(Document doc,
                              BasePropertiesCollList propsList,
                              GridOrientation orientation,
                              GridRowBase row)

     : base(doc, propsList, orientation, row)
    {
      // OnDeserializationFinished replaces index 0, so the marker material must stay first in the
      // list.
      visualizationMaterials.Add(AECManager.RowMarkerMaterial.VisuMaterial);
    }

    public BaseGridRowElement(BaseGridRowElement source)
      : base(source)
    {
    }

    protected BaseGridRowElement(System.Runtime.Serialization.SerializationInfo info,
                                 System.Runtime.Serialization.StreamingContext context)
      : base(info, context)
    { }
    #endregion

    public override object CloneUndo()
    {
      // Unlike Clone, no new objectGuid is assigned here.
      return new BaseGridRowElement(this);
    }

    public override object Clone()
    {
      // A fresh objectGuid keeps the copy distinct from its source.
      return new BaseGridRowElement(this) { objectGuid = Guid.NewGuid() };
    }

    public override void ConstructSolidGeometry()
    {
      base.ConstructSolidGeometry();

      Solid tempCutOut = new Solid();
      Poly3 tempPoly = new Poly3();
      // The marker triangle uses the first points of both border lines plus a third point shifted
      // along x and placed at the first field's centre y and z.
      Line3 border = new Line3(fieldArray.BorderLines[0].p1, fieldArray.BorderLines[1].p1);
      Vector3 firstPoint = new Vector3(fieldArray.GridFields[0].Center);

      tempPoly.Points.Add(border.p2);
      tempPoly.Points.Add(border.p1);

      double halfwayPoint = border.p1.x;

      // The x shift depends on the first field's width: 0.3 gives 0.2, 0.45 gives 0.225 (half the
      // width), and 0.8 gives 0.5.
      if (fieldArray.GridFields[0].Width < 0.4)
      {
        halfwayPoint = halfwayPoint + 0.2;
      }
      else if (fieldArray.GridFields[0].Width < 0.5)
      {
        halfwayPoint = halfwayPoint + (fieldArray.GridFields[0].Width / 2);
      }
      else
      {
        halfwayPoint = halfwayPoint + 0.5;
      }

      tempPoly.Points.Add(new Vector3(halfwayPoint, firstPoint.y, firstPoint.z));
      tempPoly.Closed = true;
      BaseGridElement parentGrid = Parent as BaseGridElement;

      // Without a parent grid, props is null and the offset stays 0.
      BaseGridProperties props = parentGrid?.Properties.GetTypedObject(typeof(BaseGridProperties), true) as BaseGridProperties;

      double offset = 0;

      if(props != null)
      {
        offset = props.Offset;
      }

      // The triangle is raised by the extrusion depth plus the grid offset, then swept by the same
      // depth along z.
      tempPoly.Translate(0, 0, DefaultOpeningExtrudeFaces + offset);

      Vector3 vec = new Vector3(0, 0, DefaultOpeningExtrudeFaces);

      tempCutOut.Sweep(tempPoly, vec, 0, 0, -1);
      // Moves the solid into world space with the parent grid's matrix, or with the field array
      // parent's matrix when there is no grid.
      tempCutOut.Transform(parentGrid != null ? parentGrid.Transformation.Matrix : fieldArray.Parent.Transformation.Matrix);

      solids.Add(tempCutOut);

      BaseGridRowElementProperties props2 = this.Props as BaseGridRowElementProperties;

      if(!string.IsNullOrEmpty(props2?.ProfileFileH))
      {
       if(props2.CreateProfiles)
       {
        if (ProfileH != null)
        {
          foreach (Line3 fieldBorder in fieldArray.FieldBorders)
          {
            // A border lying on the second border line's y (tolerance 0.00001) gets a profile only
            // if there is no parent grid or this is the grid's last row.
            if (!(Math.Abs(fieldBorder.p1.y - fieldArray.BorderLines[1].p1.y) < 0.00001) || parentGrid == null ||
                parentGrid.Rows[parentGrid.Rows.Count - 1] == this)
            {
              // The profile is scaled, turned 90 degrees about z, moved to the border start,
              // turned 90 degrees about y and lifted by its flat width. It is then shifted by
              // ProfileOffset plus the grid offset and swept along x for the border length.
              Poly3 profile = ProfileH.GetPoly3(true, Brivelin.CyMath.Util.WindingRule.Undefined);

              profile.Scale(props2.ProfileScale.x, props2.ProfileScale.y, props2.ProfileScale.z);
              profile.Rotate(profile.GetCenter(), Vector3.unitZ, Math.PI / 2.0);
              profile.Translate(fieldBorder.p1);
              profile.Rotate(profile.GetCenter(), Vector3.unitY, Math.PI / 2.0);
              profile.Translate(0.0, 0.0, profile.FlatWidth);
              profile.Translate(props2.ProfileOffset.x, props2.ProfileOffset.y, props2.ProfileOffset.z + offset);

              tempCutOut = new Solid();
              tempCutOut.Sweep(profile, new Vector3(fieldBorder.Length, 0, 0), 1, 1, 1);
              tempCutOut.Transform(parentGrid != null ? parentGrid.Transformation.Matrix : fieldArray.Parent.Transformation.Matrix);

              solids.Add(tempCutOut);
            }
          }
        }
       }
      }

    }

    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      base.OnAppliedData(eventArgs);

      BaseGridArrayElementProperties props = this.Props;

      BaseGridElement parentGrid = Parent as BaseGridElement;

      if (parentGrid != null)
      {
        BaseGridProperties parentProps =
          parentGrid.Props as BaseGridProperties;
        
          // A non-zero delta resizes the cross grid at this row's index, using the current resize
          // options.
          if (parentProps != null &&  Brivelin.CyMath.Util.Abs(rowIgnoreHeightChanged) > 0.00001)
          {
            parentProps.ReDimCrossGrid(fieldArray.Index, -1, props.ResizeOptions, rowIgnoreHeightChanged);
          }

        if (rowIgnoreOpeningsChanged)
        {
          rowIgnoreOpeningsChanged = false;
          foreach(BaseGridField field in fieldArray.GridFields)
          {
            ((GridField)field).IgnoreOpenings = props.IgnoreOpenings;
          }
        }
      }

      if (parentGrid != null)
      {
        // The parent is removed from the view manager, rebuilt and reinserted so the changed
        // geometry is shown.
        this.Document.ViewManRemove(parentGrid, true);

        parentGrid.CreateVisualizationObject();

        if (IsSelected)
          IsSelected = true;

        this.Document.ViewManInsert(parentGrid, true);
      }
      
      // Resets the options after every apply, so any other resize option lasts only for this one
      // apply.
      Props.ResizeOptions = GridResizeOptions.ResizeAfter;
    }

    protected override void OnApplyingData(ApplyingDataCancelEventArgs eventArgs)
    {
      // Runs before base, so Props still holds the old values. For example, incoming height 3.0
      // against current 2.5 stores 0.5.
      rowIgnoreHeightChanged = 0;
      BaseGridRowElementProperties rowProps = null;
      foreach(object o in eventArgs.DataObjects)
      {
        if(o is BaseGridRowElementProperties)
        {
          rowProps = (BaseGridRowElementProperties) o;
          break;
        }
      }

      // With no row properties among the data objects, the delta stays 0 and the openings flag
      // keeps its previous value.
      if (rowProps != null)
      {
        rowIgnoreHeightChanged = rowProps.Height - Props.Height;
        rowIgnoreOpeningsChanged = !(rowProps.IgnoreOpenings == Props.IgnoreOpenings);
      }

      base.OnApplyingData(eventArgs);
    }

    public GridRowBase Fields
    {
      get { return fieldArray as GridRowBase; }
    }

    public Poly3ExList Contour
    {
      get
      {
        double width = Props.Width;

        BaseGridElement parent = this.Parent as BaseGridElement;

        if(parent != null)
        {
          BaseGridProperties parentProps = parent.Props as BaseGridProperties;

          if(parentProps != null)
          {
            width = parentProps.ElementWidth;
          }
        }

        // For example, parent element width 1.2 and height 2.5 give the rectangle from (0,0) to
        // (1.2,2.5).
        Poly3       result      = new Poly3(new BBox2(new Vector2(0, 0), new Vector2(width, Props.Height)).CreatePolygon());
        Poly3ExList ResultExLst = new Poly3ExList();
        ResultExLst.Add(new Poly3Ex(result));
        return ResultExLst;
      }
    }

    public override void OnDeserializationFinished()
    {
      // With an empty list, this returns without calling base.
      if (visualizationMaterials.Count == 0)
        return;

      visualizationMaterials.RemoveAt(0);
      visualizationMaterials.Insert(0, AECManager.RowMarkerMaterial.VisuMaterial);
      base.OnDeserializationFinished();
    }
  }
}
