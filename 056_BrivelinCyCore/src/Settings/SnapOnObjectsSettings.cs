using System;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The setting of snapping on the objects' own points in 3D views.
	/// </summary>
	public class SnapOnObjectsSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		private bool enabled = true;

		public SnapOnObjectsSettings() : base()
		{
		}

		public SnapOnObjectsSettings(SnapOnObjectsSettings source) : base(source)
		{
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// True when the cursor snaps to the objects' points in 3D views.
		/// </summary>
		public bool Enabled
		{
			get { return this.enabled; }
			set { this.enabled = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			SnapOnObjectsSettings target = destination as SnapOnObjectsSettings;
			if (target == null || target == this)
			{
				return;
			}

			target.enabled = this.enabled;
		}

		/// <summary>
		/// Reads the values from the configuration; false when nothing was written yet.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			this.enabled = category.GetValue("Enabled", this.enabled);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			category.SetValue("Enabled", this.enabled);
			return category.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new SnapOnObjectsSettings(this);
		}
	}
}
