using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

using Torvolio.CyMath.Geo2D;

using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		A part of a construction (its frame, a casement or an element) shown in the construction
	///		view: it draws the copy its properties hold and refers to the construction's own part, which
	///		receives edited values; the reference is null after deserialization until the view sets it.
	/// </summary>
	[Serializable]
	public abstract class ConstructionPartObject<T, TProps> : ConstructionObject
		where T : class, ICloneable, ICopyable<T>
		where TProps : ConstructionPartProperties<T>
	{
		protected T reference;

		protected ConstructionPartObject(Document document, int drawingPriority, T reference, TProps props)
			: base(document)
		{
			this.drawingPriority = drawingPriority;
			this.reference = reference;
			this.objectProps.Add(props);
		}

		/// <summary>
		///		A new part placed by a tool: the tool's properties are cloned, so they stay apart from the
		///		placed part.
		/// </summary>
		protected ConstructionPartObject(Document document, int drawingPriority, TProps toolProps)
			: this(document, drawingPriority, null, (TProps)((CyDialogData)toolProps).Clone())
		{
		}

		protected ConstructionPartObject(ConstructionPartObject<T, TProps> source) : base(source)
		{
			this.reference = source.reference;
		}

		protected ConstructionPartObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.reference = null;
		}

		/// <summary>
		///		The copy of the part that is drawn and edited.
		/// </summary>
		protected T Part
		{
			get
			{
				TProps property = this.objectProps.GetTypedObject(typeof(TProps)) as TProps;
				return property != null ? property.PartValue : null;
			}
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			// Copies the edited values held in the properties back into the construction's part.
			if (this.reference != null)
				this.reference.CopyValuesFrom(this.Part);
			base.OnAppliedData(eventArgs);
		}

		public override bool IsMutableBy(Modifications modifications)
		{
			// The parts follow the raster; they are not moved or resized on their own.
			return false;
		}

		/// <summary>
		///		Draws a contour of the part with the line given, unfilled.
		/// </summary>
		protected void InsertContour(ViewMan2D viewMan, Poly2 contour, LineProperties line)
		{
			viewMan.InsertPoly2(this, contour, line, FillProperties.Default,
				V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		///		A copy made by the class's own copy constructor.
		/// </summary>
		public override object CloneUndo()
		{
			return Activator.CreateInstance(GetType(), this);
		}

		public override object Clone()
		{
			ConstructionPartObject<T, TProps> ret = (ConstructionPartObject<T, TProps>)CloneUndo();
			ret.objectGuid = Guid.NewGuid();
			return ret;
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			if (nameCase == TypeNameCase.Lower)
				// The type name's resource key is "str" and the class name ("strFrameObject").
				return ResourceHelper.GetString("str" + GetType().Name);
			return base.GetTypeName(nameCase);
		}
	}
}
