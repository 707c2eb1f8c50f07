using System;
using System.Collections;
using System.Runtime.Serialization;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D {
	/// <summary>
	/// Base Insulation 2D line in world space.
	/// </summary>
	[Serializable]
	public class BaseInsulationlineTrapez : BaseLine, IGrapics2DElement, IToggleOffsetProvider, IReshapeable, IResizableObject {
		/// <summary>
		/// Second line geometry.
		/// </summary>
		protected Line3 secendLine;

#region "Constructors"
		/// <summary>
		/// Creates a new Graphics2D based line object.
		/// </summary>
		/// <param name="doc">Document.</param>
		/// <param name="viewSpecific">Whether it is a view specific object.</param>
		/// <param name="line1">Line geometry.</param>
		/// <param name="line2">second line geometry.</param>
		/// <param name="properties">Line properties.</param>
		public BaseInsulationlineTrapez(Document doc, bool viewSpecific, Line3 line1, Line3 line2, Line2DProperties properties) :
			base(doc, viewSpecific, line1.p1, line1.p2 , properties) {

			this.ObjectVersion = 1;
			// The second line is cloned so the caller's Line3 is not shared with this element; the
			// copy constructor does the same.
			this.secendLine = line2.Clone() as Line3;
			}
		
		/// <summary>
		/// Custom copy constructor
		/// </summary>
		public BaseInsulationlineTrapez(BaseInsulationlineTrapez source) 
		: base(source) {
			this.secendLine = source.secendLine.Clone() as Line3;
		}
		
		/// <summary>
		/// Constructor for serialization.
		/// </summary>
		protected BaseInsulationlineTrapez(SerializationInfo info, StreamingContext context) :
			base(info, context) {
				// The key must match the one written in GetObjectData or older files will not
				// load.
				secendLine = (Line3) info.GetValue(A.PP.L(126685), typeof(Line3));
			}
#endregion

        public override DragPointList GetDragPoints(DragPoint.eType type) {
			DragPointList points = base.GetDragPoints(type);
			if(points != null) {
				// Only these two drag types get the extra points, letting the user move each end
				// of the second line separately.
				if(type == DragPoint.eType.standard || type == DragPoint.eType.touch_point) {
					points.Add(new DragPoint() { Type = DragPoint.eType.change_coordinates,
						 LinkPoint1 = this.secendLine.p1, LinkPoint2 = null, IsModified = false });
					points.Add(new DragPoint() { Type = DragPoint.eType.change_coordinates,
						 LinkPoint1 = this.secendLine.p2, LinkPoint2 = null, IsModified = false });
					return points;
					}
				}
			return points;
			}
		
		/// <summary>
		/// Gets the resize poly.
		/// </summary>
		/// <returns>The poly which will be positioned under the center of the resizing outline symbol.</returns>
		protected override Poly3 GetResizePoly() {
			Poly3 poly3 = new Poly3();
			poly3.Points.Add(new Vector3(this.startPoint));
			poly3.Points.Add(new Vector3(this.endPoint));
			// Point order is part of the contract: 0 and 1 are the main line, 2 and 3 the second
			// line, and Resize reads them back in that order.
			int index1 = poly3.Points.Add(new Vector3(this.secendLine.p1));
			int index2 = poly3.Points.Add(new Vector3(this.secendLine.p2));
			poly3.Closed = false;
			return poly3;
			}

		public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry) {
			try {
				Poly3 poly3 = resizeData.newGeo as Poly3;
				if(poly3 == null)
					return;
				// A main line shorter than 0.0001 is rejected and the element is left unchanged.
				if(poly3.Points[0].GetDistanceTo(poly3.Points[1]) < 0.0001) {
                    return;
					}
				this.startPoint.CopyValuesFrom(poly3.Points[0]);
				this.endPoint.CopyValuesFrom(poly3.Points[1]);
				this.secendLine.p1.CopyValuesFrom(poly3.Points[2]);
				this.secendLine.p2.CopyValuesFrom(poly3.Points[3]);
				
				}
			catch(Exception ex) {
                // A poly with fewer than four points ends up here and is only logged, possibly
                // after the main line was already updated.
                Logging.Log(null, ex.StackTrace, LoggingType.Fatal);
				}
			}
		
#region "ISerializable"
		/// <summary>
		/// Store all serialized variables.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info, context);
			
			info.AddValue(A.PP.L(126685), secendLine);
		}
		#endregion
		
