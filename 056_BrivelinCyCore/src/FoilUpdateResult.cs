using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// What a foil's Initialize* step hands to its Finalize* step: whether it disabled the view
	/// managers (and Finalize must enable them again), the update reason and a free tag.
	/// </summary>
	[Serializable]
	public class FoilUpdateResult : ICloneable, ISerializable
	{
		private bool enableAllViewMans;
		private BaseObjectEventDescription updateReason;
		private int count;
		[NonSerialized]
		private object tag;

		public FoilUpdateResult(bool enableAllViewMans, int count)
		{
			this.enableAllViewMans = enableAllViewMans;
			this.updateReason = BaseObjectEventDescription.None;
			this.count = count;
		}

		public FoilUpdateResult(FoilUpdateResult source)
		{
			if (source != null)
			{
				this.CopyValuesFrom(source);
			}
		}

		protected FoilUpdateResult(SerializationInfo info, StreamingContext context)
		{
			this.enableAllViewMans = info.GetBoolean("enableAllViewMans");
			this.updateReason = (BaseObjectEventDescription)info.GetValue("updateReason", typeof(BaseObjectEventDescription));
			this.count = info.GetInt32("count");
		}

		/// <summary>
		/// True when Initialize* disabled the view managers, so Finalize* enables them again.
		/// </summary>
		public bool EnableAllViewMans
		{
			get { return this.enableAllViewMans; }
			set { this.enableAllViewMans = value; }
		}

		/// <summary>
		/// Why the objects are updated; Document.InitializeMutationUpdate sets it, so a foil can
		/// tell a mutation from other updates when it finalizes.
		/// </summary>
		public BaseObjectEventDescription UpdateReason
		{
			get { return this.updateReason; }
			set { this.updateReason = value; }
		}

		/// <summary>
		/// The number of objects the update is about.
		/// </summary>
		public int Count
		{
			get { return this.count; }
		}

		public object Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}

		public virtual void CopyValuesFrom(FoilUpdateResult source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			this.enableAllViewMans = source.enableAllViewMans;
			this.updateReason = source.updateReason;
			this.count = source.count;
			this.tag = source.tag;
		}

		public virtual object Clone()
		{
			return new FoilUpdateResult(this);
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("enableAllViewMans", this.enableAllViewMans);
			info.AddValue("updateReason", this.updateReason);
			info.AddValue("count", this.count);
		}
	}
}
