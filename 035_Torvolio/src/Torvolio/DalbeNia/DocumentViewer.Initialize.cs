/*
 * Sets up the document viewer's foil tools. It creates the shared foil transfer settings once and
 * asks them to load defaults, then registers a button on the foil toolbar that runs
 * PromptChangeSelectedFoil.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.ViewCategories;
using Torvolio.DalbeNia.ViewCategories;
using CategoryCreation=Torvolio.DalbeNia.ViewCategories.CategoryCreation;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyGUI.Base;
using Torvolio.DalbeNia.Misc;
using Torvolio.DalbeNia.Resources;
using ToolsData=Torvolio.CyCore.PlugIn.ToolsData;
using Torvolio.DalbeNia.FoilTransfer;
using Torvolio.CyMath;
using DocumentDialogs;

namespace Torvolio.DalbeNia
{
	public partial class DocumentViewer : UserControl, ISupportInitialize
	{
		private static readonly Color BlackColor = Color.Black;
		private static readonly Color IndianRedColor = Color.IndianRed;

		public void Initialize()
		{
			if (this.copyFoilDialog == null)
			{
				this.copyFoilDialog = new FoilTransferData();
				this.copyFoilDialog.ReadDefaults(new CyDialogDefaultsEventArgs(this.copyFoilDialog, false));
			}
			// The tool is keyed by a fixed GUID and hidden until the user shows it. It uses the
			// move-to-foil string for both its caption and tooltip. Its ToolImageIndex is -1, and
			// its picture is passed in the image list below.
			ToolsData toolData = new ToolsData(new Guid("{10B2936B-B8B9-45B0-B339-241F221F117F}"));
			toolData.ToolType = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Button;
			toolData.RibbonToolType = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Button;
			toolData.ToolName = Strings.strMoveObjectToFoil;
			toolData.ToolTipText = toolData.ToolName;
			toolData.ToolImageIndex = -1;
			toolData.IsHiddenByDefault = true;
			toolData.ToolClickHandler = PromptChangeSelectedFoil;
			List<Image> imageList = new List<Image>();
			imageList.Add(Torvolio.CyCore.ResourceHelper.LoadBitmap("imgCreatePerspectiveView"));
			Torvolio.CyCore.Application.MDIParent.ToolbarAddTool(ApplicationToolbars.FoilToolbar, imageList, toolData, 6);
		}
	}
}
