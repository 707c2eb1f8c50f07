/*
 * A drawable line element defined by two 3D endpoints, with its styling held as a Line2DProperties
 * entry in objectProps. Move, Rotate, Transform, Mirror and Resize each call the base class first
 * and then apply the same change to both endpoint fields, so the base transformation and the
 * endpoints stay in step. The property's Length is refreshed from the endpoints whenever data is
 * read out. An edited Length is written back by stretching the line equally at both ends. When the
 * line style is DEVIATION, a per-line deviation style is fetched by pen style and scaled by the
 * deviation height; it is serialized with the endpoints and drawn by Insert2DRep.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Dragging;

using System.Runtime.Serialization;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// Serializable through the SerializationInfo constructor and GetObjectData below, which must
	/// use the same keys.
	/// </summary>
	[Serializable]
	public class BaseLine : BaseObject, IGrapics2DElement, IToggleOffsetProvider, IReshapeable, IResizableObject
	{
		///////////////////////////////////////////////////
		protected Vector3 startPoint;
		/// <summary>
		/// The endpoints are changed in place by the geometry methods, so every reader (Length,
		/// GeometricData, drag points) sees the current values.
		/// </summary>
		protected Vector3 endPoint;
		/// <summary>
		/// Null unless the line style was DEVIATION when the constructor or OnAppliedData ran, or a
		/// non-null style was copied or deserialized.
		/// </summary>
		protected GDIDeviationLineStyle deviationStyle;
		
		public BaseLine(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, Line2DProperties properties) : base (doc)
		{
			// The endpoints are stored as clones because Translate, Rotate and Transform later act
			// on these fields directly.
			ObjectVersion = 1;
			startPoint = (Vector3)p1.Clone();
			endPoint = (Vector3)p2.Clone();
			// Moves the transformation by the midpoint of the two points; for example, (0,0,0) and
			// (4,2,0) give (2,1,0). ResizePlane later takes its origin from this transformation.
			transformation.Move(p1.MidPoint(p2));	
			
			int i;
			
			// The properties are cloned before Length is set, so the caller's object is not
			// changed; Length is read from the endpoints assigned just above.
			Line2DProperties p = (Line2DProperties)properties.Clone();
			p.Length = this.Length;
			i = this.objectProps.Add(p);
			
			this.objectViewSpecific = viewSpecific;
			
			// A clone of the list's style is kept, so ComputeScaleDeviation scales this line's own
			// copy.
			if (p.LineProps.LineStyle == LineStyle.DEVIATION)
			{
				deviationStyle = DrawUtil.GdiDeviationLineStyleList.GetGDIDeviationStyle(p.LineProps.PenStyle).Clone() as GDIDeviationLineStyle;
			}
			// Does nothing when no deviation style was set.
			ComputeScaleDeviation();		

		}
		
		
		/// <summary>
		/// Copy Constructor
		/// </summary>
		/// <param name="source"></param>
		public BaseLine(BaseLine source) : base (source)			
		{	
			// Makes independent endpoint copies so that moving the copy does not move the source;
			// a null deviation style stays null.
			startPoint = (Vector3)source.startPoint.Clone();
			endPoint   = (Vector3)source.endPoint.Clone();
			
			if (source.deviationStyle != null)
			{
				this.deviationStyle = new GDIDeviationLineStyle(source.deviationStyle);
			}
		}
		
	
		
		// serialization
		protected BaseLine(SerializationInfo info, StreamingContext context) : base (info, context)
		{
			// Reads the same keys that GetObjectData writes.
			this.startPoint = (Vector3)info.GetValue(A.PP.L(22563), typeof(Vector3));
			this.endPoint = (Vector3)info.GetValue(A.PP.L(22584), typeof(Vector3));
			
			// GetValue throws when the entry is absent, so a stream without a deviation style
			// still loads, with the style set to null.
			try 
			{
				deviationStyle = info.GetValue(A.PP.L(126747), typeof(GDIDeviationLineStyle)) as GDIDeviationLineStyle;
			}
			catch 
			{
				deviationStyle = null;
			}
		}
		
		
		
		/// <summary>
		/// Any rotation about X, Y or Z is refused, even when combined with other flags; every
		/// other modification is allowed.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.RotateX |
			                        					  Modifications.RotateY |
			                        					  Modifications.RotateZ))
			{
				return false;			
			}			
			else
			{
				return true;
			}
		}
		
		/// <summary>
		/// Nothing to update; the endpoints are already kept current by the geometry methods.
		/// </summary>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{}
		
		/// <summary>
		/// The base call moves the transformation, and the endpoints must get the same translation
		/// or the two would drift apart.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move (translation, createUndoEntry);
			
			// apply changes
			startPoint.Translate(translation);
			endPoint.Translate(translation);				
		}
		
		/// <summary>
		/// Rotates both endpoints about the same center and axis that the base applies to the
		/// transformation.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			
			// apply changes
			startPoint.Rotate(center, axis, angle);
			endPoint.Rotate(center, axis, angle);
		}
		
		/// <summary>
		/// Applies the same matrix to the transformation (in base) and to both endpoints.
		/// </summary>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform (matrix, createUndoEntry);
			
			// apply changes
			startPoint.Transform(matrix);
			endPoint.Transform(matrix);
		}
		
		/// <summary>
		/// The mirror matrix is built from the plane through center whose normal is axis.
		/// </summary>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			base.Mirror(center, axis, createUndoEntry);
			
			// apply changes (axis is the mirror plane's normal)
			Matrix4 matrix = Matrix4.Mirror(new Plane(axis, center));
			startPoint.Transform(matrix);
			endPoint.Transform(matrix);
		}
						
		/// <summary>
		/// Lines that are not view-specific are drawn only in the top view; view-specific lines are
		/// drawn in every 2D view.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (!this.IsViewSpecific && !(viewMan is ViewManTopView)) {return;}
			
			// Section views get their own insert calls; for plain lines the section uses the
			// variant without clipping.
			ViewManSection section = viewMan as ViewManSection;
			// Deviation lines also pass the scaled deviation style and the drawing priority.
			if (this.LineProps.LineProps.LineStyle == LineStyle.DEVIATION)
			{
				if (section != null) {section.InsertDeviationLineSegment(this, 
				                                                         this.startPoint, 
				                                                         this.endPoint, 
				                                                         this.LineProps.LineProps, 
				                                                         deviationStyle, 
				                                                         V2D.V2DObjectBehaviorFlags.Visible | 
				                                                         	V2D.V2DObjectBehaviorFlags.Selectable | 
				                                                         	V2D.V2DObjectBehaviorFlags.Snapable, 
				                                                         this.drawingPriority);}
				else {viewMan.InsertDeviationLineSegment(this, 
				                                         this.startPoint, 
				                                         this.endPoint, 
				                                         this.LineProps.LineProps, 
				                                         deviationStyle, 
				                                         V2D.V2DObjectBehaviorFlags.Visible | 
				                                         	V2D.V2DObjectBehaviorFlags.Selectable | 
				                                         	V2D.V2DObjectBehaviorFlags.Snapable, 
				                                         this.drawingPriority);}
			}
			
			else
			{
				if (section != null) {section.InsertLineSegmentNoClip(this, 
				                                                      this.startPoint, 
				                                                      this.endPoint, 
				                                                      this.LineProps.LineProps, 
				                                                      V2D.V2DObjectBehaviorFlags.Visible | 
				                                                      	V2D.V2DObjectBehaviorFlags.Selectable | 
				                                                      	V2D.V2DObjectBehaviorFlags.Snapable);}
				else {viewMan.InsertLineSegment(this, 
				                                this.startPoint, 
				                                this.endPoint, 
				                                this.LineProps.LineProps, 
				                                V2D.V2DObjectBehaviorFlags.Visible | 
				                                	V2D.V2DObjectBehaviorFlags.Selectable | 
				                                	V2D.V2DObjectBehaviorFlags.Snapable);}
			}
		}
		
		/// <summary>
		/// No 3D representation is produced.
		/// </summary>
		public override void Insert3DRep(ViewMan3D viewMan)
		{}
		
		/// <summary>
		/// In the top view the outline is the two endpoints, converted with Vector2's Vector3
		/// constructor; other views use the base result.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (viewMan is ViewManTopView)
			{
				Poly2 p = new Poly2();
				int i = p.Points.Add(new Vector2(this.startPoint));
				         p.Points.Add(new Vector2(this.endPoint));
				return p;
			}
			return base.GetPoly2D(viewMan);
		}
		
		
		
		
		/// <summary>
		/// Clone this object.
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{
			// Clone gives the copy a fresh Guid so that it is a distinct object in the document.
			BaseLine obj = new BaseLine(this);
			obj.objectGuid = System.Guid.NewGuid();
			
			return obj;
		}
		
		/// <summary>
		/// Clone this object for undo queue.
		/// </summary>
		/// <returns></returns>	
		public override object CloneUndo()
		{
			// For undo, the copy keeps whatever Guid the copy constructor gives it, so it can
			// stand in for this object.
			return new BaseLine(this);			
		}
		
		#region *** overiden Methods ***
		
		/// <summary>
		/// Subtype 1 returns one resource string for the plural, singular and technical cases
		/// alike.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			if (this.LineProps.BaseObjectSubType == 1) 
			{			
				switch (nameCase)
				{
					case TypeNameCase.plural:   	return ResourceHelper.GetString(A.PP.L(70954));
					case TypeNameCase.singular: 	return ResourceHelper.GetString(A.PP.L(70954));
					case TypeNameCase.technical:	return ResourceHelper.GetString(A.PP.L(70954));
					default: 						return base.GetTypeName(nameCase);
				}
			}
			
			switch (nameCase)
			{
				case TypeNameCase.plural:   	return ResourceHelper.GetString(A.PP.L(71782));
				case TypeNameCase.singular: 	return ResourceHelper.GetString(A.PP.L(1686));
				case TypeNameCase.technical:	return ResourceHelper.GetString(A.PP.L(71716));
				default: 						return base.GetTypeName(nameCase);
			}
		}
		
		/// <summary>
		/// Overwrites Length in the returned properties with the current endpoint distance, so the
		/// edited data always shows the real length.
		/// </summary>
		public override System.Collections.IList GetDataFromObject(bool deepCopyDataObjects)
		{
			System.Collections.IList list = base.GetDataFromObject(deepCopyDataObjects);
			if (list is BasePropertiesCollList)
			{
				Line2DProperties props = (list as BasePropertiesCollList).GetTypedObject(typeof(Line2DProperties)) as Line2DProperties;
				if (props != null)
				{
					props.Length = this.Length;
				}
			}
			return list;
		}
		
		/// <summary>
		/// After the base applies the data, a changed Length is applied by extending both ends by
		/// half the difference. For example, a length of 10 changed to 14 gives dl = 4, and each
		/// end is extended by 2. A Length near zero is ignored, so an empty value cannot collapse
		/// the line.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			
			// update the length
			double old_length = this.Length;
			Line2DProperties props = LineProps;
			if (props != null)
			{
				if (!Util.NearZero(props.Length))
				{
					if (!Util.NearEqual(old_length, props.Length))
					{
						double dl = props.Length - old_length;
						Line3 line = new Line3(this.startPoint, this.endPoint);
						line.Extend(0.5*dl, 0.5*dl);
						this.startPoint.CopyValuesFrom(line.p1);
						this.endPoint.CopyValuesFrom(line.p2);
					}				
				}					
			}
				
				
			// The style may have changed with the applied data, so the deviation style is fetched
			// again and rescaled.
			if (LineProps.LineProps.LineStyle == LineStyle.DEVIATION)
			{
				deviationStyle = DrawUtil.GdiDeviationLineStyleList.GetGDIDeviationStyle(this.LineProps.LineProps.PenStyle).Clone() as GDIDeviationLineStyle;
			}
			ComputeScaleDeviation();	
		}
		
		/// <summary>
		/// Only Resize reshaping is accepted; all other reshape flags return false.
		/// </summary>
		public bool IsModifiableBy(ReshapeModifications modification)
		{
			if ((modification & ReshapeModifications.Resize) == ReshapeModifications.Resize) 
			{
				return true;				
			}
			return false;
		}
		
		
		#endregion
		



		#region Geometric data ***********************************************

		
		/// <summary>
		/// Built fresh from the endpoints on each call.
		/// </summary>
		public IGeo3D GeometricData
		{ get {return new Line3(this.startPoint, this.endPoint);}}
		
		public Plane ReshapePlane
		{ get {return null;}}
		
		/// <summary>
		/// Normal and touch requests get one change_coordinates point per endpoint, linked to the
		/// endpoint objects themselves rather than to copies.
		/// </summary>
		public override DragPointList GetDragPoints(DragPoint.eType type)
		{
			if (type == DragPoint.eType.normal_point || type == DragPoint.eType.touch_point)
			{
				return new DragPointList()
				{
					new DragPoint()
					{
						Type = DragPoint.eType.change_coordinates,
						LinkPoint1 = this.startPoint,
						LinkPoint2 = null,
						IsModified = false
					},
					
					new DragPoint()
					{
						Type = DragPoint.eType.change_coordinates,
						LinkPoint1 = this.endPoint,
						LinkPoint2 = null,
						IsModified = false
					}
				};
			}
			else
			{
				return base.GetDragPoints(type);
			}
		}
		
		#endregion
		
		
		#region Resize Operations ***************************************
		
		
		/// <summary>
		/// Every resize modification is accepted.
		/// </summary>
		public virtual bool CanDoModification(ResizeModifications modification)
		{
			return true;
		}
		
		/// <summary>
		/// An open two-point polyline from start to end, made of copies so the caller can edit it
		/// without touching the endpoints.
		/// </summary>
		protected virtual Poly3 GetResizePoly()
		{
			Poly3 result = new Poly3();
			int i = result.Points.Add(new Vector3(this.startPoint));
			         result.Points.Add(new Vector3(this.endPoint));
			result.Closed = false;
			return result;
		}
		
		/// <summary>
		/// Provide geometric data suitable for modification.
		/// May be null if object does not provide Resize Operation.
		/// </summary>
		public virtual IGeo3D  ResizeData 
		{get {
			// Return a polygonal presentation of the geometric data
			return GetResizePoly();
			}
		}
			
		/// <summary>
		/// Provide an immutable plane that describes the modifyable area.
		/// May be null if object does not provide Resize Operation.
		/// </summary>
		public virtual Plane ResizePlane {get {return new Plane(Vector3.unitZ, this.transformation.Matrix.Origin);}}
			
		/// <summary>
		/// Modifies the geometry of the object.
		/// </summary>
		/// <param name="resizeData"></param>
		public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
		{
			// A result that is not a Poly3, or whose first two points are under 1e-4 apart, leaves
			// the line unchanged. Any exception, such as a polygon with fewer than two points, is
			// logged with its stack trace.
			base.Resize (resizeData, createUndoEntry);
			try
			{
				Poly3 p = resizeData.newGeo as Poly3;
				if (p == null) {return;}
				if (p.Points[0].GetDistanceTo(p.Points[1]) < 1e-4) {return;}
				
				this.startPoint.CopyValuesFrom(p.Points[0]);
				this.endPoint.CopyValuesFrom(p.Points[1]);
			}
			catch(System.Exception x)
			{
				Logging.Log(null, x.StackTrace);
			}
		}
		
		#endregion
		
		#region IToggleOffsetProvider Members
		
		/// <summary>
		/// Adds two offsets from the midpoint to each end. For example, start (0,0,0) and end
		/// (4,0,0) give center (2,0,0) and offsets (-2,0,0) and (2,0,0).
		/// </summary>
		public bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			Vector3 center = startPoint.MidPoint(endPoint);
			toggleOffsets.Add(center - endPoint);
			toggleOffsets.Add(center - startPoint);
			return true;
		}
		
		
		/// <summary>
		/// No per-offset adjustment is made.
		/// </summary>
		public void TransformToggleOffset(Vector3 toggleOffset)
		{	
		}
		
		#endregion
		
		
		/// <summary>
		/// ISerializable implementation
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			// Writes under the keys that the serialization constructor reads; the deviation style
			// is written even when it is null.
			base.GetObjectData (info, context);
			
			info.AddValue(A.PP.L(22563), this.startPoint);
			info.AddValue(A.PP.L(22584), this.endPoint);
			info.AddValue(A.PP.L(126747), this.deviationStyle);
		}		
		/// <summary>
		/// Rotates about the Z axis through center without creating an undo entry.
		/// </summary>
		public void RotateInViewPlane(Vector3 center, double angle)
		{
			this.Rotate(center, Vector3.unitZ, angle, false);
		}
		                        
		                        

		
		
		
		#region *** Public Properties ***
		
		/// <summary>
		/// The setters replace the endpoint objects; drag points handed out earlier stay linked to
		/// the old ones.
		/// </summary>
		public Vector3 StartPoint
		{get {return this.startPoint;}
		 set {this.startPoint = value;}}
		
		public Vector3 EndPoint
		{get {return this.endPoint;}
		 set {this.endPoint = value;}}
			
		

		
		// Line Data
		[AssignableProperty(typeof(ResourceHelper), "strLineProperties", AssignablePropertyType.Normal)]
		public Line2DProperties LineProps
		{
			get
			{
				// Found by type in objectProps; null if no Line2DProperties entry is present.
				return this.objectProps.GetTypedObject(typeof(Line2DProperties)) as Line2DProperties;
			}
		}
		
		/// <summary>
		/// Always derived from the endpoints; it is never stored.
		/// </summary>
		public double Length
		{get
		 {
			return this.startPoint.GetDistanceTo(this.endPoint);
		 }}
		
		
		#endregion
		
		
		#region protected utilities **********************************************************
		
		/// <summary>
		/// Scales the deviation style to the current DeviationHeight; does nothing for lines
		/// without one.
		/// </summary>
		protected void ComputeScaleDeviation()
		{
			if (this.deviationStyle == null) {return;}
			this.deviationStyle.CalculateScale(LineProps.DeviationHeight);
		}
		
		#endregion
	}
}
