using System;
using System.Text;
using System.Configuration;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// Settings data for formula creation.
	/// </summary>
	[Serializable]
	public class FormulaCreatorSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		#region ---- Private variables ------------------------------------------------

		private string half;
		private string third;
		private string twoThird;
		private string add;
		private string multiply;
		private string sin;
		private double volumeThreshold;

		#endregion ---- Private variables ------------------------------------------------

		#region ---- Constructor ------------------------------------------------

		/// <summary>
		/// Constructor
		/// </summary>
		public FormulaCreatorSettings() : base()
		{
			// The defaults are display texts and not parsed numbers; third and twoThird are
			// truncated decimals.
			half = "0.5";
			third = "0.3";
			twoThird = "0.6";
			add = "+";
			multiply = "*";
			sin = "sin";
			// Starts at the same value that ReadDefaults falls back to when no stored value
			// exists.
			volumeThreshold = ThresholdVolume;
		}
		/// <summary>
		/// Copy ctor.
		/// </summary>
		public FormulaCreatorSettings (FormulaCreatorSettings source) : base (source)
		{
			// The base copy constructor runs first, then the private fields are copied.
			source.copyValuesToPrivate(this);
		}

		#endregion ---- Constructor ------------------------------------------------

		#region ---- Implementation of ISerializable ------------------------------------------------

		/// <summary>
		/// Constructor, initializing new instance with stored data.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">streaming context</param>
		protected FormulaCreatorSettings(SerializationInfo info, StreamingContext context) 
			: base (info, context)
		{
			// Each key must match the one written in GetObjectData.
			half = info.GetString("half");
			third = info.GetString("third");
			twoThird = info.GetString("twoThird");
			add = info.GetString("add");
			multiply = info.GetString("multiply");
			sin = info.GetString("sin");
			volumeThreshold = info.GetDouble ("volumeThreshold");
		}
		#endregion ---- Implementation of ISerializable ------------------------------------------------

		#region ---- Public properties ------------------------------------------------

		/// <summary>
		/// Characters to be used when creating formulas.
		/// </summary>
		public string Half
		{
			get { return this.half; }
			set { this.half = value; }
		}

		/// <summary>
		/// Characters to be used when creating formulas.
		/// </summary>
		public string Third
		{
			get { return this.third; }
			set { this.third = value; }
		}

		/// <summary>
		/// Characters to be used when creating formulas.
		/// </summary>
		public string TwoThird
		{
			get { return this.twoThird; }
			set { this.twoThird = value; }
		}

		/// <summary>
		/// Characters to be used when creating formulas.
		/// </summary>
		public string Add
		{
			get { return this.add; }
			set { this.add = value; }
		}

		/// <summary>
		/// Characters to be used when creating formulas.
		/// </summary>
		public string Multiply
		{
			get { return this.multiply; }
			set { this.multiply = value; }
		}

		/// <summary>
		/// Characters to be used when creating formulas.
		/// </summary>
		public string Sin
		{
			get { return this.sin; }
			set { this.sin = value; }
		}
		/// <summary>
		/// Volume threshold.
		/// </summary>
		public double VolumeThreshold
		{
			get { return this.volumeThreshold; }
			set { this.volumeThreshold = value; }
		}
		#endregion ---- Public properties ------------------------------------------------

		#region ---- Public methods ------------------------------------------------

		/// <summary>
		/// Copies the properties' values of the current instance to the given destination object.
		/// </summary>
		/// <param name="destination">Destination object to copy properties' values to.</param>
		/// <exception cref="BaseArgumentNullException">If given argument is <c>null</c>.</exception>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}
			// A destination of another CyDialogData type is ignored without error.
			FormulaCreatorSettings typedDest = destination as FormulaCreatorSettings;
			if (typedDest == null)
			{
				return;
			}
			// Base-class values are not copied by this method.
			this.copyValuesToPrivate(typedDest);
		}

		/// <summary>
		/// See <see cref="ICyDialogDefaultsProvider.ReadDefaults"/>.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// validate the category reference and cast it to its instance type
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			// read all the stored settings
			CyConfigOption temp = category.Options["half"];
			if (temp != null)
			{
				if (temp.Value != null)
				{
					// The cast throws if a stored value is not a string.
					this.half = (string)temp.Value;
				}
			}

			temp = category.Options["third"];
			if (temp != null)
			{
				if (temp.Value != null)
				{
					this.third = (string)temp.Value;
				}
			}

			temp = category.Options["twoThird"];
			if (temp != null)
			{
				if (temp.Value != null)
				{
					this.twoThird = (string)temp.Value;
				}
			}

			temp = category.Options["add"];
			if (temp != null)
			{
				if (temp.Value != null)
				{
					this.add = (string)temp.Value;
				}
			}

			temp = category.Options["multiply"];
			if (temp != null)
			{
				if (temp.Value != null)
				{
					this.multiply = (string)temp.Value;
				}
			}

			temp = category.Options["sin"];
			if (temp != null)
			{
				if (temp.Value != null)
				{
					this.sin = (string)temp.Value;
				}
			}
			// Unlike the symbols, a missing threshold resets to the default rather than keeping
			// the current value.
			this.volumeThreshold = category.GetValue("volumeThreshold", 0.000001);

			return true;
		}

		/// <summary>
		/// See <see cref="ICyDialogDefaultsProvider.WriteDefaults"/>.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// validate the category reference and cast it to its instance type
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			// write all the settings
			CyConfigOption temp = category.Options["half", true];
			if (temp != null)
			{
				temp.Value = this.half;
			}

			temp = category.Options["third", true];
			if (temp != null)
			{
				temp.Value = this.third;
			}

			temp = category.Options["twoThird", true];
			if (temp != null)
			{
				temp.Value = this.twoThird;
			}

			temp = category.Options["add", true];
			if (temp != null)
			{
				temp.Value = this.add;
			}

			temp = category.Options["multiply", true];
			if (temp != null)
			{
				temp.Value = this.multiply;
			}

			temp = category.Options["sin", true];
			if (temp != null)
			{
				temp.Value = this.sin;
			}


			// The return value reports only whether the configuration could be persisted.
			category.SetValue("volumeThreshold", this.volumeThreshold);

			// set persitance
			return category.Configuration.PersistChanges();
		}
		#endregion ---- Public methods ------------------------------------------------

		#region ---- Implementation of ICloneable ------------------------------------------------

		/// <summary>
		/// See <see cref="ICloneable.Clone"/>.
		/// </summary>
		/// <returns>instance clone</returns>
		public override object Clone()
		{
			// Copy constructor keeps both base and private values.
			return new FormulaCreatorSettings(this);
		}
		#endregion ---- Implementation of ICloneable ------------------------------------------------

		#region ---- Implementation of ISerializable ------------------------------------------------

		/// <summary>
		/// See <see cref="ISerializable.GetObjectData"/>.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">streaming context</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Base data must be written first and is read in the base deserialization constructor.
			base.GetObjectData(info, context);
			info.AddValue("half", this.half);
			info.AddValue("third", this.third);
			info.AddValue("twoThird", this.twoThird);
			info.AddValue("add", this.add);
			info.AddValue("multiply", this.multiply);
			info.AddValue("sin", this.sin);
			info.AddValue("volumeThreshold", this.volumeThreshold);
		}
		#endregion ---- Implementation of ISerializable ------------------------------------------------

		#region ---- Private methods ------------------------------------------------

		/// <summary>
		/// Copies the properties' values of the current instance to the given destination object.
		/// </summary>
		/// <param name="destination">Destination object to copy properties' values to.</param>
		private void copyValuesToPrivate(FormulaCreatorSettings destination)
		{
			// Copies strings by reference, which is fine because strings are immutable.
			destination.half = this.half;
			destination.third = this.third;
			destination.twoThird = this.twoThird;
			destination.add = this.add;
			destination.multiply = this.multiply;
			destination.sin = this.sin;
			destination.volumeThreshold = this.volumeThreshold;
		}

		#endregion ---- Private methods ------------------------------------------------

		#region ---- Member variables ------------------------------------------------

		// thresholds
		private const double ThresholdVolume = 0.000001;

		#endregion ---- Member variables ------------------------------------------------
	}
}
