using System;
using System.ComponentModel; // for DisplayNameAttribute, CategoryAttribute, DescriptionAttribute, ...
using System.Collections; // for "IList"
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Materials; // for "AECMaterial"
using Torvolio.CyCore; // for "Document", "VisuMaterial"usw.
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D; // for "V2DObjectBehaviorFlags"
using Torvolio.CyGUI.Base; // for "IDisplayNames", "ICyDialogPageProvider", "ICyDialogDefaultsProvider", ...
using Torvolio.CyGUI.Drawing; // for "LineProperties", "FillProperties".
using Torvolio.CyMath; // for "Plane", "Matrix4", "Vector3", ...
using Torvolio.CyMath.Collections; // for "Transform3DList", "Vector3List"
using Torvolio.CyMath.Geo2D; // for "Poly2".
using Torvolio.CyMath.Geo3D; // for "Line3", "Poly3".
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo; // for "CyProtectedException"
using Torvolio.PrilaZo.Attributes; // for "AssignablePropertyAttribute", "ClassVersionAttribute"
using Torvolio.PrilaZo.Configuration; // for "CyConfigCategory"
using Torvolio.CyVisu.Public;
using Torvolio.Preview; // for "TorvolioPreview"
using System.Linq;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	#region class TerrainElementEstate

	/// <summary>
	/// Implements for now elevated terrain bases only.
	/// </summary>
	[Serializable]
	public class BEstate
		: BaseTerrainElement, IReshapeable, ITerrainAreaAndVolumeProvider
	{
		#region Construction and destruction

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="doc">The document.</param>
		/// <param name="poly">The base polygon.</param>
		/// <param name="propsList">A collection of properties to apply to this object.</param>
		/// <param name="isSpline">Whether the contour is interpolated as a spline.</param>
		public BEstate( Document doc, Poly3 poly,
			BasePropertiesCollList propsList, bool isSpline = false)
			: base (doc)
		{
			// A null polygon is rejected before any properties are cloned, so no half-built
			// element is left behind.
			if ( poly == null )
				throw new Torvolio.PrilaZo.BaseArgumentNullException("poly");

			// Each source property set is cloned, so later edits to the caller's list never reach
			// this element.
			foreach ( BaseProperties sourceProps in propsList )
				Properties.Add((BaseProperties)((CyGUI.Base.CyDialogData) sourceProps).Clone());

			var props = Props;

			// Materials are cloned or instantiated first, and only then is the spline flag set and
			// the visualization materials refreshed.
			props.Materials.CloneOrInstantiateVisuMaterials();
			props.IsSpline = isSpline;
			props.Materials.InstantiateVisuMaterials(true);
			props.Materials.UpdateVisuMaterials(visualizationMaterials);
			InitBorderProps();

			// The contour is copied, so the caller keeps ownership of the polygon that was passed
			// in.
			this.contour = new Poly3(poly);
		}

		public BEstate( BEstate source)
			: base (source)
		{
			// The contour is deep-cloned so an undo snapshot made by CloneUndo does not share
			// points with the live element.
			contour = (Poly3)source.contour.Clone();
			splineContour = (Poly3)source.splineContour?.Clone();
		}

		/// <summary>
		/// Advanced constructor supplying elements from foreign sources (Not intended for normal use!)
		/// </summary>
		internal BEstate(BasePropertiesCollection b)
			: base((Document)null)
		{
			// Instantiate a new collection using clones of the given properties
			foreach (BaseProperties p in (BasePropertiesCollList)b)
				objectProps.Add((BaseProperties)((CyGUI.Base.CyDialogData) p).Clone());
			// This constructor is used for the dialog preview and has no document and no contour
			// of its own.
			Props.Materials.InstantiateVisuMaterials(true);
			Props.Materials.UpdateVisuMaterials(visualizationMaterials);
			BorderProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			ConstructSolidGeometry();
		}

		// **************************************************************************************
		/// <summary>
		/// This constructor is needed for deserialization.
		/// </summary>
		protected BEstate(SerializationInfo info, StreamingContext context)
			: base (info, context)
		{
			// Only the "Contour" entry is read here; every other entry belongs to the base class.
			SerializationInfoEnumerator e = info.GetEnumerator();

			// Any failure while reading is swallowed, so an archive without a readable contour
			// loads with a null contour.
			try 
			{
				while ( e.MoveNext() )
				{
					if (e.Name == "Contour")
						contour = (Poly3) info.GetValue(e.Name, typeof(Poly3));
				}
			}
			catch
			{}
		}

		#endregion

		#region Methods

		#region Overrides of BaseObject

		/// <summary>
		/// Rotates this object in 3D space.
		/// </summary>
		/// <param name="center">Rotation center</param>
		/// <param name="axis">Rotation axis</param>
		/// <param name="angle">Rotation angle in radiants</param>
		/// <param name="createUndoEntry">Boolean Attribute which controls whether an undo entry is created for this operation</param>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{ }

		/// <summary>
		/// Performs mirror operations for this object.
		/// </summary>
		/// <param name="center">Mirror center</param>
		/// <param name="axis">Mirror axis</param>
		/// <param name="createUndoEntry">Boolean Attribute which controls whether an undo entry is created for this operation</param>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Performs mirror operations for this object.
		/// </summary>
		/// <param name="plane">Mirror plane</param>
		/// <param name="createUndoEntry">Boolean Attribute which controls whether an undo entry is created for this operation</param>
		public override void Mirror(Plane plane, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Transform this object.
		/// </summary>
		/// <param name="matrix">The transformation matrix.</param>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Determines if the object is to be mutated by a given modification.
		/// Empty elevated bases must only be fillable, since they mirror texture and building envelopes polygons.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			// Only these modifications are allowed; rotate, mirror and transform are empty
			// overrides and so leave the outline unchanged.
			switch ( modification )
			{
				case Modifications.AssignProperties:
				case Modifications.Delete:
					return true;
			}
			return false;
		}

		// **************************************************************************************
		public override object CloneUndo()
		{
			return new BEstate(this);
		}

		#endregion

		#region Overrides of BaseObject

		// **************************************************************************************
		/// <summary>
		/// Insert 2D representations
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if ( viewMan is ViewManTopView )
			{
				// The spline outline is rebuilt before drawing so the plan view follows the
				// current segment length and contour.
				ComputeSplineContour();

				// With IsSpline set, the plan view draws the interpolated outline, otherwise the
				// raw control polygon.
				var poly = new Poly2(Props.IsSpline ? splineContour : contour, AxisType.None);
				viewMan.InsertPoly2(this, poly, Props.LineProps, Props.FillProps,
									V2DObjectBehaviorFlags.Default);
			}
			else
				base.Insert2DRep(viewMan);
		}

		/// <summary>
		/// Returns a reference to a new Poly2 instance, constructed from the object's current geometry.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			// A null view manager is handled like the top view, so callers without a view still
			// get the plan outline.
			if ( viewMan == null || viewMan is ViewManTopView )
			{
				// viewMan may be null for display operations like hidden line removal function				
				return new Poly2((Props.IsSpline ? splineContour : contour), AxisType.None);
			}
			
			return base.GetPoly2D(viewMan);
		}
		#endregion

		#region ICyAEC implementation

		// **************************************************************************************
		/// <summary>
		/// Configures the panel dialog.
		/// </summary>
		/// <param name="args">The dialog page arguments.</param>
		/// <returns>The list of added dialog pages, or null if there is no page dialog.</returns>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			// Without a page dialog there is nothing to set up, and null is returned.
			if ( args.PageDialog == null )
				return null;

			((System.Windows.Forms.Control)args.PageDialog).Text = Props.ObjectName;

			IList pageList = AddDialogPages(args);

			// Pages are told to report value and list-selection changes, so the preview follows
			// edits as they are made.
			args.PageDialog.DataEventHandling = PageEventHandlingType.ValueChanged |
				PageEventHandlingType.ListSelectionChanged;

			return pageList;
		}
		#endregion

		// **************************************************************************************
		/// <summary>
		/// Applies the given dialog data to this object.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			if ( eventArgs != null && eventArgs.DataObjects != null )
			{
				foreach ( var data in eventArgs.DataObjects)
				{
					// Only the first EstateProperties in the data is applied; any later ones are
					// ignored.
					if ( data is EstateProperties)
					{
						((EstateProperties)data).CopyValuesTo(Props);
						((EstateProperties)data).Height = 0.02;
						break;
					}
				}

			}
			// Materials are rebuilt after the copy, so newly chosen materials have visualization
			// data before the base class uses them.
			Props.Materials.InstantiateVisuMaterials(true);
			Props.Materials.UpdateVisuMaterials(visualizationMaterials);

			base.OnAppliedData(eventArgs);
			// Geometry is rebuilt last, so a changed segment length or spline flag takes effect on
			// the outline.
			ConstructSolidGeometry();
		}
		// **************************************************************************************

		/// <summary>
		/// Called after deserialization.
		/// </summary>
		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
		}

		#endregion

		#region Properties

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch ( nameCase )
			{
				case TypeNameCase.Name:
					return Strings.strEstate;
			}
			return base.GetTypeName(nameCase);
		}

		/// <summary>
		/// The element always lies at level zero.
		/// </summary>
		public override double Level => 0;


		/// <summary>
		/// Constructs solid polygon, or changes solid geometry for new segment length
		/// </summary>
		public override sealed void ConstructSolidGeometry()
		{
			// Only the spline outline is derived; the straight contour is used as stored.
			if(Props.IsSpline)
				ComputeSplineContour();

		}

		public override ISceneNode GetVisualizationObject()
		{
			var defaultVisu = base.GetVisualizationObject();
			return defaultVisu;
		}
		#endregion

		#region ICyAEC implementation

		/// <summary>
		/// Writes the serialization data of this object.
		/// </summary>
		/// <param name="info">The serialization info to fill.</param>
		/// <param name="context">The streaming context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("Contour", contour);
		}

		/// <summary>
		/// Clone this object. Returns a reference to a completely identical copy.
		/// </summary>
		public override object Clone()
		{
			// A clone gets a new GUID so it counts as a distinct object, while CloneUndo keeps the
			// old identity.
			var clone = new BEstate(this) { objectGuid = System.Guid.NewGuid() };

			return clone;
			
		}
		#endregion

		#region Accessors

		/// <summary>
		/// Returns reference to this object's properties.
		/// </summary>
		public EstateProperties Props => ((EstateProperties)Properties.GetTypedObject(typeof(EstateProperties)));

		/// <summary>
		/// Returns reference to contour poly
		/// </summary>
		public Poly3 Contour
		{
			get
			{
				// The returned outline depends on IsSpline, so callers see the same shape as the
				// plan view.
				if (!Props.IsSpline)
				{
					return contour;
				}
				else
				{
					return splineContour;
				}
			}
		}

		public override IGeo3D GeometricData
		{
			get
			{
				// This marks the stored contour itself as closed, not just the copy that is
				// returned.
				contour.Closed = true;
				var newpoly = new Poly3(Props.IsSpline ? splineContour : contour);
				return newpoly;
			}
		}

		public override bool IsReshapeableNumeric => false;

		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			base.Reshape(reshapeData, createUndoEntry);

			// Reshape data that is not a Poly3 leaves the contour unchanged after the base
			// reshape.
			if (reshapeData != null && reshapeData.newGeo != null)
			{
				var poly = reshapeData.newGeo as Poly3;
				if (poly != null)
				{
					contour = new Poly3(poly);
					// The spline outline is recomputed at once, so the drawing and the element
					// polygon match the new contour.
					ComputeSplineContour();
				}
			}
		}

		private void ComputeSplineContour()
		{
			Vector3List controlPoints = contour?.Points;
			// Fewer than two control points cannot form a segment, so the previous spline outline
			// is kept.
			if (controlPoints == null || controlPoints.Count < 2)
			{
				return;
			}

			splineContour = new Poly3();
			var sLines = new Poly3();
			// A phantom point is mirrored in front of the first point so the first span has the
			// four points Catmull-Rom needs. For example, points (0,0) and (2,0) give the phantom
			// (-2,0).
			splineContour.Points.Add(controlPoints[0] + (controlPoints[0] - controlPoints[1]));
			splineContour.Points.AddRange(controlPoints);
			// The same mirroring after the last point supplies the fourth point for the final
			// span.
			splineContour.Points.Add(controlPoints[controlPoints.Count - 1] + (controlPoints[controlPoints.Count - 1] - controlPoints[controlPoints.Count - 2]));

			//Providing a minimum segment length of 50cm
			var segLength = Max(Props.SegmentLength, 0.5);

			// Span s runs from control point s to s+1. Its neighbours s-1 and s+2 shape the curve
			// but are not drawn themselves.
			for (int s = 1; s < splineContour.PointCount - 2; s++)
			{

				// Each span gets a number of samples equal to its length divided by the segment
				// length, rounded, but at least one. For example, a 2.3 m span at 0.5 m gives 5 samples.
				var segmentCount = Max(1, RoundToInt(new Line3(splineContour.Points[s], splineContour.Points[s + 1 ]).Length / segLength));
				double ip;
				// A span shorter than half the segment length still gets one sample, its start
				// point.
				var ipStep = 1.0 / segmentCount;

				var p0 = splineContour.Points[s - 1];
				var p1 = splineContour.Points[s];
				var p2 = splineContour.Points[s + 1];
				var p3 = splineContour.Points[s + 2];
				ip = 0;
				for (int i = 0; i < segmentCount; i++)
				{
					// Samples run from t=0 up to but not including 1, so each span's end point
					// appears once, as the start of the next span; the last control point is
					// added after the loop.
					var point = TerrainMath.CatmullRoomInterpolate(p0, p1, p2, p3, ip);
					sLines.Points.Add(point);
					ip += ipStep;
				}
			}

			sLines.Points.Add(controlPoints[controlPoints.Count - 1]);
			splineContour = sLines;
			// The sampled outline is always closed, even though the mirrored end points treat the
			// contour as an open path.
			splineContour.Closed = true;
		}

		protected Poly3 contour;
		private Poly3 splineContour;

		#endregion

		#region ITerrainAreaAndVolumeProvider Members

		public double Height => 0;

		public double HeightBelowGround => 0;

		public double Area { get; set; }

		public double VolumeAboveGround { get; set; }

		public double VolumeBelowGround { get; set; }

		public Solid ExcavationSolid { get; set; }

		public override Transform3D TextureTransform => Props.TextureTransformTop;

		public override Poly3 ElementPolygon
		{
			get
			{
				// The outline is rebuilt on demand when the contour is missing or the spline has
				// fewer than three points, which is too few for a closed area.
				if(contour == null || (Props.IsSpline && (splineContour == null || splineContour.Points.Count < 3)))
					ConstructSolidGeometry();

				if (!Props.IsSpline)
				{
					return contour;
				}

				return splineContour;
			}
		}

		#endregion
	}
	#endregion
}
