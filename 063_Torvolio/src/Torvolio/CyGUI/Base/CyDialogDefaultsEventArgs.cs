using System;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data for reading and writing the defaults of a data object: the configuration category
	/// that holds them and the index that tells embedded objects of one type apart.
	/// </summary>
	public class CyDialogDefaultsEventArgs : EventArgs
	{
		private CyConfigCategory configCategory;
		private int prefixIndex = -1;
		private readonly CyDialogPage dialogPage;

		public CyDialogDefaultsEventArgs()
		{
		}

		/// <summary>
		/// Defaults asked for from a dialog page (the dialog's default button); the category is
		/// that of the page's data.
		/// </summary>
		public CyDialogDefaultsEventArgs(CyDialogPage dialogPage)
		{
			this.dialogPage = dialogPage;
			if (dialogPage != null && dialogPage.Data != null)
				this.configCategory = GlobalConfig.Categories[dialogPage.Data.GetCategoryName(CyConfigCategoryType.DefaultDialogData), false];
		}

		/// <summary>
		/// The dialog category of the data object; with createCategory false it is null when no
		/// defaults were ever written.
		/// </summary>
		public CyDialogDefaultsEventArgs(object dataObject, bool createCategory)
		{
			if (dataObject != null)
			{
				ICyConfigCategoryProvider provider = dataObject as ICyConfigCategoryProvider;
				string name = provider != null ? provider.GetCategoryName(CyConfigCategoryType.DefaultDialogData) : GlobalConfig.GetCategoryName(CyConfigCategoryType.DefaultDialogData, dataObject);
				this.configCategory = GlobalConfig.Categories[name, createCategory];
			}
		}

		public CyConfigCategory ConfigCategory
		{
			get { return configCategory; }
			set { configCategory = value; }
		}

		/// <summary>
		/// Index of the sub-category of an embedded object; -1 uses the plain type name.
		/// </summary>
		public int PrefixIndex
		{
			get { return prefixIndex; }
			set { prefixIndex = value; }
		}

		public CyDialogPage DialogPage
		{
			get { return dialogPage; }
		}
	}
}
