/*
 * A drawable element that holds a list of 3D line segments as one object, sharing a single
 * Line2DProperties entry. The constructor rejects null or empty input, copies the list and moves
 * the transformation to the centre of its bounding box. Geometry methods call the base class first
 * and then apply the same change to every segment. Insert2DRep converts every segment to view
 * coordinates and inserts them together as one V2DMultiLines. Length in the properties is kept at
 * 0, since the object has no single length.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;

using System.Runtime.Serialization;



namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// Serialized with one entry holding the segment list, under the same key for reading and
	/// writing.
	/// </summary>
	[Serializable]
	public class BaseMultiLines : BaseObject, IGrapics2DElement, IToggleOffsetProvider
	{
		///////////////////////////////////////////////////
		Line3List lines;
		
		/// <summary>
		/// Requires a non-null, non-empty list and non-null properties; otherwise it throws before
		/// anything is stored.
		/// </summary>
		public BaseMultiLines(Document doc, bool viewSpecific, Line3List lines, Line2DProperties properties) : base (doc)
		{
			this.ObjectVersion = 1;
			
			if (lines == null)		{throw new BaseArgumentNullException(A.PP.L(35454));}
			if (lines.Count <= 0)	{throw new BaseInvalidOperationException(A.PP.L(126766));}
			if (properties == null)	{throw new BaseArgumentNullException(A.PP.L(126811));}
			
			// The list is copied, so later changes by the caller do not reach this object.
			this.lines = lines.Copy();
			// Moves the transformation by the centre of the segments' bounding box.
			this.transformation.Move(this.lines.GetBBox().GetCenter());			
			
			int i;
			Line2DProperties p = (Line2DProperties)properties.Clone();
			// Length is forced to 0 because the properties cannot describe the length of several
			// segments.
			p.Length = 0.0d;
			i = this.objectProps.Add(p);
			
			this.objectViewSpecific = viewSpecific;
		}
		
		
		/// <summary>
		/// Copy Constructor
		/// </summary>
		/// <param name="source"></param>
		public BaseMultiLines(BaseMultiLines source) : base (source)			
		{	
			// The segment list is copied so that the copy and the source can be moved
			// independently.
			this.lines = source.lines.Copy();
		}
		
	
		
		// serialization
		protected BaseMultiLines(SerializationInfo info, StreamingContext context) : base (info, context)
		{
			// Reads the same key that GetObjectData writes.
			this.lines = (Line3List)info.GetValue(A.PP.L(35443), typeof(Line3List));
			
		}
		
		
		
		/// <summary>
		/// Any rotation about X, Y or Z is refused; every other modification is allowed.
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
		
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{}
		
		/// <summary>
		/// Each segment gets the same translation that the base applies to the transformation.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move (translation, createUndoEntry);
			
			// apply changes
			foreach(Line3 line in this.lines)
			{
				line.Translate(translation);	
			}
			
		}
		
		/// <summary>
		/// Each segment is rotated about the same center and axis.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			
			// apply changes
			foreach(Line3 line in this.lines)
			{
				line.Rotate(center, axis, angle);	
			}
		}
		
		/// <summary>
		/// The same matrix is applied to each segment.
		/// </summary>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform (matrix, createUndoEntry);
			
			// apply changes
			foreach(Line3 line in this.lines)
			{
				line.Transform(matrix);
			}
		}
		
		/// <summary>
		/// Mirrors every segment in the plane through center whose normal is axis.
		/// </summary>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			base.Mirror(center, axis, createUndoEntry);
			
			// apply changes (axis is the mirror plane's normal)
			Matrix4 matrix = Matrix4.Mirror(new Plane(axis, center));
			foreach(Line3 line in this.lines)
			{
				line.Transform(matrix);
			}
		}
		
		/// <summary>
		/// Uses the same rule as single lines: without a view-specific flag, the segments appear
		/// only in the top view.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (!this.IsViewSpecific && !(viewMan is ViewManTopView)) {return;}
			
			Line2List l2 = new Line2List();
			foreach (Line3 l in this.lines)
			{
				Line2 line2 = new Line2( viewMan.WCtoViewManC(l) );
				int i = l2.Add(line2);
			}
			
			// All converted segments go into one V2D object inserted for this object, carrying the
			// visible, selectable and snapable flags.
			V2D.V2DMultiLines multi =
				new V2D.V2DMultiLines(l2, this.LineProps.LineProps, V2D.V2DObjectBehaviorFlags.Visible | 
				                      								V2D.V2DObjectBehaviorFlags.Selectable | 
				                      								V2D.V2DObjectBehaviorFlags.Snapable); 
			
			viewMan.InsertV2DObject(this, multi);
		}
		
		/// <summary>
		/// No 3D representation is produced.
		/// </summary>
		public override void Insert3DRep(ViewMan3D viewMan)
		{}
		
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			return base.GetPoly2D(viewMan);
		}
		
		
		
		
		/// <summary>
		/// Clone this object.
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{
			// Clone assigns a fresh Guid; CloneUndo below does not.
			BaseMultiLines obj = new BaseMultiLines(this);
			obj.objectGuid = System.Guid.NewGuid();
			
			return obj;
		}
		
		/// <summary>
		/// Clone this object for undo queue.
		/// </summary>
		/// <returns></returns>	
		public override object CloneUndo()
		{
			return new BaseMultiLines(this);			
		}
		
		#region *** overiden Methods ***
		
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.plural:   	return ResourceHelper.GetString(A.PP.L(73308));
				case TypeNameCase.singular: 	return ResourceHelper.GetString(A.PP.L(1713));
				case TypeNameCase.technical:	return ResourceHelper.GetString(A.PP.L(73265));
				default: 						return base.GetTypeName(nameCase);
			}
		}
		
		/// <summary>
		/// Length in the returned properties is reset to 0 so it never shows a stale or meaningless
		/// value.
		/// </summary>
		public override System.Collections.IList GetDataFromObject(bool deepCopyDataObjects)
		{
			System.Collections.IList list = base.GetDataFromObject(deepCopyDataObjects);
			if (list is BasePropertiesCollList)
			{
				Line2DProperties props = (list as BasePropertiesCollList).GetTypedObject(typeof(Line2DProperties)) as Line2DProperties;
				if (props != null)
				{
					props.Length = 0d;
				}
			}
			return list;
		}
		
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
		}
		

		#endregion
		
		#region IToggleOffsetProvider Members
		
		/// <summary>
		/// Adds eight offsets, one from the bounding-box centre to each corner. For example, a box
		/// from (0,0,0) to (2,4,0) has centre (1,2,0); corner t0 gives (1,2,0) and corner t2 gives
		/// (-1,-2,0). For a flat box, the lower and upper corners give equal offsets.
		/// </summary>
		public bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			BBox3 temp = lines.GetBBox();
			Vector3 center = temp.GetCenter();
			Vector3 t0 = new Vector3(temp.min);
			Vector3 t1 = new Vector3(temp.min.x, temp.max.y, temp.min.z);
			Vector3 t2 = new Vector3(temp.max.x, temp.max.y, temp.min.z);
			Vector3 t3 = new Vector3(temp.max.x, temp.min.y, temp.min.z);
			Vector3 t4 = new Vector3(temp.min.x, temp.min.y, temp.max.z);
			Vector3 t5 = new Vector3(temp.min.x, temp.max.y, temp.max.z);
			Vector3 t6 = new Vector3(temp.max.x, temp.min.y, temp.max.z);
			Vector3 t7 = new Vector3(temp.max);
			
			int i0 = toggleOffsets.Add(center - t0);
			int i1 = toggleOffsets.Add(center - t1);
			int i2 = toggleOffsets.Add(center - t2);
			int i3 = toggleOffsets.Add(center - t3);
			
			int i4 = toggleOffsets.Add(center - t4);
			int i5 = toggleOffsets.Add(center - t5);
			int i6 = toggleOffsets.Add(center - t6);
			int i7 = toggleOffsets.Add(center - t7);
			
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
			base.GetObjectData (info, context);
			
			// Writes the segment list under the key that the serialization constructor reads.
			info.AddValue(A.PP.L(35443), this.lines);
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
		/// Callers get a read-only view of the segments; changes go through Move, Rotate, Transform
		/// and Mirror.
		/// </summary>
		public Line3List Lines
		{get {return Line3List.ReadOnly(this.lines);}}
		
			
		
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
		
		#endregion
	}
}
