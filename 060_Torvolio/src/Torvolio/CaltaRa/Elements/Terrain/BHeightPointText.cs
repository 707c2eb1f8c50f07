using System;
using System.Collections.Generic;
using System.Text;
using Torvolio.CyCore;
using Torvolio.CyCore.Text;
using System.Windows.Forms;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// Special ChildText used for terrain height points
	/// </summary>
	[Serializable]
	public class BHeightPointText : Torvolio.CyCore.Text.BChildText, IForbiddenFoilsProvider
	{		
		#region constructors
		
		public BHeightPointText(Torvolio.CyCore.Document doc, Torvolio.CyCore.BaseObject parentObject, Torvolio.CyCore.IView view, TextProperties properties)
			: base(doc, parentObject, view, properties, true, typeof(BHeightPointText), 0)
		{}
		
		public BHeightPointText(BHeightPointText source) : base(source) {}
		
		//deserialization ctor
		protected BHeightPointText(SerializationInfo b, StreamingContext c) : base(b, c) {}

		public override object Clone()
		{
			BHeightPointText clone = new BHeightPointText(this);
			// Clone gives the copy a new objectGuid so it can exist as a separate object beside
			// its source.
			clone.objectGuid = System.Guid.NewGuid();
			return clone;
		}

		/// <summary>
		/// Unlike Clone, the undo copy keeps the source's objectGuid, so restoring it brings back
		/// the same object identity.
		/// </summary>
		public override object CloneUndo()
		{
			return new BHeightPointText(this);
		}
		
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase) 
			{
				case TypeNameCase.Nominative: return ResourceHelper.GetString("strTerrainHeightTextSingular");
				case TypeNameCase.Nominative_Plural: return ResourceHelper.GetString("strTerrainHeightPlural");
				case TypeNameCase.Genitive: return ResourceHelper.GetString("strTerrainHeightGenitive");
				// Other cases fall back to the base class's type name.
				default: return base.GetTypeName(nameCase);
			}
		}
		#endregion

		#region methods

		/// <summary>
		/// Adds nothing beyond the base handling.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData( eventArgs );
		}

		/// <summary>
		/// The label goes with its height point when the point is deleted, in the same undo step; the
		/// label selected with the point is deleted with the selection, and Undo and Redo take out and put
		/// back the label they recorded with the point.
		/// </summary>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (eventArgs.Sender == this.Parent && eventArgs.Description == BaseObjectEventDescription.Deleted
				&& this.Foil != null && !this.IsSelected && !this.Document.DocUndoManager.IsReplaying)
				this.Document.Remove(this, Torvolio.CyCore.Document.UndoMode.CreateItem);
		}
		
		#endregion
		#region properties
		/// <summary>
		/// Static, so it reports no snapping for the type as a whole rather than per instance.
		/// </summary>
		public static SnapOptions SnapOptions 
		{ get { return SnapOptions.None; } }

		/// <summary>
		/// Each read returns a new list, so a caller changing it does not affect later reads.
		/// </summary>
		public List<System.Type> ForbiddenFoils => new List<Type> { typeof(BFoilAEC) };
		#endregion
	}
}
