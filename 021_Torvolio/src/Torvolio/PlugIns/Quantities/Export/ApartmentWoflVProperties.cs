using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Model;

namespace Torvolio.PlugIns.Quantities.Export
{
	/// <summary>
	/// The living-area (WoFlV) data of an apartment, kept among the apartment's properties and
	/// edited on the ApartmentWoflVPropertiesPage: whether the apartment counts as enclosed.
	/// A new object stays new until values are written into it (the page's edit or an applied
	/// copy); the plug-in takes new ones off the apartment again when the dialog closes.
	/// </summary>
	[Serializable]
	public class ApartmentWoflVProperties : BaseProperties
	{
		private bool isEnclosed;

		[NonSerialized]
		private bool isNew;

		public ApartmentWoflVProperties() : base(typeof(BApartment), 0)
		{
			this.isEnclosed = true;
			this.isNew = true;
		}

		public ApartmentWoflVProperties(ApartmentWoflVProperties source) : base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			this.isEnclosed = source.isEnclosed;
			this.isNew = source.isNew;
		}

		// serialization constructor: stored data is not new
		protected ApartmentWoflVProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.isEnclosed = info.GetBoolean("IsEnclosed");
		}

		/// <summary>
		/// True when the apartment is a closed unit.
		/// </summary>
		public bool IsEnclosed
		{
			get { return isEnclosed; }
			set
			{
				isEnclosed = value;
				isNew = false;
			}
		}

		/// <summary>
		/// True while no values were written into the object since it was made.
		/// </summary>
		public bool IsNew
		{
			get { return isNew; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			if (destination == this)
				return;

			ApartmentWoflVProperties woflVProperties = destination as ApartmentWoflVProperties;

			if (woflVProperties == null)
				throw new BaseArgumentException("Parameter 'destination' is not of type 'ApartmentWoflVProperties'.");

			base.CopyValuesTo(destination);
			woflVProperties.IsEnclosed = isEnclosed;
		}

		public override object Clone()
		{
			return new ApartmentWoflVProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("IsEnclosed", isEnclosed);
		}
	}
}
