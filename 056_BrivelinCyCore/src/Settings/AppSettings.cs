using System;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The program's settings (<see cref="Application.Settings"/>): the common and general
	/// settings, the paths, the messages, the grid, snapping and selection. Each part is a dialog
	/// data object of the settings dialog and reads its defaults from the configuration.
	/// </summary>
	public class AppSettings : CyDialogObject
	{
		private readonly CommonSettings common = new CommonSettings();
		private readonly GeneralSettings general = new GeneralSettings();
		private readonly PathSettings path = new PathSettings();
		private readonly MessageSettings message = new MessageSettings();
		private readonly GridSettings grid = new GridSettings();
		private readonly SnapSettings snap = new SnapSettings();
		private readonly SnapOnObjectsSettings snapOnObjects = new SnapOnObjectsSettings();
		private readonly SelectionSettings selection = new SelectionSettings();
		private readonly UnitSettings unit = new UnitSettings();
		private bool showCommon;

		public AppSettings()
		{
			this.dataObjects.Add(this.common);
			this.dataObjects.Add(this.general);
			this.dataObjects.Add(this.path);
			this.dataObjects.Add(this.message);
			this.dataObjects.Add(this.grid);
			this.dataObjects.Add(this.snap);
			this.dataObjects.Add(this.snapOnObjects);
			this.dataObjects.Add(this.selection);
			this.dataObjects.Add(this.unit);
		}

		/// <summary>
		/// Applies the update settings that the vendor presets (the update category of the read-only preset
		/// configuration) over the user's; without a preset configuration nothing changes.
		/// </summary>
		public void AppendUpdateSettings()
		{
			Torvolio.PrilaZo.Configuration.CyConfig preset = Torvolio.PrilaZo.GlobalConfig.PresetConfig;
			if (preset != null)
			{
				Torvolio.PrilaZo.Update.UpdateManager.Options.ReadDefaults(preset.Categories["Update"]);
			}
		}

		public CommonSettings Common
		{
			get { return this.common; }
		}

		public GeneralSettings General
		{
			get { return this.general; }
		}

		public PathSettings Path
		{
			get { return this.path; }
		}

		public MessageSettings Message
		{
			get { return this.message; }
		}

		public GridSettings Grid
		{
			get { return this.grid; }
		}

		public SnapSettings Snap
		{
			get { return this.snap; }
		}

		public SnapOnObjectsSettings SnapOnObjects
		{
			get { return this.snapOnObjects; }
		}

		public SelectionSettings Selection
		{
			get { return this.selection; }
		}

		public UnitSettings Unit
		{
			get { return this.unit; }
		}

		/// <summary>
		/// True when the settings dialog shows the common settings page.
		/// </summary>
		public bool ShowCommon
		{
			get { return this.showCommon; }
			set { this.showCommon = value; }
		}

		/// <summary>
		/// Reads the defaults needed before the main window is built: common and general settings,
		/// paths and messages.
		/// </summary>
		public void ReadDefaults_1()
		{
			ReadDefaults(this.common);
			ReadDefaults(this.general);
			ReadDefaults(this.path);
			ReadDefaults(this.message);
		}

		/// <summary>
		/// Reads the defaults of the drawing aids (grid, snapping, selection) and the units.
		/// </summary>
		public void ReadDefaults_2()
		{
			ReadDefaults(this.grid);
			ReadDefaults(this.snap);
			ReadDefaults(this.snapOnObjects);
			ReadDefaults(this.selection);
			ReadDefaults(this.unit);
		}

		/// <summary>
		/// Called after the plug-ins registered their object types: the kinds of objects that can
		/// be picked and snapped to get every registered kind they don't hold yet.
		/// </summary>
		public void UpdateObjectInfos()
		{
			foreach (StringObjectPair category in Application.CategoryDict)
			{
				TypeStringDictionary types = category.Value as TypeStringDictionary;
				if (types == null)
				{
					continue;
				}

				foreach (TypeStringPair type in types)
				{
					if (!this.selection.SelectableObjectsList.Contains(type.Key))
					{
						this.selection.SelectableObjectsList.Add(type.Key);
					}

					if (!this.snap.SnapableObjects.Contains(type.Key))
					{
						this.snap.SnapableObjects.Add(type.Key);
					}
				}
			}
		}

		/// <summary>
		/// Reads the defaults of one part (a part never written keeps its values).
		/// </summary>
		private static void ReadDefaults(CyDialogData settings)
		{
			ICyDialogDefaultsProvider provider = settings as ICyDialogDefaultsProvider;
			if (provider != null)
			{
				provider.ReadDefaults(new CyDialogDefaultsEventArgs(settings, false));
			}
		}
	}
}
