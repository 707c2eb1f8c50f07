/*
 * Keeps the three settings of a multi measure (where its first chain lies, how far the chains lie
 * apart and which flags it shows) on top of the shared base properties. It moves them between
 * objects, dialog defaults and serialized data. The copy constructor, CopyValuesTo and Clone all
 * let the base copy its part first and then call CopyOwnValuesTo for the three fields. The
 * serialization constructor must read the same keys that GetObjectData writes.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The properties of a multi measure (<see cref="BMeasureMulti"/>): how far its first chain lies
	/// from the measured line, how far the chains lie apart and what it shows.
	/// </summary>
	[Serializable]
	public class MeasureMultiProperties : BaseProperties, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// These initial values stay only for objects built by the first constructor; the copy and
		/// serialization constructors overwrite them.
		/// </summary>
		private double innerDistance = 0.5;
		private double distanceBetween = 0.3;
		private MultiMeasureDisplayOptions displayOptions = MultiMeasureDisplayOptions.None;

		public MeasureMultiProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public MeasureMultiProperties(MeasureMultiProperties source)
			: base(source)
		{
			// base(source) has already copied the shared values, so only the three fields of this
			// class are left to copy.
			source.CopyOwnValuesTo(this);
		}

		protected MeasureMultiProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.innerDistance = info.GetDouble("InnerDistance");
			this.distanceBetween = info.GetDouble("DistanceBetween");
			// The value is read back with the enum type that GetObjectData stored it as.
			this.displayOptions = (MultiMeasureDisplayOptions)info.GetValue("DisplayOptions", typeof(MultiMeasureDisplayOptions));
		}

		/// <summary>
		/// The distance of the first chain from the measured line.
		/// </summary>
		public double InnerDistance
		{
			get { return this.innerDistance; }
			set { this.innerDistance = value; }
		}

		/// <summary>
		/// The distance from one chain to the next.
		/// </summary>
		public double DistanceBetween
		{
			get { return this.distanceBetween; }
			set { this.distanceBetween = value; }
		}

		public MultiMeasureDisplayOptions DisplayOptions
		{
			get { return this.displayOptions; }
			set { this.displayOptions = value; }
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			// The current value is passed as the fallback, so a key missing from the category
			// leaves that setting as it was.
			this.innerDistance = category.GetValue<double>("InnerDistance", this.innerDistance);
			this.distanceBetween = category.GetValue<double>("DistanceBetween", this.distanceBetween);
			// The flags are stored as an int, so any combination round-trips; for example X |
			// Total is stored as 5.
			this.displayOptions = (MultiMeasureDisplayOptions)category.GetValue<int>("DisplayOptions", (int)this.displayOptions);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			category.SetValue("InnerDistance", this.innerDistance);
			category.SetValue("DistanceBetween", this.distanceBetween);
			category.SetValue("DisplayOptions", (int)this.displayOptions);
			// The result is whatever persisting returns, while a missing category gives false
			// without writing anything.
			return category.Configuration.PersistChanges();
		}

		private void CopyOwnValuesTo(MeasureMultiProperties target)
		{
			target.innerDistance = this.innerDistance;
			target.distanceBetween = this.distanceBetween;
			target.displayOptions = this.displayOptions;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			MeasureMultiProperties target = destination as MeasureMultiProperties;
			// The check against this skips copying onto itself. A destination of another type gets
			// only the base values.
			if (target != null && target != this)
			{
				this.CopyOwnValuesTo(target);
			}
		}

		public override object Clone()
		{
			return new MeasureMultiProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("InnerDistance", this.innerDistance);
			info.AddValue("DistanceBetween", this.distanceBetween);
			info.AddValue("DisplayOptions", this.displayOptions);
		}
	}
}
