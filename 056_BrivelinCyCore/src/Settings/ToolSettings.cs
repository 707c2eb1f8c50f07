using System;
using System.Collections.Generic;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The settings of the tools: for each tool registered with an options control
	/// (<see cref="Application.OptionsControlTools"/>) whether the control is shown while the tool
	/// runs.
	/// </summary>
	public class ToolSettings : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		private readonly CheckableTypeList toolsWithOptionsControl = new CheckableTypeList();

		public ToolSettings()
			: base()
		{
		}

		public ToolSettings(ToolSettings source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// The tools with an options control, checked when the control is shown. Tools registered
		/// since the list was last read are added checked.
		/// </summary>
		public CheckableTypeList ToolsWithOptionsControl
		{
			get
			{
				foreach (KeyValuePair<Type, string> tool in Application.OptionsControlTools)
				{
					if (!this.toolsWithOptionsControl.ContainsType(tool.Key))
					{
						this.toolsWithOptionsControl.Add(new CheckableType(tool.Key, tool.Value, true));
					}
				}
				return this.toolsWithOptionsControl;
			}
		}

		/// <summary>
		/// Whether the tool of the type shows its options control (tools not in the list do).
		/// </summary>
		public bool IsOptionsControlShown(Type toolType)
		{
			foreach (CheckableType type in this.ToolsWithOptionsControl)
			{
				if (type.Type == toolType)
				{
					return type.Checked;
				}
			}
			return true;
		}

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			ToolSettingsPage page = new ToolSettingsPage();
			page.SetDataReference(this);
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(page);
			}
			else
			{
				args.PageContainer.PageNodes.Add(page);
			}
			return true;
		}

		/// <summary>
		/// Reads the tools whose options control is switched off (their full type names, separated
		/// by ';').
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			string hidden = category.GetValue<string>("ToolsWithoutOptionsControl", string.Empty) ?? string.Empty;
			List<string> hiddenNames = new List<string>(hidden.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
			foreach (CheckableType type in this.ToolsWithOptionsControl)
			{
				type.Checked = !hiddenNames.Contains(type.Type.FullName);
			}
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			List<string> hiddenNames = new List<string>();
			foreach (CheckableType type in this.ToolsWithOptionsControl)
			{
				if (!type.Checked)
				{
					hiddenNames.Add(type.Type.FullName);
				}
			}
			category.SetValue("ToolsWithoutOptionsControl", string.Join(";", hiddenNames.ToArray()));
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			ToolSettings target = destination as ToolSettings;
			if (target == null || target == this)
			{
				return;
			}
			target.toolsWithOptionsControl.Clear();
			foreach (CheckableType type in this.toolsWithOptionsControl)
			{
				target.toolsWithOptionsControl.Add(new CheckableType(type));
			}
		}

		public override object Clone()
		{
			return new ToolSettings(this);
		}
	}
}
