using System;

using Torvolio.CyMath;

using Torvolio.PrilaZo;

using Torvolio.CyCore;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.ConstructionObject]</example>
	/// <summary>
	///		Repräsentiert die abstrakte Basisklasse aller Bauteilobjekte.
	/// </summary>
	[Serializable]
	public abstract class ConstructionObject : BaseObject
	{
		/// <param name="doc">Document</param>
		public ConstructionObject(Document doc) : base(doc) {}


		/// <summary>
		///		Copy constructor.
		/// </summary>
		/// <param name="source"></param>
		public ConstructionObject(ConstructionObject source) : base(source) {}


		/// <summary>
		/// 	Hiermit wird das Objekt aus der Datei deserialisiert.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected ConstructionObject(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) : base(info, context) {}



		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.ConstructionObject.UpdateModified]</example>
		/// <summary>
		///		Processes a change of some properties of an <i>TObject</i> instance.
		/// </summary>
		/// <param name="eventArgs">[BaseObject.BaseObjectEventArgs]</param>
		/// <remarks>
		///		The method <see cref="UpdateModified">UpdateModified</see>
		///		recalculates all dependent dimension which became invalid.
		///		For every such changed object the method <see cref="UpdateModified">UpdateModified</see> should be
		///		called.
		/// </remarks>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			BViewConstruction viewConstruction;
			// Before deserialization finishes the foil may not be connected yet, so the view is
			// looked up by its stored GUID instead.
			if (objectFoil == null)
				viewConstruction = objectDocument.FindBaseObjectByGuid(objectFoilGuid) as BViewConstruction;
			else
				viewConstruction = objectFoil as BViewConstruction;

			if (viewConstruction == null)
				return;

      // Objects inserted while the view builds its display raise events that must not trigger a
      // rebuild midway through.
      if (viewConstruction.CreatingConstructionObjects)
        return;

			// Update owner construction
			if ((eventArgs.Description == BaseObjectEventDescription.ReadyForSave) ||
				(eventArgs.Description == BaseObjectEventDescription.ReadyForSaveAs) ||
        (eventArgs.Description == BaseObjectEventDescription.Rotated) ||
        (eventArgs.Description == BaseObjectEventDescription.Deleted))
			{
				// The construction is first rebuilt from the current object list, so that
				// NotifyBaseObjectChanged computes with it, including a deleted object's removal.
				viewConstruction.ReconstructReferences();
				viewConstruction.NotifyBaseObjectChanged(this);
			}
		}



		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.ConstructionObject.OnAppliedData]</example>
		/// <summary>
		///		Event to catch the applied data of this object.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);


			// Update owner construction
			BViewConstruction viewConstruction = objectFoil as BViewConstruction;
			if (viewConstruction != null)
				viewConstruction.NotifyBaseObjectChanged(this);
		}
		
	}
}
