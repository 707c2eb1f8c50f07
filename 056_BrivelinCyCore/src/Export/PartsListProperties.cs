using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// The properties of an object that hold its parts list (see <see cref="IPartsListProvider"/>);
	/// subclasses create the list of their kind and add its prices and pages.
	/// </summary>
	[Serializable]
	public abstract class PartsListProperties : BaseProperties
	{
		protected BasePartsList partsList;

		protected PartsListProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		protected PartsListProperties(PartsListProperties source)
			: base(source)
		{
			this.partsList = source.partsList != null ? (BasePartsList)source.partsList.Clone() : null;
		}

		protected PartsListProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.partsList = (BasePartsList)info.GetValue("PartsList", typeof(BasePartsList));
		}

		/// <summary>
		/// The parts list (null until a subclass made one).
		/// </summary>
		public BasePartsList PartsList
		{
			get { return this.partsList; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			PartsListProperties target = destination as PartsListProperties;
			if (target != null && target != this)
			{
				if (this.partsList == null)
				{
					target.partsList = null;
				}
				else if (target.partsList != null && target.partsList.GetType() == this.partsList.GetType())
				{
					this.partsList.CopyValuesTo(target.partsList);
				}
				else
				{
					target.partsList = (BasePartsList)this.partsList.Clone();
				}
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("PartsList", this.partsList, typeof(BasePartsList));
		}
	}
}
