using System;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The units the program presents values in: for each kind of unit (indexed by
	/// <see cref="UnitType"/>) the unit with the user's chosen presentation, the imperial format
	/// flags and the fraction precision.
	/// </summary>
	public class UnitSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		private Unit[] units;
		private UnitFlags flags = UnitFlags.None;
		private FractionalPrecision precision = FractionalPrecision.SixtyFourth;

		public UnitSettings() : base()
		{
			this.units = CopyGlobalUnits();
		}

		private static Unit[] CopyGlobalUnits()
		{
			Unit[] globalUnits = GlobalConfig.Units ?? new Unit[0];
			Unit[] copy = new Unit[globalUnits.Length];
			for (int i = 0; i < globalUnits.Length; i++)
			{
				copy[i] = globalUnits[i] != null ? new Unit(globalUnits[i]) : null;
			}
			return copy;
		}

		public UnitSettings(UnitSettings source) : base(source)
		{
			this.units = new Unit[0];
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// The units by kind (<see cref="UnitType"/> as index).
		/// </summary>
		public Unit[] Units
		{
			get
			{
				// The application's settings are made when its class is first touched, which may come before
				// GlobalConfig has made the units: they take them on first use then.
				if (this.units.Length == 0)
				{
					this.units = CopyGlobalUnits();
				}
				return this.units;
			}
		}

		public UnitFlags Flags
		{
			get { return this.flags; }
			set { this.flags = value; }
		}

		public FractionalPrecision Precision
		{
			get { return this.precision; }
			set { this.precision = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			UnitSettings target = destination as UnitSettings;
			if (target == null || target == this)
			{
				return;
			}

			target.units = new Unit[this.Units.Length];
			for (int i = 0; i < this.Units.Length; i++)
			{
				target.units[i] = this.units[i] != null ? new Unit(this.units[i]) : null;
			}
			target.flags = this.flags;
			target.precision = this.precision;
		}

		/// <summary>
		/// Reads the chosen presentation of each unit and the format flags; false when nothing
		/// was written yet.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			for (int i = 0; i < this.Units.Length; i++)
			{
				if (this.units[i] != null)
				{
					int id = category.GetValue("Unit" + ((UnitType)i).ToString(), (int)this.units[i].PresentationDescription.ID);
					this.units[i].SetPresentationDescription((byte)id);
				}
			}
			this.flags = (UnitFlags)category.GetValue("Flags", (int)this.flags);
			this.precision = (FractionalPrecision)category.GetValue("Precision", (int)this.precision);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			for (int i = 0; i < this.Units.Length; i++)
			{
				if (this.units[i] != null)
				{
					category.SetValue("Unit" + ((UnitType)i).ToString(), (int)this.units[i].PresentationDescription.ID);
				}
			}
			category.SetValue("Flags", (int)this.flags);
			category.SetValue("Precision", (int)this.precision);
			return category.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new UnitSettings(this);
		}
	}
}
