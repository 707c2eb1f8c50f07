using System;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Settings;
using Torvolio.PlugIns.StartWizard;
using Torvolio.CyCore.Views;
using Torvolio.PrilaZo;

namespace ProjectWizard
{
	/// <summary>
	/// Wizard data for the project page: unit, grid, drawing scale, terrain and 3D-view options.
	/// </summary>
	internal class NewProjectData : CyDialogData, ICyWizardPageProvider, ICyDialogDefaultsProvider
	{
		#region Constructors

		/// <summary>
		/// Creates a new instance of class <see cref="NewProjectData"/>.
		/// </summary>
		internal NewProjectData()
		{
			Flags = Unit.Flags;
			GridSize = (float)Application.Settings.Grid.GridSize;
            m_saveSettings = true;

            AppSettings settings = Application.Settings;

            View2DProperties props = new View2DProperties(false);
            props.ReadDefaultScale(new CyDialogDefaultsEventArgs(props, false));

            // Only scales whose magnitude is greater than 1 replace the default of 50; 1 or 0 keep
            // 50.
            if (Math.Abs(props.Scale) > 1.00001) 
            {
                m_scale = (float)props.Scale;
			}

			GridSize = (float)settings.Grid.GridSize;
			ShowGrid = settings.Grid.Enabled;

            // Bit 0 of the unit flags marks imperial units.
            UseImperial = ((int)settings.Unit.Flags & 1) == 1;

		    Open3DView = true;
            UnitId = Application.Settings.Unit.Units[1].PresentationDescription.ID;
        }

		/// <summary>
		/// Copy Constructor.
		/// </summary>
		/// <param name="ori">Copy source.</param>
		private NewProjectData(NewProjectData ori)
		{
			CopyValues(ori, this);
		}

		#endregion

		/// <summary>
		/// Copies the values to the <paramref name="destination"/> data object.
		/// </summary>
		/// <param name="destination">Copy destination object.</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			NewProjectData nv = destination as NewProjectData;
			if (null == nv)
				return;

			CopyValues(this, nv);
		}

		/// <summary>
		/// Creates a deep copy of this instance.
		/// </summary>
		/// <returns>Deep copy of this instance.</returns>
		public override object Clone()
		{
			return new NewProjectData(this);
		}

		#region ICyWizardPageProvider implementation

		/// <summary>
		/// Adds all wizard pages needed by this worker to the provided wizard dialog.
		/// </summary>
		/// <param name="args">Argument containing the dialog instance, which where the pages
		/// should be added to.</param>
		/// <returns>true if the page was added, false if no arguments were given.</returns>
		public bool AddWizardPages(CyWizardPageArgs args)
		{
			if (null == args)
				return false;

			NewProjectPage page = new NewProjectPage();
			page.SetDataReference(this);
			args.WizardDialog.AddWizardPage(page);

			return true;
		}

		#endregion

		#region Internal Members

		internal int UnitId { get; set; }

        internal bool UseImperial { get; set; }

		internal bool ShowTerrain { get; set; }

		internal bool Open3DView { get; set; }

		internal RoomType RoomType { get; set; }

	    internal float GridSize { get; set; }

	    internal bool ShowGrid { get; set; }

		internal UnitFlags Flags { get; set; }

		internal float Scale
		{
			get { return m_scale; }
			set { m_scale = value; }
		}

		/// <summary>
		/// Gets or sets whether settings need to be saved or not.
		/// </summary>
		public bool SaveSettings { get { return m_saveSettings; } set { m_saveSettings = value; } }

		#endregion

		/// <summary>
		/// Copies data from ori to dest.
		/// </summary>
		/// <param name="ori">Copy source.</param>
		/// <param name="dest">Copy destination.</param>
		private static void CopyValues(NewProjectData ori, NewProjectData dest)
		{
			dest.RoomType = ori.RoomType;
			dest.UnitId = ori.UnitId;
			dest.Flags = ori.Flags;
			dest.UseImperial = ori.UseImperial;

			dest.ShowTerrain = ori.ShowTerrain;
			dest.Open3DView = ori.Open3DView;

			dest.GridSize = ori.GridSize;
			dest.ShowGrid = ori.ShowGrid;
			dest.m_scale =ori.m_scale;
			dest.SaveSettings = ori.SaveSettings;
		}

		#region Implementation of ICyDialogDefaultsProvider

		/// <summary>
		/// Reads values from user configuration file for remembering user's last settings.
		/// </summary>
		/// <returns>True, if user settings were read successfully.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			Torvolio.PrilaZo.Configuration.CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (null == configCategory)
				return false;

			m_saveSettings = configCategory.GetValue<bool>("SaveSettings", true);

			// When the user chose not to save settings, only that choice is read and the
			// constructor values stay in place.
			if(!m_saveSettings)
				return true;

			// Each value falls back to the current property, so a missing key keeps whatever the
			// constructor set.
			RoomType = configCategory.GetValue<RoomType>("RoomType", RoomType);
			ShowTerrain = configCategory.GetValue<bool>("ShowTerrain", ShowTerrain);
			Open3DView = configCategory.GetValue<bool>("Open3DView", Open3DView);
		    GridSize = configCategory.GetValue <float> ("GridSize", GridSize);
		    ShowGrid = configCategory.GetValue<bool>("ShowGrid", ShowGrid);
			Flags = configCategory.GetValue<UnitFlags>("Flags", Flags);
			m_scale = configCategory.GetValue<float>("Scale", m_scale);
			UnitId = configCategory.GetValue<int>("Unit", UnitId);

			return true;
		}

		/// <summary>
		/// Writes current parameters with default values to the user configuration file.
		/// </summary>
		/// <returns>True, if user settings were saved successfully.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			Torvolio.PrilaZo.Configuration.CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (null == configCategory)
				return false;

			// SaveSettings is not written here, so ReadDefaults always finds its default of true
			// unless the key is set elsewhere.
			configCategory.SetValue("RoomType", RoomType);
			configCategory.SetValue("ShowTerrain", ShowTerrain);
			configCategory.SetValue("Open3DView", Open3DView);
		    configCategory.SetValue("GridSize", GridSize);
		    configCategory.SetValue("ShowGrid", ShowGrid);
			configCategory.SetValue("Flags", Flags);
			configCategory.SetValue("Scale", m_scale);
			configCategory.SetValue("Unit", UnitId);

			return configCategory.Configuration.PersistChanges();
		}
		#endregion

        #region Fields

        private float m_scale=50;
	    private bool m_saveSettings = true;

        #endregion
    }
}
