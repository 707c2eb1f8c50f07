/*
 * Holds a mounting profile's wind and snow load limits, anchor flag, mounting direction and
 * statics flag, and carries them through copying, cloning and binary serialization. The copy
 * constructor, CopyValuesTo and Clone all route into the private CopyValues for this class's
 * fields and leave base fields to the base class. GetObjectData writes every field under a fixed
 * key. The serialization constructor reads the keys back and gates each later field on a class
 * version so that older streams still load.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	#region MountingProfileItem

	[Serializable]
	[ClassVersion(MountingProfileItem.CurrentVersion)]
	public class MountingProfileItem : MountingSystemItem, ICopyable<MountingProfileItem>
	{
		#region fields

		private double maxWindload;
		private double maxSnowLoad;
		private bool hasAnchors;
		private MountingDirection mountingDirection;
		private bool connectorsChangeStatics;
		private double maxSnowLoadNGP;
		private double maxSnowLoadNGPHW;
		private double maxWindLoadNGP;

		/// <summary>
		/// Each version adds keys: 2 adds hasAnchors, 3 adds mountingDirection, 4 adds
		/// connectorsChangeStatics, and 5 adds the three NGP loads.
		/// </summary>
		private const int CurrentVersion = 5;

		#endregion fields

		#region ctor

		public MountingProfileItem(string identifier)
			: base(identifier)
		{ }

		/// <summary>
		/// The base constructor copies base state, and CopyValues then copies this class's eight
		/// fields, so the copy is complete without going through CopyValuesTo.
		/// </summary>
		public MountingProfileItem(MountingProfileItem source)
			: base(source)
		{
			source.CopyValues(this);
		}

		protected MountingProfileItem(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// A missing key or a type mismatch is caught and logged, so fields after the failing
			// read keep their defaults and deserialization does not fail.
			try
			{
				this.maxSnowLoad = info.GetDouble("maxSnowLoad");
				this.maxWindload = info.GetDouble("maxWindload");
				// Each branch reads keys only when the version is above the one that added them.
				// For version 3, hasAnchors and mountingDirection are read, while
				// connectorsChangeStatics and the NGP loads stay false and 0.
				int version = Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(this.GetType().FullName);

				if (version > 1)
				{
					this.hasAnchors = info.GetBoolean("hasAnchors");
				}
				if (version > 2)
				{
					this.mountingDirection = (MountingDirection)info.GetInt32("mountingDirection");
				}
				else
				{
					// Data older than version 3 has no direction, so both flags are set, combined
					// by bitwise OR.
					this.mountingDirection = MountingDirection.Vertical | MountingDirection.Horizontal;
				}
				if (version > 3)
				{
					this.connectorsChangeStatics = info.GetBoolean("connectorsChangeStatics");
				}
				if (version > 4)
				{
					// The key is spelled "maxWindloadNGP" to match GetObjectData, and renaming
					// either side breaks round-tripping.
					this.maxWindLoadNGP = info.GetDouble("maxWindloadNGP");
					this.maxSnowLoadNGP = info.GetDouble("maxSnowLoadNGP");
					this.maxSnowLoadNGPHW = info.GetDouble("maxSnowLoadNGPHW");
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, e.Message);
			}
		}

		#endregion ctor

		#region properties

		public double MaxSnowLoad { get { return this.maxSnowLoad; } set { this.maxSnowLoad = value; } }
		public double MaxWindload { get { return this.maxWindload; } set { this.maxWindload = value; } }
		public double MaxSnowLoadNGP { get { return this.maxSnowLoadNGP; } set { this.maxSnowLoadNGP = value; } }
		public double MaxWindLoadNGP { get { return this.maxWindLoadNGP; } set { this.maxWindLoadNGP = value; } }
		public double MaxSnowLoadNGPHW { get { return this.maxSnowLoadNGPHW; } set { this.maxSnowLoadNGPHW = value; } }
		public bool HasAnchors { get { return this.hasAnchors; } set { this.hasAnchors = value; } }
		public MountingDirection MountingDirection { get { return this.mountingDirection; } set { this.mountingDirection = value; } }
		public bool ConnectorsChangeStatics { get { return this.connectorsChangeStatics; } set { this.connectorsChangeStatics = value; } }

		#endregion properties

		#region public methods ICopyable<MountingProfileItem> Members

        /// <summary>
        /// Throws on null and does nothing when the destination is this instance; otherwise it
        /// copies this class's fields first, then the base fields.
        /// </summary>
        public void CopyValuesTo(MountingProfileItem destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			if (destination == this)
			{
				return;
			}
			this.CopyValues(destination);
			base.CopyValuesTo(destination);
		}

		/// <summary>
		/// Delegates to source.CopyValuesTo(this), so the same null and self checks apply.
		/// </summary>
		public void CopyValuesFrom(MountingProfileItem source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			if (source == this)
			{
				return;
			}
			source.CopyValuesTo(this);
		}

		#endregion public methods ICopyable<MountingProfileItem> Members

		#region ICloneable Members

		public override object Clone()
		{
			return new MountingProfileItem(this);
		}

		#endregion ICloneable Members

		#region private methods

		private void CopyValues(MountingProfileItem destination)
		{
			destination.maxWindload = this.maxWindload;
			destination.maxSnowLoad = this.maxSnowLoad;
			destination.hasAnchors = this.hasAnchors;
			destination.mountingDirection = this.mountingDirection;
			destination.connectorsChangeStatics = this.connectorsChangeStatics;
			destination.maxSnowLoadNGP = this.maxSnowLoadNGP;
			destination.maxSnowLoadNGPHW = this.maxSnowLoadNGPHW;
			destination.maxWindLoadNGP = this.maxWindLoadNGP;
		}

		#endregion private methods

		#region ISerializable member

		/// <summary>
		/// Writes every field whatever the version, with the enum stored as its int value. The key
		/// strings must match the ones read by the serialization constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("maxWindload", this.maxWindload);
			info.AddValue("maxSnowLoad", this.maxSnowLoad);
			info.AddValue("hasAnchors", this.hasAnchors);
			info.AddValue("mountingDirection", (int)this.mountingDirection);
			info.AddValue("connectorsChangeStatics", this.connectorsChangeStatics);
			info.AddValue("maxWindloadNGP", this.maxWindLoadNGP);
			info.AddValue("maxSnowLoadNGP", this.maxSnowLoadNGP);
			info.AddValue("maxSnowLoadNGPHW", this.maxSnowLoadNGPHW);
		}

		#endregion ISerializable member
	}

	#endregion MountingProfileItem
}