#region "IMutable"
		
		/// <summary>
		/// Checks whether it is possible to perform modification on the object.
		/// </summary>
		/// <param name="modification">Required modification.</param>
		/// <returns>True if possible; otherwise false.</returns>
		public override bool IsMutableBy(Modifications modification) {
			// Rotations about any axis are refused, so both lines stay in their drawing plane; all
			// other modifications are allowed.
			if(FlagSet.AnyFlagsSet(modification, (Modifications.RotateX | Modifications.RotateY | Modifications.RotateZ)))
				return false;
		
			return true;
			}
#endregion
		
#region "IModifiable"
		/// <summary>
		/// Updates the modified data.
		/// </summary>
		/// <param name="eventArgs">Event data for update data.</param>
		public override void UpdateModified(BaseObjectEventArgs eventArgs) {
			
			}
#endregion
		
#region "IMovable"
		/// <summary>
		/// Moves the object with the specified translation vector.
		/// </summary>
		/// <param name="translation">Translation vector.</param>
		/// <param name="createUndoEntry">Indiciating whether to create an undo entry for this move command.</param>
		public override void Move(Vector3 translation, bool createUndoEntry) {
			base.Move (translation, createUndoEntry);
			// Every transform applies to both lines; skipping the second one would separate the
			// two sides.
			this.secendLine.Translate(translation);
			}
#endregion
		
#region "IRotatable"
		/// <summary>
		/// Rotates the object with the specified center, axis and angle.
		/// </summary>
		/// <param name="center">Center of rotation.</param>
		/// <param name="axis">Axis of rotation.</param>
		/// <param name="angle">Angle of rotation.</param>
		/// <param name="createUndoEntry">Indiciating whether to create an undo entry for this rotate command.</param>
		public override void Rotate(Vector3 center, Vector3 axis, double angle,  bool createUndoEntry) {
			base.Rotate(center, axis, angle, createUndoEntry);
			this.secendLine.Rotate(center, axis, angle);
			}
#endregion
		
#region "ITransformable"
		/// <summary>
		/// Transforms the object with the specified transform matrix.
		/// </summary>
		/// <param name="matrix">Transformation matrix.</param>
		/// <param name="createUndoEntry">Indiciating whether to create an undo entry for this transform command.</param>
		public override void Transform(Matrix4 matrix,  bool createUndoEntry) {
			base.Transform(matrix, createUndoEntry);
			this.secendLine.Transform(matrix);
			}

		/// <summary>
		/// Mirrors the object at the plane through center with the normal axis.
		/// </summary>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry) {
			base.Mirror(center, axis, createUndoEntry);
			this.secendLine.Transform(Matrix4.Mirror(new Plane(axis, center)));
			}
#endregion
		
#region "IViewable"
		/// <summary>
		/// Cuts the object with the given data and returns the the portion of the object at the positive side.
		/// </summary>
		/// <param name="viewMan">The 2D view manager that has to display this object.</param>
		public override void Insert2DRep(ViewMan2D viewMan) {
			// Elements that are not view specific show only in the top view; view-specific ones
			// show in every 2D view.
			if(!this.IsViewSpecific) {
				if(!(viewMan is ViewManTopView))
					return;
				}
			// Section views get their own overload so the insulation is inserted as a section
			// segment.
			if(viewMan is ViewManSection) {
	    		((ViewManSection)viewMan).InsertInsulationSegment(this, new Line3(this.startPoint,this.endPoint), this.secendLine,
	    		                                                  this.LineProps.LineProps, this.deviationStyle, 
			        											  V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable,
			        											  this.drawingPriority);
				}
			else {
	    		viewMan.InsertInsulationSegment(this, new Line3(this.startPoint,this.endPoint), this.secendLine,
	    			                            this.LineProps.LineProps, this.deviationStyle,
	    			                            V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable,
	    			                            this.drawingPriority);
			}

	    	}
		
		/// <summary>
		/// Cuts the object with the given data and returns the the portion of the object at the positive side.
		/// </summary>
		/// <param name="viewMan">The 3D view manager that has to display this object.</param>
		public override void Insert3DRep(ViewMan3D viewMan) {
			}
#endregion
		
		/// <summary>
		/// Creates a 2D polygon of the object on the floor plane.
		/// </summary>
		/// <param name="viewMan">The ViewMan that has to display this object.</param>
		/// <returns>A 2D polygon resulting from the intersection of the object with the floor plane.</returns>
		public override Poly2 GetPoly2D(ViewMan2D viewMan) {  
			// In the top view the outline is the main line only; the second line takes no part in
			// it.
			if(viewMan is ViewManTopView) {
				Poly2 poly = new Poly2();
				int index1 = poly.Points.Add(new Vector2(this.startPoint));
				int index2 = poly.Points.Add(new Vector2(this.endPoint));
				return poly;
				}
			return base.GetPoly2D(viewMan);
			}
		
