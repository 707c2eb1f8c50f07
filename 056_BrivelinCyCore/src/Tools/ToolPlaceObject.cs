using System;
using System.Collections.Generic;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Places an object (e.g. a mesh or symbol loaded from a file) in the document: the object
	/// hangs at the cursor by its origin, and a click inserts a copy of it there into the foil.
	/// <see cref="SpecializedToolTypes"/> names, per kind of file, the placing tool that is used
	/// instead of this one (each has a constructor taking document and foil).
	/// </summary>
	public class ToolPlaceObject : ToolOnePoint
	{
		private static readonly Dictionary<IFileTypeCategory, Type> specializedToolTypes = new Dictionary<IFileTypeCategory, Type>();

		/// <summary>
		/// The object being placed; copies of it are inserted.
		/// </summary>
		protected BaseObject dragObject;

		/// <summary>
		/// The point of the object that goes to the clicked point.
		/// </summary>
		protected Vector3 referencePoint = new Vector3();

		private double angle;
		private double angleStep = Math.PI / 12.0;

		public ToolPlaceObject(BaseObject obj, Document doc, BFoil foil, string undoText)
			: this(obj, doc, foil, undoText, Tool.ExclusiveMode.Exclusive)
		{
		}

		public ToolPlaceObject(BaseObject obj, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, null, exclusiveMode)
		{
			this.dragObject = obj;
			if (obj != null)
			{
				Vector3 origin = obj.GetMutationOrigin(Modifications.Move);
				if (origin == null && obj.Transformation != null)
				{
					origin = obj.Transformation.ExtractTranslate();
				}
				if (origin != null)
				{
					this.referencePoint = new Vector3(origin);
				}
				this.cursor = new CursorBaseObject(this, obj, this.referencePoint);
			}
		}

		/// <summary>
		/// Per kind of file, the tool that places its content.
		/// </summary>
		public static Dictionary<IFileTypeCategory, Type> SpecializedToolTypes
		{
			get { return specializedToolTypes; }
		}

		/// <summary>
		/// The object being placed.
		/// </summary>
		public BaseObject DragObject
		{
			get { return this.dragObject; }
		}

		/// <summary>
		/// The angle (radians, about the vertical axis) the object is turned by when placed.
		/// </summary>
		public double Angle
		{
			get { return this.angle; }
			set { this.angle = value; }
		}

		/// <summary>
		/// The step (radians) the angle is changed by in the options control.
		/// </summary>
		public double AngleStep
		{
			get { return this.angleStep; }
			set { this.angleStep = value; }
		}

		protected override void CreateOptionsControl()
		{
			this.optionsControl = new ToolPlaceOptionsControl(this);
		}

		/// <summary>
		/// The copy of the object that is inserted.
		/// </summary>
		protected virtual BaseObject CloneDragObject()
		{
			return this.dragObject != null ? (BaseObject)this.dragObject.Clone() : null;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			BaseObject placed = CloneDragObject();
			if (placed == null)
			{
				return Result.Done;
			}

			Vector3 translation = this.currentPoint - this.referencePoint;
			if (!Util.NearZero(translation.Length))
			{
				placed.Move(translation, false);
			}
			if (!Util.NearZero(this.angle))
			{
				placed.Rotate(new Vector3(this.currentPoint), Vector3.unitZ, this.angle, false);
			}
			BFoil targetFoil = this.foil ?? this.document.FoilShell;
			this.document.Insert(placed, targetFoil, this.undoText);
			this.resultingObject = placed;
			return Result.Done;
		}
	}
}
