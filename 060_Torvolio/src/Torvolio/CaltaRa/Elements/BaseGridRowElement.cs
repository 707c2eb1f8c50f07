/*
 * Represents one row of a parent grid as an element with its own solid geometry and visualization.
 * It builds a triangular row-marker solid and, optionally, profile sweeps along the field borders.
 * OnApplyingData and OnAppliedData work as a pair: the first records the height change and the
 * IgnoreOpenings change from the incoming properties, and the second pushes them into the parent
 * grid and its fields, then rebuilds the parent's visualization. The fields deltaGridHeight and
 * ignoreOpeningsChanged carry that state from one call to the next.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Grids;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.PrilaZo;

using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa.Elements.Openings;

namespace Torvolio.CaltaRa.Elements
{
   /// <summary>
   /// base data feiler object, respresents a column within a larger grid (vertical grid default, but horizontal grid possible, too)
   /// used for_non aec management object allocation manager
   /// </summary>
   [Serializable]
   public class BaseGridRowElement : BaseGridArrayElement, ISurfaceAreaDisplayElement
   {
      /// <summary>
      /// Holds the incoming row height minus the current one, set in OnApplyingData; OnAppliedData
      /// resizes the cross grid only when its magnitude exceeds Util.fEps.
      /// </summary>
      double deltaGridHeight;
      /// <summary>
      /// Set when the incoming properties flip IgnoreOpenings. It is cleared again once the value
      /// has been copied to every grid field.
      /// </summary>
      bool ignoreOpeningsChanged;

      /// <summary>
      /// basic ctor for temp objects (e.g. for preview creation)
      /// </summary>
      /// <param name="doc"></param>
      /// <param name="propsList"></param>
      /// <param name="orientation"></param>
      /// <param name="row"></param>
      public BaseGridRowElement(Document doc, BasePropertiesCollList propsList, GridOrientation orientation,
	  GridRowBase row)
	  : base(doc, propsList, orientation, row)
      {
	 // OnDeserializationFinished later puts the current marker material into slot 0 of this list.
	 visualizationMaterials.Add(AECManager.RowMarkerMaterial.VisuMaterial);
      }

      /// <summary>
      /// copy ctor
      /// </summary>
      /// <param name="source"></param>
      public BaseGridRowElement(BaseGridRowElement source) : base(source) { }


      /// <summary>
      /// deserialization ctor
      /// </summary>
      /// <param name="info"></param>
      /// <param name="context"></param>
      protected BaseGridRowElement(SerializationInfo info, StreamingContext context) : base(info, context) { }

      public override object CloneUndo()
      {
	 // Undo copies keep the same objectGuid so that they map back to the same element, while Clone
	 // below gives the copy a fresh Guid.
	 return new BaseGridRowElement(this);
      }

      public override object Clone()
      {
	 return new BaseGridRowElement(this) { objectGuid = Guid.NewGuid() };
      }


      public override void ConstructSolidGeometry()
      {
	 base.ConstructSolidGeometry();

	 // create solid row marker geometries
	 // 1.create solid 
	 Solid s = new Solid();
	 // 2.create sweep poly
	 Poly3 p3 = new Poly3();
	 Line3 line = new Line3(fieldArray.BorderLines[0].p1, fieldArray.BorderLines[1].p1);
	 Vector3 p1 = new Vector3(fieldArray.GridFields[0].Center);

	 // start dir of line created via member width (+-)
	 p3.Points.Add(line.p2);
	 p3.Points.Add(line.p1);
	 // The tip's x offset depends on the first field's width. For example, a width of 0.3 adds
	 // 0.2, a width of 0.45 adds 0.225 (half the width), and a width of 0.8 adds the cap of 0.5.
	 double width = line.p1.x;
	 if (fieldArray.GridFields[0].Width < 0.4)
	    width += 0.2;
	 else if (fieldArray.GridFields[0].Width < 0.5)
	    width += fieldArray.GridFields[0].Width / 2;
	 else
	    width += 0.5;
	 // The third point takes y and z from the first field's center, which closes the triangle.
	 p3.Points.Add(new Vector3(width, p1.y, p1.z));

	 p3.Closed = true;

	 // 2.1// transform
	 BaseGridElement gridElement = Parent as BaseGridElement;
	 // Without a parent grid or its BaseGridProperties, the offset stays 0.
	 BaseGridProperties gridElementProps = gridElement?.Properties.GetTypedObject(typeof(BaseGridProperties)) as BaseGridProperties;
	 double offsetAtMainGrid = 0;
	 if (gridElementProps != null)
	    offsetAtMainGrid = gridElementProps.Offset;

	 // The triangle is lifted by the extrude depth plus the parent grid offset, then swept by the
	 // same depth along +z.
	 p3.Translate(0, 0, DefaultOpeningExtrudeFaces + offsetAtMainGrid);
	 Vector3 dir = new Vector3(0, 0, DefaultOpeningExtrudeFaces);
	 s.Sweep(p3, dir, 0, 0, -1);
	 // Uses the parent grid's transformation when there is one, and otherwise the transformation
	 // of the field array's parent.
	 s.Transform(gridElement != null ? gridElement.Transformation.Matrix : fieldArray.Parent.Transformation.Matrix);

	 solids.Add(s);

	 BaseGridRowElementProperties rowProps = Props as BaseGridRowElementProperties;

	 // 3.create profiles on borders
	 if (!string.IsNullOrEmpty(rowProps?.ProfileFileH) && rowProps.CreateProfiles && ProfileH != null)
	 {
	    foreach (Line3 borderLine in fieldArray.FieldBorders)
	    {
	       // A profile is built for a border whose start y matches the second border line. When
	       // there is no parent grid, or when this row is the parent's last row, every border gets
	       // one.
	       if (Math.Abs(borderLine.p1.y - fieldArray.BorderLines[1].p1.y) < Util.fEps ||
		   gridElement == null || gridElement.Rows[gridElement.Rows.Count - 1] == this)
	       {
		  // The profile is turned a quarter turn about Z, moved to the border start and turned a
		  // quarter turn about Y. It is then shifted by its flat width and by the configured
		  // offset plus the grid offset. Finally it is swept along +x for the border's length.
		  Poly3 profilePoly = ProfileH.GetPoly3(true, Util.WindingRule.AntiClockwise);
		  profilePoly.Scale(rowProps.ProfileScale.x, rowProps.ProfileScale.y, rowProps.ProfileScale.z);
		  profilePoly.Rotate(profilePoly.GetCenter(), Vector3.unitZ, Math.PI / 2);
		  profilePoly.Translate(borderLine.p1);
		  profilePoly.Rotate(profilePoly.GetCenter(), Vector3.unitY, Math.PI / 2);
		  profilePoly.Translate(0, 0, profilePoly.FlatWidth);
		  profilePoly.Translate(rowProps.ProfileOffset.x, rowProps.ProfileOffset.y, rowProps.ProfileOffset.z + offsetAtMainGrid);

		  s = new Solid();
		  s.Sweep(profilePoly, new Vector3(borderLine.Length, 0, 0), 1, 1, 1);
		  s.Transform(gridElement != null ? gridElement.Transformation.Matrix : fieldArray.Parent.Transformation.Matrix);
		  solids.Add(s);
	       }
	    }
	 }
	}

      /// <summary>
      /// Runs after base has applied the new properties, so it consumes the values captured by
      /// OnApplyingData.
      /// </summary>
      protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
      {
	 base.OnAppliedData(eventArgs);

	 BaseGridArrayElementProperties aep = Props;
	 BaseGridElement parentElement = Parent as BaseGridElement;
	 if (parentElement != null)
	 {
	    BaseGridProperties gaProps = parentElement.Props as BaseGridProperties;
	    if (gaProps != null && Math.Abs(deltaGridHeight) > Util.fEps)
	       gaProps.ReDimCrossGrid(fieldArray.Index, -1, aep.ResizeOptions, deltaGridHeight);
	    if (ignoreOpeningsChanged)
	    {
	       ignoreOpeningsChanged = false;
	       foreach (GridField r in fieldArray.GridFields)
		  r.IgnoreOpenings = aep.IgnoreOpenings;
	    }
	    
	 }

	 if (parentElement != null)
	 {
	    // The parent grid is removed from the view, its visualization is rebuilt, and then it is
	    // inserted again, so the view shows the new geometry.
	    Document.ViewManRemove(parentElement, true);
	    parentElement.CreateVisualizationObject();
	    if (IsSelected)
	    {
	       // Runs the IsSelected setter again with the unchanged value, after the parent's
	       // visualization has been recreated.
	       IsSelected = IsSelected;
	    }
	    Document.ViewManInsert(parentElement, true);
	 }
	 // ResizeOptions is set back to ResizeAfter after every apply, whatever value was used this
	 // time.
	 Props.ResizeOptions = GridResizeOptions.ResizeAfter;
      }


      /// <summary>
      /// Runs before base applies the data, while Props still holds the old values, so the
      /// differences can be measured.
      /// </summary>
      protected override void OnApplyingData(ApplyingDataCancelEventArgs eventArgs)
      {
	 deltaGridHeight = 0;
	 BaseGridRowElementProperties tempProps = null;
	 // Only the first BaseGridRowElementProperties among the data objects is used. If there is
	 // none, the delta stays 0 and the IgnoreOpenings flag is left unchanged.
	 foreach (Object o in eventArgs.DataObjects)
	 {
	    if (o is BaseGridRowElementProperties)
	    {
	       tempProps = (BaseGridRowElementProperties)o;

	       break;
	    }
	 }
	 if (tempProps != null)
	 {
	    deltaGridHeight = tempProps.Height - Props.Height;
	    ignoreOpeningsChanged =(tempProps.IgnoreOpenings != Props.IgnoreOpenings);
	 }
	 base.OnApplyingData(eventArgs);
      }

      /// <summary>
      /// returns fieldArray as grid row
      /// </summary>
      public GridRowBase Fields
      {
	 get { return fieldArray as GridRowBase; }
      }

      /// <summary>
      /// implementation of interface ISurfaceAreaDisplayElement
      /// </summary>
      public Poly3ExList Contour
      {
	 get
	 {
	    // The parent grid's ElementWidth takes precedence over the row's own Width.
	    double width = Props.Width;
	    BaseGridElement parentElement = Parent as BaseGridElement;
	    if (parentElement != null)
	    {
	       BaseGridProperties parentProps = parentElement.Props as BaseGridProperties;
	       if (parentProps != null)
		  width = parentProps.ElementWidth;
	    }

	    // The surface is an axis-aligned rectangle from (0,0) to (width, row height).
	    Poly3 poly = new Poly3(new BBox2(new Vector2(0, 0), new Vector2(width, Props.Height)).CreatePolygon());
	    Poly3ExList surfaceProfile = new Poly3ExList();
	    surfaceProfile.Add(new Poly3Ex(poly));

	    return surfaceProfile;
	 }
      }

      /// <summary>
      /// callback on deserialization finished and give us the chance to handle some things
      /// </summary>
      public override void OnDeserializationFinished()
      {
	 // With an empty list, nothing is replaced and the base handling is not run.
	 if (visualizationMaterials.Count == 0)
	    return;
	 visualizationMaterials.RemoveAt(0);
	 visualizationMaterials.Insert(0, AECManager.RowMarkerMaterial.VisuMaterial);
	 base.OnDeserializationFinished();
      }


   }

}