#region "ICloneable"
		/// <summary>
		/// Provides a shallow copy.
		/// </summary>
		/// <returns>A clone of the current object.</returns>
		 public override object Clone() {
			BaseInsulationlineTrapez clone = new BaseInsulationlineTrapez(this);
			// A clone gets a new identity so it is a separate object in the document.
			clone.objectGuid = Guid.NewGuid();
			return clone;
			}
			
		/// <summary>
		/// Creates a clone of the object to be used by the undo/redo mechanism.
		/// </summary>
		/// <returns>The clone of the object.</returns>
		public override object CloneUndo() {
			// The undo copy keeps the same identity so undo and redo can match it to the original.
			return new BaseInsulationlineTrapez(this);
			}
#endregion 
		/// <summary>
		/// Gets the name of the object type.
		/// </summary>
		/// <param name="nameCase">Specifies the text case of the type name.</param>
		/// <returns>A string with the type name.</returns>
		public override string GetTypeName(TypeNameCase nameCase) {
			switch(nameCase) {
				case TypeNameCase.UpperCase :
					return ResourceHelper.GetString("BaseInterlineTypeNameL");
				case TypeNameCase.LowerCase :
					return ResourceHelper.GetString("BaseInterlineTypeNameL");
				case TypeNameCase.CapitalizedCase :
					string typeName = ResourceHelper.GetString("BaseInterlineTypeNameL");
					return string.IsNullOrEmpty(typeName) ? typeName : char.ToUpper(typeName[0]) + typeName.Substring(1);
				default :
					return base.GetTypeName(nameCase);
				}
			}
		
		/// <summary>
		/// Gets a list of data objects that has to be displayed or edited
		/// during properties manipulation.
		/// </summary>
		/// <param name="deepCopyDataObjects">True in order to create images of the managed properties.
		/// This is important in order to distinct between initial, buffered and actual objects and to support undo/redo functionality.
		/// True should not be specified when multiple objects data should be rendered for editing.</param>
		/// <returns>A list of data objects that are shown in the properties window.</returns>
		public override IList GetDataFromObject(bool deepCopyDataObjects) {
			IList list = base.GetDataFromObject(deepCopyDataObjects);

			// Get geometry from base and update the properties with the actual lines length
			BasePropertiesCollList collectionList = list as BasePropertiesCollList;
			if(collectionList != null) {
				Line2DProperties lineProperties = collectionList.GetTypedObject(typeof(Line2DProperties)) as Line2DProperties;
				if(lineProperties != null) {
					lineProperties.Length = this.Length;
				}
			}
			return list;
			}
		
		/// <summary>
		/// Occures rwhen applied data occured.
		/// </summary>
		/// <param name="eventArgs">Event args.</param>
		protected override void OnAppliedData (AppliedDataEventArgs eventArgs) {
			base.OnAppliedData (eventArgs);
			double oldLength = Length;
			Line2DProperties properties = this.LineProps;
			if(properties != null) {
				double newLength = properties.Length;
				// A zero length entered in the properties is ignored, so the element cannot
				// collapse to a point.
				if(!Util.NearZero(newLength)) {	// do nothing if one of the lengths are 0
					if(!Util.NearEqual(oldLength, newLength)) {
						double translationLength = newLength - oldLength;
						Line3 line = new Line3(startPoint, endPoint);
						// The length change is split evenly between both ends, so the centre stays
						// put; from 4 to 6 each end moves out by 1. The second line is not
						// adjusted.
						line.Extend(0.5*translationLength, 0.5*translationLength);
						startPoint.CopyValuesFrom(line.p1);
						endPoint.CopyValuesFrom(line.p2);
				}
			}
			}
            // The deviation style is cloned from the shared style list so per-element scaling does
            // not alter the shared entry.
            if (LineProps.LineProps.LineStyle == LineStyle.Deviation) {
                deviationStyle = (DrawUtil.GdiDeviationLineStyleList.GetGDIDeviationStyle(LineProps.LineProps.PenStyle) as GDIDeviationLineStyle).Clone() as GDIDeviationLineStyle;
            }
            ComputeScaleDeviation();
        }
	}
}
