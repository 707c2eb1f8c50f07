using System;

namespace Torvolio.DalbeNia
{
	partial class DocumentViewer
	{
		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocumentViewer));
			Infragistics.Win.UltraWinTree.Override _override1 = new Infragistics.Win.UltraWinTree.Override();
			Infragistics.Win.UltraWinToolbars.OptionSet optionSet1 = new Infragistics.Win.UltraWinToolbars.OptionSet("Select");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Actions");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Refresh");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar2 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Project");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CloseDocument");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewBuilding");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar3 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Building");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewStoryAbove");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewStoryBelow");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewApartment");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingMoveUp");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingMoveDown");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingSortAscending");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingSortDescending");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar4 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Default");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool13 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Properties");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool14 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool15 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Cut");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool16 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Copy");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool17 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Insert");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool18 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewFoil");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool19 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CopyFoilSelected");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool20 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CopyFoil");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool21 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Color2DRep");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar5 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Story");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool22 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewFoil");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar6 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Foil");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool23 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilMoveUp");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool24 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilMoveDown");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool25 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilSortAscending");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool26 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilSortDescending");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool27 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewFoil");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar7 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Category");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool28 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CategoryMoveUp");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool29 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CategoryMoveDown");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar8 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("View");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool30 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ViewMoveUp");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool31 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ViewMoveDown");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar9 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Apartment");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool32 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ApartmentMoveUp");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool33 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ApartmentMoveDown");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool34 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Refresh");
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool35 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewBuilding");
			Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool36 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Properties");
			Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool37 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewStoryAbove");
			Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool38 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewStoryBelow");
			Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool39 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewApartment");
			Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool40 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Cut");
			Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool41 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Insert");
			Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool42 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Copy");
			Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool43 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
			Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool1 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextBuilding");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool44 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool45 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool46 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool47 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Properties");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool48 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewStoryAbove");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool49 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewStoryBelow");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool50 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewApartment");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool51 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextStory");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool52 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool53 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool54 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool55 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Properties");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool56 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewFoil");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool3 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextProject");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool57 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool58 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool59 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Properties");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool60 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CloseDocument");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool61 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewBuilding");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool62 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool63 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewFoil");
			Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool4 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextApartment");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool64 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool65 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool66 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool67 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Properties");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool5 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextViews");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool68 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool6 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextFoil");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool69 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool70 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool71 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool72 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Properties");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool73 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NewFoil");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool74 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CopyFoil");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool75 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CopyFoilSelected");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool76 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Color2DRep");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool7 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextView");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool77 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SetCurrent");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool78 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool79 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CloseView");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool80 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CloseDocument");
			Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool81 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CloseView");
			Infragistics.Win.Appearance appearance30 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance31 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool82 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilMoveUp");
			Infragistics.Win.Appearance appearance32 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance33 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool83 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilMoveDown");
			Infragistics.Win.Appearance appearance34 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance35 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool84 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingMoveUp");
			Infragistics.Win.Appearance appearance36 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance37 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool85 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingMoveDown");
			Infragistics.Win.Appearance appearance38 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance39 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool86 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingSortAscending");
			Infragistics.Win.Appearance appearance40 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance41 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool87 = new Infragistics.Win.UltraWinToolbars.ButtonTool("BuildingSortDescending");
			Infragistics.Win.Appearance appearance42 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance43 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool88 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilSortAscending");
			Infragistics.Win.Appearance appearance44 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance45 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool89 = new Infragistics.Win.UltraWinToolbars.ButtonTool("FoilSortDescending");
			Infragistics.Win.Appearance appearance46 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance47 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool8 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextViewCategory");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool90 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool91 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool92 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CategoryMoveUp");
			Infragistics.Win.Appearance appearance48 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance49 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool93 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CategoryMoveDown");
			Infragistics.Win.Appearance appearance50 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance51 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool94 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ViewMoveUp");
			Infragistics.Win.Appearance appearance52 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance53 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool95 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ViewMoveDown");
			Infragistics.Win.Appearance appearance54 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance55 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool96 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ApartmentMoveUp");
			Infragistics.Win.Appearance appearance56 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance57 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool97 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ApartmentMoveDown");
			Infragistics.Win.Appearance appearance58 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance59 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool9 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ultraContextApartments");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool98 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Rename");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool99 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CopyFoilSelected");
			Infragistics.Win.Appearance appearance60 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance61 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool100 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CopyFoil");
			Infragistics.Win.Appearance appearance62 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance63 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool101 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Color2DRep");
			Infragistics.Win.Appearance appearance64 = new Infragistics.Win.Appearance();

			this.tree = new Infragistics.Win.UltraWinTree.UltraTree();
			this.topDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.toolbarsManager = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager( this.components );
			this.bottomDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.leftDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.rightDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			((System.ComponentModel.ISupportInitialize)(this.tree)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.toolbarsManager)).BeginInit();
			this.SuspendLayout();
			// 
			// treeView
			// 
			resources.ApplyResources( this.tree, "treeView" );
			this.tree.Name = "treeView";
			_override1.NodeDoubleClickAction = Infragistics.Win.UltraWinTree.NodeDoubleClickAction.ToggleExpansion;
			this.tree.Override = _override1;
			this.tree.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler( this.HandleNodeChecked );
			this.tree.AfterCollapse += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler( this.OnNodeAfterExpand );
			this.tree.AfterExpand += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler( this.OnNodeBeforeExpand );
			this.tree.AfterLabelEdit += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler( this.NodeTextEdited );
			this.tree.AfterSelect += new Infragistics.Win.UltraWinTree.AfterNodeSelectEventHandler( this.OnTreeAfterSelect );
			this.tree.Click += new System.EventHandler( this.OnTreeKeyDown );
			this.tree.DoubleClick += new System.EventHandler( this.OnTreeDoubleClick );
			this.tree.MouseDown += new System.Windows.Forms.MouseEventHandler( this.OnTreeMouseDown );
			// 
			// catalogToolbarsDockAreaLeft
			// 
			this.topDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.topDockArea.BackColor = System.Drawing.Color.FromArgb( ((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))) );
			this.topDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
			this.topDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources( this.topDockArea, "catalogToolbarsDockAreaLeft" );
			this.topDockArea.Name = "catalogToolbarsDockAreaLeft";
			this.topDockArea.ToolbarsManager = this.toolbarsManager;
			// 
			// toolbarsManager
			// 
			this.toolbarsManager.DesignerFlags = 1;
			this.toolbarsManager.DockWithinContainer = this;
			this.toolbarsManager.ImageSizeLarge = new System.Drawing.Size( 24, 24 );
			this.toolbarsManager.LockToolbars = true;
			this.toolbarsManager.MdiMergeable = false;
			optionSet1.AllowAllUp = false;
			this.toolbarsManager.OptionSets.Add( optionSet1 );
			this.toolbarsManager.ShowFullMenusDelay = 0;
			this.toolbarsManager.ShowShortcutsInToolTips = true;
			this.toolbarsManager.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.OfficeXP;
			ultraToolbar1.DockedColumn = 0;
			ultraToolbar1.DockedRow = 0;
			ultraToolbar1.IsStockToolbar = false;
			ultraToolbar1.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool1} );
			ultraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar1, "ultraToolbar1" );
			ultraToolbar1.Visible = false;
			ultraToolbar2.DockedColumn = 1;
			ultraToolbar2.DockedRow = 0;
			ultraToolbar2.IsStockToolbar = false;
			ultraToolbar2.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool2,
            buttonTool3} );
			ultraToolbar2.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar2.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar2.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar2.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar2.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar2.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar2.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar2, "ultraToolbar2" );
			ultraToolbar2.Visible = false;
			ultraToolbar3.DockedColumn = 0;
			ultraToolbar3.DockedRow = 0;
			ultraToolbar3.IsStockToolbar = false;
			ultraToolbar3.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool4,
            buttonTool5,
            buttonTool6,
            buttonTool7,
            buttonTool8,
            buttonTool9,
            buttonTool10} );
			ultraToolbar3.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar3.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar3.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar3.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar3.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar3.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar3.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar3, "ultraToolbar3" );
			ultraToolbar3.Visible = false;
			ultraToolbar4.DockedColumn = 0;
			ultraToolbar4.DockedRow = 0;
			ultraToolbar4.IsStockToolbar = false;
			ultraToolbar4.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool11,
            buttonTool12,
            buttonTool13,
            buttonTool14,
            buttonTool15,
            buttonTool16,
            buttonTool17,
            buttonTool18,
            buttonTool19,
            buttonTool20,
            buttonTool21} );
			ultraToolbar4.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar4.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar4.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar4.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar4.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar4.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar4.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar4, "ultraToolbar4" );
			ultraToolbar4.Visible = false;
			ultraToolbar5.DockedColumn = 1;
			ultraToolbar5.DockedRow = 0;
			ultraToolbar5.IsStockToolbar = false;
			ultraToolbar5.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool22} );
			ultraToolbar5.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar5.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar5.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar5.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar5.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar5.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar5.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar5, "ultraToolbar5" );
			ultraToolbar5.Visible = false;
			ultraToolbar6.DockedColumn = 0;
			ultraToolbar6.DockedRow = 0;
			ultraToolbar6.IsStockToolbar = false;
			ultraToolbar6.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool23,
            buttonTool24,
            buttonTool25,
            buttonTool26,
            buttonTool27} );
			ultraToolbar6.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar6.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar6.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar6.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar6.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar6.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar6.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar6, "ultraToolbar6" );
			ultraToolbar6.Visible = false;
			ultraToolbar7.DockedColumn = 0;
			ultraToolbar7.DockedRow = 2;
			ultraToolbar7.IsStockToolbar = false;
			ultraToolbar7.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool28,
            buttonTool29} );
			ultraToolbar7.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar7.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar7.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar7.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar7.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar7.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar7.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar7, "ultraToolbar7" );
			ultraToolbar7.Visible = false;
			ultraToolbar8.DockedColumn = 0;
			ultraToolbar8.DockedRow = 0;
			ultraToolbar8.IsStockToolbar = false;
			ultraToolbar8.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool30,
            buttonTool31} );
			ultraToolbar8.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar8.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar8.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar8.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar8.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar8.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar8.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar8, "ultraToolbar8" );
			ultraToolbar8.Visible = false;
			ultraToolbar9.DockedColumn = 0;
			ultraToolbar9.DockedRow = 0;
			ultraToolbar9.IsStockToolbar = false;
			ultraToolbar9.NonInheritedTools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool32,
            buttonTool33} );
			ultraToolbar9.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar9.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar9.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar9.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar9.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar9.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbar9.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources( ultraToolbar9, "ultraToolbar9" );
			ultraToolbar9.Visible = false;
			this.toolbarsManager.Toolbars.AddRange( new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbar1,
            ultraToolbar2,
            ultraToolbar3,
            ultraToolbar4,
            ultraToolbar5,
            ultraToolbar6,
            ultraToolbar7,
            ultraToolbar8,
            ultraToolbar9} );
			appearance1.Image = resources.GetObject( "appearance1.Image" );
			buttonTool34.SharedPropsInternal.AppearancesLarge.Appearance = appearance1;
			appearance2.Image = resources.GetObject( "appearance2.Image" );
			buttonTool34.SharedPropsInternal.AppearancesSmall.Appearance = appearance2;
			resources.ApplyResources( buttonTool34.SharedPropsInternal, "buttonTool15.SharedPropsInternal" );
			buttonTool34.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F5;
			buttonTool34.ForceApplyResources = "SharedPropsInternal";
			appearance3.Image = resources.GetObject( "appearance3.Image" );
			buttonTool35.SharedPropsInternal.AppearancesLarge.Appearance = appearance3;
			appearance4.Image = resources.GetObject( "appearance4.Image" );
			buttonTool35.SharedPropsInternal.AppearancesSmall.Appearance = appearance4;
			appearance5.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel;
			buttonTool35.SharedPropsInternal.AppearancesSmall.AppearanceOnToolbar = appearance5;
			resources.ApplyResources( buttonTool35.SharedPropsInternal, "buttonTool16.SharedPropsInternal" );
			buttonTool35.ForceApplyResources = "SharedPropsInternal";
			appearance6.Image = resources.GetObject( "appearance6.Image" );
			buttonTool36.SharedPropsInternal.AppearancesLarge.Appearance = appearance6;
			appearance7.Image = resources.GetObject( "appearance7.Image" );
			buttonTool36.SharedPropsInternal.AppearancesSmall.Appearance = appearance7;
			resources.ApplyResources( buttonTool36.SharedPropsInternal, "buttonTool17.SharedPropsInternal" );
			buttonTool36.SharedPropsInternal.Visible = false;
			buttonTool36.ForceApplyResources = "SharedPropsInternal";
			appearance8.Image = resources.GetObject( "appearance8.Image" );
			buttonTool37.SharedPropsInternal.AppearancesLarge.Appearance = appearance8;
			appearance9.Image = resources.GetObject( "appearance9.Image" );
			buttonTool37.SharedPropsInternal.AppearancesSmall.Appearance = appearance9;
			resources.ApplyResources( buttonTool37.SharedPropsInternal, "buttonTool18.SharedPropsInternal" );
			buttonTool37.SharedPropsInternal.Visible = false;
			buttonTool37.ForceApplyResources = "SharedPropsInternal";
			appearance10.Image = resources.GetObject( "appearance10.Image" );
			buttonTool38.SharedPropsInternal.AppearancesLarge.Appearance = appearance10;
			appearance11.Image = resources.GetObject( "appearance11.Image" );
			buttonTool38.SharedPropsInternal.AppearancesSmall.Appearance = appearance11;
			resources.ApplyResources( buttonTool38.SharedPropsInternal, "buttonTool19.SharedPropsInternal" );
			buttonTool38.SharedPropsInternal.Visible = false;
			buttonTool38.ForceApplyResources = "SharedPropsInternal";
			appearance12.Image = resources.GetObject( "appearance12.Image" );
			buttonTool39.SharedPropsInternal.AppearancesLarge.Appearance = appearance12;
			appearance13.Image = resources.GetObject( "appearance13.Image" );
			buttonTool39.SharedPropsInternal.AppearancesSmall.Appearance = appearance13;
			resources.ApplyResources( buttonTool39.SharedPropsInternal, "buttonTool20.SharedPropsInternal" );
			buttonTool39.SharedPropsInternal.Visible = false;
			buttonTool39.ForceApplyResources = "SharedPropsInternal";
			appearance14.Image = resources.GetObject( "appearance14.Image" );
			buttonTool40.SharedPropsInternal.AppearancesLarge.Appearance = appearance14;
			appearance15.Image = resources.GetObject( "appearance15.Image" );
			buttonTool40.SharedPropsInternal.AppearancesSmall.Appearance = appearance15;
			resources.ApplyResources( buttonTool40.SharedPropsInternal, "buttonTool21.SharedPropsInternal" );
			buttonTool40.SharedPropsInternal.Visible = false;
			buttonTool40.ForceApplyResources = "SharedPropsInternal";
			appearance16.Image = resources.GetObject( "appearance16.Image" );
			buttonTool41.SharedPropsInternal.AppearancesLarge.Appearance = appearance16;
			appearance17.Image = resources.GetObject( "appearance17.Image" );
			buttonTool41.SharedPropsInternal.AppearancesSmall.Appearance = appearance17;
			resources.ApplyResources( buttonTool41.SharedPropsInternal, "buttonTool22.SharedPropsInternal" );
			buttonTool41.SharedPropsInternal.Visible = false;
			buttonTool41.ForceApplyResources = "SharedPropsInternal";
			appearance18.Image = resources.GetObject( "appearance18.Image" );
			buttonTool42.SharedPropsInternal.AppearancesLarge.Appearance = appearance18;
			appearance19.Image = resources.GetObject( "appearance19.Image" );
			buttonTool42.SharedPropsInternal.AppearancesSmall.Appearance = appearance19;
			resources.ApplyResources( buttonTool42.SharedPropsInternal, "buttonTool23.SharedPropsInternal" );
			buttonTool42.SharedPropsInternal.Visible = false;
			buttonTool42.ForceApplyResources = "SharedPropsInternal";
			appearance20.Image = resources.GetObject( "appearance20.Image" );
			buttonTool43.SharedPropsInternal.AppearancesLarge.Appearance = appearance20;
			appearance21.Image = resources.GetObject( "appearance21.Image" );
			buttonTool43.SharedPropsInternal.AppearancesSmall.Appearance = appearance21;
			resources.ApplyResources( buttonTool43.SharedPropsInternal, "buttonTool24.SharedPropsInternal" );
			buttonTool43.SharedPropsInternal.Visible = false;
			buttonTool43.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool1.SharedPropsInternal, "popupMenuTool1.SharedPropsInternal" );
			buttonTool48.InstanceProps.IsFirstInGroup = true;
			popupMenuTool1.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool44,
            buttonTool45,
            buttonTool46,
            buttonTool47,
            buttonTool48,
            buttonTool49,
            buttonTool50} );
			popupMenuTool1.ForceApplyResources = "SharedPropsInternal";
			appearance22.Image = resources.GetObject( "appearance22.Image" );
			buttonTool51.SharedPropsInternal.AppearancesLarge.Appearance = appearance22;
			appearance23.Image = resources.GetObject( "appearance23.Image" );
			buttonTool51.SharedPropsInternal.AppearancesSmall.Appearance = appearance23;
			resources.ApplyResources( buttonTool51.SharedPropsInternal, "buttonTool32.SharedPropsInternal" );
			buttonTool51.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool2.SharedPropsInternal, "popupMenuTool2.SharedPropsInternal" );
			buttonTool56.InstanceProps.IsFirstInGroup = true;
			popupMenuTool2.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool52,
            buttonTool53,
            buttonTool54,
            buttonTool55,
            buttonTool56});
			popupMenuTool2.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool3.SharedPropsInternal, "popupMenuTool3.SharedPropsInternal" );
			buttonTool61.InstanceProps.IsFirstInGroup = true;
			popupMenuTool3.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool57,
            buttonTool58,
            buttonTool59,
            buttonTool60,
            buttonTool61});
			popupMenuTool3.ForceApplyResources = "SharedPropsInternal";
			appearance24.Image = resources.GetObject( "appearance24.Image" );
			buttonTool62.SharedPropsInternal.AppearancesLarge.Appearance = appearance24;
			appearance25.Image = resources.GetObject( "appearance25.Image" );
			buttonTool62.SharedPropsInternal.AppearancesSmall.Appearance = appearance25;
			resources.ApplyResources( buttonTool62.SharedPropsInternal, "buttonTool43.SharedPropsInternal" );
			buttonTool62.SharedPropsInternal.Visible = false;
			buttonTool62.ForceApplyResources = "SharedPropsInternal";
			appearance26.Image = resources.GetObject( "appearance26.Image" );
			buttonTool63.SharedPropsInternal.AppearancesLarge.Appearance = appearance26;
			appearance27.Image = resources.GetObject( "appearance27.Image" );
			buttonTool63.SharedPropsInternal.AppearancesSmall.Appearance = appearance27;
			resources.ApplyResources( buttonTool63.SharedPropsInternal, "buttonTool44.SharedPropsInternal" );
			buttonTool63.SharedPropsInternal.Visible = false;
			buttonTool63.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool4.SharedPropsInternal, "popupMenuTool4.SharedPropsInternal" );
			popupMenuTool4.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool64,
            buttonTool65,
            buttonTool66,
            buttonTool67} );
			popupMenuTool4.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool5.SharedPropsInternal, "popupMenuTool5.SharedPropsInternal" );
			popupMenuTool5.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool68} );
			popupMenuTool5.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool6.SharedPropsInternal, "popupMenuTool6.SharedPropsInternal" );
			popupMenuTool6.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool69,
            buttonTool70,
            buttonTool71,
            buttonTool72,
            buttonTool73,
            buttonTool74,
            buttonTool75,
            buttonTool76});
			popupMenuTool6.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool7.SharedPropsInternal, "popupMenuTool7.SharedPropsInternal" );
			popupMenuTool7.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool77,
            buttonTool78,
            buttonTool79} );
			popupMenuTool7.ForceApplyResources = "SharedPropsInternal";
			appearance28.Image = resources.GetObject( "appearance28.Image" );
			buttonTool80.SharedPropsInternal.AppearancesLarge.Appearance = appearance28;
			appearance29.Image = resources.GetObject( "appearance29.Image" );
			buttonTool80.SharedPropsInternal.AppearancesSmall.Appearance = appearance29;
			resources.ApplyResources( buttonTool80.SharedPropsInternal, "buttonTool56.SharedPropsInternal" );
			buttonTool80.ForceApplyResources = "SharedPropsInternal";
			appearance30.Image = resources.GetObject( "appearance30.Image" );
			buttonTool81.SharedPropsInternal.AppearancesLarge.Appearance = appearance30;
			appearance31.Image = resources.GetObject( "appearance31.Image" );
			buttonTool81.SharedPropsInternal.AppearancesSmall.Appearance = appearance31;
			resources.ApplyResources( buttonTool81.SharedPropsInternal, "buttonTool57.SharedPropsInternal" );
			buttonTool81.ForceApplyResources = "SharedPropsInternal";
			appearance32.Image = resources.GetObject( "appearance32.Image" );
			buttonTool82.SharedPropsInternal.AppearancesLarge.Appearance = appearance32;
			appearance33.Image = resources.GetObject( "appearance33.Image" );
			buttonTool82.SharedPropsInternal.AppearancesSmall.Appearance = appearance33;
			resources.ApplyResources( buttonTool82.SharedPropsInternal, "buttonTool58.SharedPropsInternal" );
			buttonTool82.SharedPropsInternal.Visible = false;
			buttonTool82.ForceApplyResources = "SharedPropsInternal";
			appearance34.Image = resources.GetObject( "appearance34.Image" );
			buttonTool83.SharedPropsInternal.AppearancesLarge.Appearance = appearance34;
			appearance35.Image = resources.GetObject( "appearance35.Image" );
			buttonTool83.SharedPropsInternal.AppearancesSmall.Appearance = appearance35;
			resources.ApplyResources( buttonTool83.SharedPropsInternal, "buttonTool59.SharedPropsInternal" );
			buttonTool83.SharedPropsInternal.Visible = false;
			buttonTool83.ForceApplyResources = "SharedPropsInternal";
			appearance36.Image = resources.GetObject( "appearance36.Image" );
			buttonTool84.SharedPropsInternal.AppearancesLarge.Appearance = appearance36;
			appearance37.Image = resources.GetObject( "appearance37.Image" );
			buttonTool84.SharedPropsInternal.AppearancesSmall.Appearance = appearance37;
			resources.ApplyResources( buttonTool84.SharedPropsInternal, "buttonTool62.SharedPropsInternal" );
			buttonTool84.SharedPropsInternal.Visible = false;
			buttonTool84.ForceApplyResources = "SharedPropsInternal";
			appearance38.Image = resources.GetObject( "appearance38.Image" );
			buttonTool85.SharedPropsInternal.AppearancesLarge.Appearance = appearance38;
			appearance39.Image = resources.GetObject( "appearance39.Image" );
			buttonTool85.SharedPropsInternal.AppearancesSmall.Appearance = appearance39;
			resources.ApplyResources( buttonTool85.SharedPropsInternal, "buttonTool63.SharedPropsInternal" );
			buttonTool85.SharedPropsInternal.Visible = false;
			buttonTool85.ForceApplyResources = "SharedPropsInternal";
			appearance40.Image = resources.GetObject( "appearance40.Image" );
			buttonTool86.SharedPropsInternal.AppearancesLarge.Appearance = appearance40;
			appearance41.Image = resources.GetObject( "appearance41.Image" );
			buttonTool86.SharedPropsInternal.AppearancesSmall.Appearance = appearance41;
			resources.ApplyResources( buttonTool86.SharedPropsInternal, "buttonTool66.SharedPropsInternal" );
			buttonTool86.SharedPropsInternal.Visible = false;
			buttonTool86.ForceApplyResources = "SharedPropsInternal";
			appearance42.Image = resources.GetObject( "appearance42.Image" );
			buttonTool87.SharedPropsInternal.AppearancesLarge.Appearance = appearance42;
			appearance43.Image = resources.GetObject( "appearance43.Image" );
			buttonTool87.SharedPropsInternal.AppearancesSmall.Appearance = appearance43;
			resources.ApplyResources( buttonTool87.SharedPropsInternal, "buttonTool67.SharedPropsInternal" );
			buttonTool87.SharedPropsInternal.Visible = false;
			buttonTool87.ForceApplyResources = "SharedPropsInternal";
			appearance44.Image = resources.GetObject( "appearance44.Image" );
			buttonTool88.SharedPropsInternal.AppearancesLarge.Appearance = appearance44;
			appearance45.Image = resources.GetObject( "appearance45.Image" );
			buttonTool88.SharedPropsInternal.AppearancesSmall.Appearance = appearance45;
			resources.ApplyResources( buttonTool88.SharedPropsInternal, "buttonTool70.SharedPropsInternal" );
			buttonTool88.SharedPropsInternal.Visible = false;
			buttonTool88.ForceApplyResources = "SharedPropsInternal";
			appearance46.Image = resources.GetObject( "appearance46.Image" );
			buttonTool89.SharedPropsInternal.AppearancesLarge.Appearance = appearance46;
			appearance47.Image = resources.GetObject( "appearance47.Image" );
			buttonTool89.SharedPropsInternal.AppearancesSmall.Appearance = appearance47;
			resources.ApplyResources( buttonTool89.SharedPropsInternal, "buttonTool71.SharedPropsInternal" );
			buttonTool89.SharedPropsInternal.Visible = false;
			buttonTool89.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool8.SharedPropsInternal, "popupMenuTool8.SharedPropsInternal" );
			popupMenuTool8.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool90,
            buttonTool91} );
			popupMenuTool8.ForceApplyResources = "SharedPropsInternal";
			appearance48.Image = resources.GetObject( "appearance48.Image" );
			buttonTool92.SharedPropsInternal.AppearancesLarge.Appearance = appearance48;
			appearance49.Image = resources.GetObject( "appearance49.Image" );
			buttonTool92.SharedPropsInternal.AppearancesSmall.Appearance = appearance49;
			resources.ApplyResources( buttonTool92.SharedPropsInternal, "buttonTool74.SharedPropsInternal" );
			buttonTool92.ForceApplyResources = "SharedPropsInternal";
			appearance50.Image = resources.GetObject( "appearance50.Image" );
			buttonTool93.SharedPropsInternal.AppearancesLarge.Appearance = appearance50;
			appearance51.Image = resources.GetObject( "appearance51.Image" );
			buttonTool93.SharedPropsInternal.AppearancesSmall.Appearance = appearance51;
			resources.ApplyResources( buttonTool93.SharedPropsInternal, "buttonTool79.SharedPropsInternal" );
			buttonTool93.ForceApplyResources = "SharedPropsInternal";
			appearance52.Image = resources.GetObject( "appearance52.Image" );
			buttonTool94.SharedPropsInternal.AppearancesLarge.Appearance = appearance52;
			appearance53.Image = resources.GetObject( "appearance53.Image" );
			buttonTool94.SharedPropsInternal.AppearancesSmall.Appearance = appearance53;
			resources.ApplyResources( buttonTool94.SharedPropsInternal, "buttonTool81.SharedPropsInternal" );
			buttonTool94.ForceApplyResources = "SharedPropsInternal";
			appearance54.Image = resources.GetObject( "appearance54.Image" );
			buttonTool95.SharedPropsInternal.AppearancesLarge.Appearance = appearance54;
			appearance55.Image = resources.GetObject( "appearance55.Image" );
			buttonTool95.SharedPropsInternal.AppearancesSmall.Appearance = appearance55;
			resources.ApplyResources( buttonTool95.SharedPropsInternal, "buttonTool82.SharedPropsInternal" );
			buttonTool95.ForceApplyResources = "SharedPropsInternal";
			appearance56.Image = resources.GetObject( "appearance56.Image" );
			buttonTool96.SharedPropsInternal.AppearancesLarge.Appearance = appearance56;
			appearance57.Image = resources.GetObject( "appearance57.Image" );
			buttonTool96.SharedPropsInternal.AppearancesSmall.Appearance = appearance57;
			resources.ApplyResources( buttonTool96.SharedPropsInternal, "buttonTool85.SharedPropsInternal" );
			buttonTool96.ForceApplyResources = "SharedPropsInternal";
			appearance58.Image = resources.GetObject( "appearance58.Image" );
			buttonTool97.SharedPropsInternal.AppearancesLarge.Appearance = appearance58;
			appearance59.Image = resources.GetObject( "appearance59.Image" );
			buttonTool97.SharedPropsInternal.AppearancesSmall.Appearance = appearance59;
			resources.ApplyResources( buttonTool97.SharedPropsInternal, "buttonTool86.SharedPropsInternal" );
			buttonTool97.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources( popupMenuTool9.SharedPropsInternal, "popupMenuTool9.SharedPropsInternal" );
			popupMenuTool9.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool98} );
			popupMenuTool9.ForceApplyResources = "SharedPropsInternal";
			appearance60.Image = resources.GetObject( "appearance60.Image" );
			buttonTool99.SharedPropsInternal.AppearancesLarge.Appearance = appearance60;
			appearance61.Image = resources.GetObject( "appearance61.Image" );
			buttonTool99.SharedPropsInternal.AppearancesSmall.Appearance = appearance61;
			resources.ApplyResources( buttonTool99.SharedPropsInternal, "buttonTool93.SharedPropsInternal" );
			buttonTool99.SharedPropsInternal.Visible = false;
			buttonTool99.ForceApplyResources = "SharedPropsInternal";
			appearance62.Image = resources.GetObject( "appearance62.Image" );
			buttonTool100.SharedPropsInternal.AppearancesLarge.Appearance = appearance62;
			appearance63.Image = resources.GetObject( "appearance63.Image" );
			buttonTool100.SharedPropsInternal.AppearancesSmall.Appearance = appearance63;
			resources.ApplyResources( buttonTool100.SharedPropsInternal, "buttonTool94.SharedPropsInternal" );
			buttonTool100.SharedPropsInternal.Visible = false;
			buttonTool100.ForceApplyResources = "SharedPropsInternal";
			appearance64.Image = resources.GetObject( "appearance64.Image" );
			buttonTool101.SharedPropsInternal.AppearancesSmall.Appearance = appearance64;
			resources.ApplyResources( buttonTool101.SharedPropsInternal, "buttonTool99.SharedPropsInternal" );
			buttonTool101.ForceApplyResources = "SharedPropsInternal";
			this.toolbarsManager.Tools.AddRange( new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool34,
            buttonTool35,
            buttonTool36,
            buttonTool37,
            buttonTool38,
            buttonTool39,
            buttonTool40,
            buttonTool41,
            buttonTool42,
            buttonTool43,
            popupMenuTool1,
            buttonTool51,
            popupMenuTool2,
            popupMenuTool3,
            buttonTool62,
            buttonTool63,
            popupMenuTool4,
            popupMenuTool5,
            popupMenuTool6,
            popupMenuTool7,
            buttonTool80,
            buttonTool81,
            buttonTool82,
            buttonTool83,
            buttonTool84,
            buttonTool85,
            buttonTool86,
            buttonTool87,
            buttonTool88,
            buttonTool89,
            popupMenuTool8,
            buttonTool92,
            buttonTool93,
            buttonTool94,
            buttonTool95,
            buttonTool96,
            buttonTool97,
            popupMenuTool9,
            buttonTool99,
            buttonTool100,
            buttonTool101});
			this.toolbarsManager.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
			this.toolbarsManager.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
			this.toolbarsManager.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler( this.OnToolClick );
			// 
			// catalogToolbarsDockAreaRight
			// 
			this.bottomDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.bottomDockArea.BackColor = System.Drawing.Color.FromArgb( ((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))) );
			this.bottomDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
			this.bottomDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources( this.bottomDockArea, "catalogToolbarsDockAreaRight" );
			this.bottomDockArea.Name = "catalogToolbarsDockAreaRight";
			this.bottomDockArea.ToolbarsManager = this.toolbarsManager;
			// 
			// catalogToolbarsDockAreaTop
			// 
			this.leftDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.leftDockArea.BackColor = System.Drawing.Color.FromArgb( ((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))) );
			this.leftDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
			this.leftDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources( this.leftDockArea, "catalogToolbarsDockAreaTop" );
			this.leftDockArea.Name = "catalogToolbarsDockAreaTop";
			this.leftDockArea.ToolbarsManager = this.toolbarsManager;
			// 
			// catalogToolbarsDockAreaBottom
			// 
			this.rightDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.rightDockArea.BackColor = System.Drawing.Color.FromArgb( ((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))) );
			this.rightDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			this.rightDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources( this.rightDockArea, "catalogToolbarsDockAreaBottom" );
			this.rightDockArea.Name = "catalogToolbarsDockAreaBottom";
			this.rightDockArea.ToolbarsManager = this.toolbarsManager;
			// 
			// DocumentViewer
			// 
			this.AllowDrop = true;
			this.Controls.Add( this.tree );
			this.Controls.Add( this.topDockArea );
			this.Controls.Add( this.bottomDockArea );
			this.Controls.Add( this.rightDockArea );
			this.Controls.Add( this.leftDockArea );
			this.Name = "DocumentViewer";
			resources.ApplyResources( this, "$this" );
			((System.ComponentModel.ISupportInitialize)(this.tree)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.toolbarsManager)).EndInit();
			this.ResumeLayout( false );
		}
		#endregion
	}
}
