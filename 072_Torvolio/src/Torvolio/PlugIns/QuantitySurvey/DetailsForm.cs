/*
 * Builds a tabbed dialog that shows quantity-survey results for building elements, one grid per
 * element kind. The constructor walks a flat list of AnyBaseInformation records in order and sorts
 * each record by the first entry of its FeatureList. Each element record is wrapped, added to its
 * grid's list, and also added to the current story object. Stories attach to the current building,
 * so a record's placement depends on which "BBuilding" and "BStory" records came before it.
 * initBands then sets localized column captions on each grid's bands and hides uncaptioned
 * columns. The export button opens a report dialog and writes the report only when that dialog
 * returns OK.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Resources;

using QuantityHelpers;
using QuantitySurveyReporting;
using QuantitySurveyTreeViews;

namespace Torvolio.PlugIns.QuantitySurvey
{
	public class DetailsForm : Form
	{
		#region ---- Variables ----

        private System.ComponentModel.IContainer components;		// Required designer variable.

        /// <summary>
        /// Standalone grid placed on the form by InitializeComponent under the name
        /// "grQuantitySurvey"; the constructor gives it no data and does not pass it to initBands.
        /// </summary>
        private Infragistics.Win.UltraWinGrid.UltraGrid ultraGrid;
		private Button btnCancelQuantitySurvey;
		private Button btnExportResults;
		private TabControl tabQuantitySurvey;
		private TabPage tabPageRooms;
		private TabPage tabPageWalls;
		private TabPage tabPageDoors;
		private TabPage tabPageWinConst;
		private TabPage tabPageWindows;
		private TabPage tabPageSupports;
		private TabPage tabPageCeilings;
		private TabPage tabPageChimney;
		private UltraGrid ultraGridRoom;
		private UltraGrid ultraGridWall;
		private UltraGrid ultraGridDoor;
		private UltraGrid ultraGridWinCon;
		private UltraGrid ultraGridWin;
		private UltraGrid ultraGridSupp;
		private UltraGrid ultraGridCeil;
		private UltraGrid ultraGridChim;
		/// <summary>
		/// Design-time binding sources, typed with typeof(...) in InitializeComponent, which give
		/// each grid its band schema before the constructor rebinds the grids to plain lists.
		/// </summary>
		private BindingSource BaseInformationRoomBindingSource;
		private BindingSource BaseInformationWallBindingSource;
		private BindingSource BaseInformationDoorBindingSource;
		private BindingSource BaseInformationWinConBindingSource;
		private TabPage tabPageRoofs;
		private UltraGrid ultraGridRoof;
		private BindingSource BaseInformationWinBindingSource;
		private BindingSource BaseInformationSupportBindingSource;
		private BindingSource BaseInformationCeilingBindingSource;
		private BindingSource BaseInformationChimneyBindingSource;
		private BindingSource BaseInformationRoofBindingSource;
		private TabPage tabPageStripFoundations;
		private UltraGrid ultraGridStripFoundation;
		private BindingSource BaseInformationStripFoundationBindingSource;
		private BindingSource BaseInformationFoundationBindingSource;
		private TabPage tabPageFoundations;
		private UltraGrid ultraGridFoundation;
		#endregion

		#region ---- Constructor ----
		/// <summary>
		/// Constructor
		/// </summary>
		internal DetailsForm(List<BaseInformation.AnyBaseInformation> anyBaseInformationList)
		{
            this.InitializeComponent();

            // Starts disabled so that an empty input list leaves the export button off.
            this.btnExportResults.Enabled = false;

            List<BaseInformation.BuildingQuantityInformation> buildingInfos = new List<BaseInformation.BuildingQuantityInformation>();
            List<BaseInformation.BaseInformationRoom> rooms = new List<BaseInformation.BaseInformationRoom>();
            List<BaseInformation.BaseInformationWall> walls = new List<BaseInformation.BaseInformationWall>();
            List<BaseInformation.BaseInformationDoor> doors = new List<BaseInformation.BaseInformationDoor>();
            List<BaseInformation.BaseInformationWinCon> winCons = new List<BaseInformation.BaseInformationWinCon>();
            List<BaseInformation.BaseInformationWin> wins = new List<BaseInformation.BaseInformationWin>();
            List<BaseInformation.BaseInformationSupport> supports = new List<BaseInformation.BaseInformationSupport>();
            List<BaseInformation.BaseInformationCeiling> ceilings = new List<BaseInformation.BaseInformationCeiling>();
            List<BaseInformation.BaseInformationChimney> chimneys = new List<BaseInformation.BaseInformationChimney>();
            List<BaseInformation.BaseInformationRoof> roofs = new List<BaseInformation.BaseInformationRoof>();
            List<BaseInformation.BaseInformationFoundation> foundations = new List<BaseInformation.BaseInformationFoundation>();
            List<BaseInformation.BaseInformationStripFoundation> stripFoundations = new List<BaseInformation.BaseInformationStripFoundation>();

            // These placeholders exist so the switch always has a current building and story to
            // add to. Elements that arrive before any "BStory" record go into this unattached
            // story object.
            BaseInformation.BuildingQuantityInformation bldInfo = new BaseInformation.BuildingQuantityInformation();
            BaseInformation.StoryQuantityInformation stInfo = new BaseInformation.StoryQuantityInformation();

            foreach (BaseInformation.AnyBaseInformation anyinfo in anyBaseInformationList)
            {
                // The value is reassigned on every record, so after the loop it reflects only the
                // last record: enabled if that record's FeatureList has entries. Records with an
                // empty FeatureList are skipped by the continue, which also keeps the [0] index
                // below in range.
                this.btnExportResults.Enabled = (anyinfo.FeatureList.Count > 0);
                if (anyinfo.FeatureList.Count == 0)
                    continue;

                // Dispatches on the first feature name. Any name with no matching case falls
                // through the switch and the record is dropped from every grid and story list.
                switch (anyinfo.FeatureList[0])
                {
                    case "BBuilding"://Building
                        // A new building becomes the current one and gets a fresh story list, so
                        // each following "BStory" record is attached to the most recent building.
                        bldInfo = new BaseInformation.BuildingQuantityInformation(anyinfo);
                        bldInfo.StoryQuantityInfoList = new List<BaseInformation.StoryQuantityInformation>();
                        buildingInfos.Add(bldInfo);
                        break;
                    case "BStory"://Story
                        // The new story becomes the target for every element record until the next
                        // "BStory" record.
                        stInfo = new BaseInformation.StoryQuantityInformation(anyinfo);
                        bldInfo.StoryQuantityInfoList.Add(stInfo);
                        break;
                    case "BRoom":
                        BaseInformation.BaseInformationRoom room = new BaseInformation.BaseInformationRoom(anyinfo);
                        // The room's floor layer list and wall face list are handed to
                        // QuantityLayerSplitter together with the source record. These two lists
                        // are the child collections that the room grid shows as bands 1 and 2.
                        QuantityLayerSplitter.SplitFloorLayers(room.FloorLayerInfoList, anyinfo);
                        QuantityLayerSplitter.SplitWallFaces(room.WallFacesInfoList, anyinfo);
                        //datagridview
                        rooms.Add(room);
                        //excel report
                        stInfo.RoomDetailsInformationList.Add(room);
                        break;
                    case "BaseWall":
                        BaseInformation.BaseInformationWall wall = new BaseInformation.BaseInformationWall(anyinfo);
                        // The wall's LayerInfoList is the collection shown as child band 1 of the
                        // wall grid.
                        QuantityLayerSplitter.SplitWallLayers(wall.LayerInfoList, anyinfo);
                        walls.Add(wall);
                        //excel report
                        stInfo.WallDetailsInformationList.Add(wall);
                        break;
                    case "BaseDoor":
                        BaseInformation.BaseInformationDoor door = new BaseInformation.BaseInformationDoor(anyinfo);
                        doors.Add(door);
                        stInfo.DoorDetailsInformationList.Add(door);
                        break;
                    case "BaseWindowConstruction":
                        BaseInformation.BaseInformationWinCon winCon = new BaseInformation.BaseInformationWinCon(anyinfo);
                        winCons.Add(winCon);
                        stInfo.WinConDetailsInformationList.Add(winCon);
                        break;
                    case "BaseWindow":
                        BaseInformation.BaseInformationWin win = new BaseInformation.BaseInformationWin(anyinfo);
                        wins.Add(win);
                        stInfo.WinDetailsInformationList.Add(win);
                        break;
                    case "BaseSupport":
                        BaseInformation.BaseInformationSupport supp = new BaseInformation.BaseInformationSupport(anyinfo);
                        supports.Add(supp);
                        stInfo.SuppDetailsInformationList.Add(supp);
                        break;
                    case "BaseCeiling":
                        BaseInformation.BaseInformationCeiling ceil = new BaseInformation.BaseInformationCeiling(anyinfo);
                        // Ceilings are the only element besides rooms, walls and foundations to
                        // get a layer list, which becomes band 1 of the ceiling grid.
                        QuantityLayerSplitter.SplitCeilingLayers(ceil.CeilLayerInfoList, anyinfo);
                        ceilings.Add(ceil);
                        stInfo.CeilDetailsInformationList.Add(ceil);
                        break;
                    case "BaseChimney":
                        BaseInformation.BaseInformationChimney chim = new BaseInformation.BaseInformationChimney(anyinfo);
                        chimneys.Add(chim);
                        stInfo.ChimDetailsInformationList.Add(chim);
                        break;
                    // Both roof feature names share this branch and end up in the one roof grid
                    // and story roof list.
                    case "BaseRoofShape":
                    case "BaseRoofShapeEx":
                        BaseInformation.BaseInformationRoof roof = new BaseInformation.BaseInformationRoof(anyinfo);
                        roofs.Add(roof);
                        stInfo.RoofDetailsInformationList.Add(roof);
                        break;
                    case "BaseFoundation":
                        BaseInformation.BaseInformationFoundation foundtation = new BaseInformation.BaseInformationFoundation(anyinfo);
                        // The foundation layer list passed here is bound as child band 1 of the
                        // foundation grid.
                        QuantityLayerSplitter.SplitFoundationLayers(foundtation.FoundationLayerInfoList, anyinfo);
                        foundations.Add(foundtation);
                        stInfo.FoundationDetailsInformationList.Add(foundtation);
                        break;
                    case "BaseStripFoundation":
                        BaseInformation.BaseInformationStripFoundation strFoundation = new BaseInformation.BaseInformationStripFoundation(anyinfo);
                        // The strip foundation's LayerInfoList is child band 1 of the strip
                        // foundation grid.
                        QuantityLayerSplitter.SplitStripFoundationLayers(strFoundation.LayerInfoList, anyinfo);
                        stripFoundations.Add(strFoundation);
                        stInfo.StripFoundationDetailsInformationList.Add(strFoundation);
                        break;
                }
            }

            // Captions are applied while each grid is still bound to its designer BindingSource,
            // so the bands indexed inside initBands are those declared in InitializeComponent.
            this.initBands(ultraGridRoom);
            this.initBands(ultraGridWall);
            this.initBands(ultraGridDoor);
            this.initBands(ultraGridWinCon);
            this.initBands(ultraGridWin);
            this.initBands(ultraGridSupp);
            this.initBands(ultraGridCeil);
            this.initBands(ultraGridChim);
            this.initBands(ultraGridRoof);
            this.initBands(ultraGridStripFoundation);
            this.initBands(ultraGridFoundation);

            // Each grid is rebound to the list filled above. A kind with no matching records gets
            // an empty list and shows no rows.
            this.ultraGridRoom.DataSource = rooms;
            this.ultraGridWall.DataSource = walls;
            this.ultraGridDoor.DataSource = doors;
            this.ultraGridWinCon.DataSource = winCons;
            this.ultraGridWin.DataSource = wins;
            this.ultraGridSupp.DataSource = supports;
            this.ultraGridCeil.DataSource = ceilings;
            this.ultraGridChim.DataSource = chimneys;
            this.ultraGridRoof.DataSource = roofs;
            this.ultraGridStripFoundation.DataSource = stripFoundations;
            this.ultraGridFoundation.DataSource = foundations;            

            // The CheckOnExpand setting makes the grid look for child rows only when a row is
            // expanded, instead of showing an expansion indicator on every row up front.
            this.ultraGridRoom.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridWall.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridDoor.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridWinCon.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridWin.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridSupp.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridCeil.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridChim.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridRoof.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridStripFoundation.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            this.ultraGridFoundation.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;

            this.ultraGridRoom.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridWall.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridDoor.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridWinCon.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridWin.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridSupp.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridCeil.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridChim.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridRoof.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridStripFoundation.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;
            this.ultraGridFoundation.DisplayLayout.RowConnectorStyle = RowConnectorStyle.Dashed;

            // Band 0 is indexed without a check, so each grid must expose at least one band at
            // this point.
            this.ultraGridRoom.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridWall.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridDoor.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridWinCon.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridWin.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridSupp.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridCeil.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridChim.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridRoof.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridStripFoundation.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ultraGridFoundation.DisplayLayout.Bands[0].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;

            // Child bands are indexed only after a Count check, so a layout without that band
            // skips the line instead of throwing.
            if (this.ultraGridRoom.DisplayLayout.Bands.Count > 1)
            {
                this.ultraGridRoom.DisplayLayout.Bands[1].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
                this.ultraGridRoom.DisplayLayout.Bands[1].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            }
            if (this.ultraGridRoom.DisplayLayout.Bands.Count > 2)
            {
                this.ultraGridRoom.DisplayLayout.Bands[2].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
                this.ultraGridRoom.DisplayLayout.Bands[2].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            }
            //Band 1 from Walls
            if (this.ultraGridWall.DisplayLayout.Bands.Count > 1)
            {
                this.ultraGridWall.DisplayLayout.Bands[1].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            }
            if (this.ultraGridCeil.DisplayLayout.Bands.Count > 1)
            {
                this.ultraGridCeil.DisplayLayout.Bands[1].Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            }

            // Applies only to the room grid's override. Band 0 of that grid already has its row
            // selectors switched off above.
            this.ultraGridRoom.DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton;
        }
        #endregion

        //hört Klick des Export-Buttons zu 
        //Methode - Öffnen Export-Button 
        private void OnCreateReport_Click(object sender, EventArgs e)
        {
            // The report covers all content, uses the PrintSelection value from the QuantitySurvey
            // plug-in, and is printed as a document.
            Export.QuantitySurveyReportData data = new Export.QuantitySurveyReportData(Export.QuantitySurveyReportData.ReportType.All, QuantitySurvey.PrintSelection);
            // The report list comes from a new QuantityBuilder built with an empty string list,
            // not from the records shown in this form's grids.
            data.QuantitySurveyList = new QuantityBuilder(new List<string>()).BuildingQuantityInfoList; //Building
            data.PrintDoc = true;
            // The writer is created before the dialog opens, but Write runs only if the user
            // confirms with OK. Cancel writes nothing.
            QuantitySurveyListReportWriter reportWriter = new QuantitySurveyListReportWriter(data, true);

            if (data.ShowDialog() == DialogResult.OK)
            {
                reportWriter.Write(Torvolio.CyCore.Export.ExportMode.ShowDialog);
            }
        }

        //---- Methode: Spaltentitel von Datagridview
        //bestimmt Spaltenbezeichnug und Reihenfolge in Datagridview
        private void initBands(UltraGrid ultraGrid)
        {
            List<string> columnList = new List<string>();

            // Selects caption lists by the grid's Name property, so renaming a grid in the
            // designer silently drops it into no case. Grids with child bands fill their child
            // captions first, then replace columnList with the band 0 list, which the shared loop
            // at the end applies.
            switch (ultraGrid.Name)
            {
                case "ultraGridRoom":
                    this.setColumnNameWallFace(columnList);
                    // Room band 2 holds the wall faces and band 1 holds the floor layers, matching
                    // the order in which InitializeComponent adds them to the room layout.
                    int numColumnsRoom = ultraGrid.DisplayLayout.Bands[2].Columns.BoundColumnsCount;
                    //body
                    for (int i = 0; i < columnList.Count; i++)
                    {
                        // Stops when captions outnumber bound columns, so a longer caption list
                        // never indexes past the band's columns.
                        if (i >= numColumnsRoom)
                            break;
                        // Captions attach by column index in the band's collection, not by
                        // VisiblePosition. A column reordered on screen still gets the caption at
                        // its collection index.
                        ultraGrid.DisplayLayout.Bands[2].Columns[i].Header.Caption = columnList[i];
                        ultraGrid.DisplayLayout.Bands[2].Columns[i].Hidden = false;
                    }
                    // Counts down from the last bound column and hides every column with no
                    // caption. Example: 4 face captions and 6 bound columns hide columns 5 and 4,
                    // while 4 or fewer columns hide none.
                    for (int i = ultraGrid.DisplayLayout.Bands[2].Columns.BoundColumnsCount - 1; i >= columnList.Count; i--)
                    {
                        ultraGrid.DisplayLayout.Bands[2].Columns[i].Hidden = true;
                    }
                    // A new list is needed because the band 0 loop after the switch reads whatever
                    // columnList holds when the switch ends.
                    columnList = new List<string>();
                    this.setColumnNameFloorLayer(columnList);
                    int numColumnsRoomFloor = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount;
                    //body-floorlayers
                    for (int i = 0; i < columnList.Count; i++)
                    {
                        if (i >= numColumnsRoomFloor)
                            break;
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Header.Caption = columnList[i];
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = false;
                    }
                    for (int i = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount - 1; i >= columnList.Count; i--)
                    {
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = true;
                    }
                    columnList = new List<string>();
                    // Room band 0 gets five captions: identifier, height, area, ceiling area and
                    // volume. Any further bound columns, such as the two child-list columns, are
                    // hidden by the final loop.
                    this.setColumnNameRoom(columnList);
                    break;
                case "ultraGridWall":
                    this.setColumnNameWallLayer(columnList);
                    // Wall band 1 gets four layer captions. Wall band 0 later gets seven, so with
                    // the eight columns declared in InitializeComponent the last one,
                    // LayerInfoList, ends up hidden.
                    int numColumnsWall = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount;
                    //body
                    for (int i = 0; i < columnList.Count; i++)
                    {
                        if (i >= numColumnsWall)
                            break;
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Header.Caption = columnList[i];
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = false;
                    }
                    for (int i = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount - 1; i >= columnList.Count; i--)
                    {
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = true;
                    }
                    columnList = new List<string>();
                    this.setColumnNameWall(columnList);
                    break;
                // Single-band grids only fill the band 0 caption list and rely on the shared head
                // loop below.
                case "ultraGridDoor":
                    this.setColumnNameDoor(columnList);
                    break;
                case "ultraGridWinCon":
                    this.setColumnNameWinkon(columnList);
                    break;
                case "ultraGridWin":
                    this.setColumnNameWindow(columnList);
                    break;
                case "ultraGridSupp":
                    this.setColumnNameSupport(columnList);
                    break;
                case "ultraGridCeil":
                    // The ceiling layer captions go to band 1, the layer list. The ceiling's own
                    // four captions follow for band 0.
                    this.setColumnNameCeilingLayer(columnList);
                    int numColumnsCeil = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount;
                    //body
                    for (int i = 0; i < columnList.Count; i++)
                    {
                        if (i >= numColumnsCeil)
                            break;
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Header.Caption = columnList[i];
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = false;
                    }
                    for (int i = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount - 1; i >= columnList.Count; i--)
                    {
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = true;
                    }
                    columnList = new List<string>();
                    this.setColumnNameCeiling(columnList);
                    break;
                case "ultraGridChim":
                    this.setColumnNameChimney(columnList);
                    break;
                case "ultraGridRoof":
                    this.setColumnNameRoof(columnList);
                    break;
                case "ultraGridFoundation":
                    this.setColumnNameFoundationLayer(columnList);
                    int numColumnsFound = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount;
                    //body-Layer
                    for (int i = 0; i < columnList.Count; i++)
                    {
                        if (i >= numColumnsFound)
                            break;
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Header.Caption = columnList[i];
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = false;
                    }
                    for (int i = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount - 1; i >= columnList.Count; i--)
                    {
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = true;
                    }
                    columnList = new List<string>();
                    // Band 0 of the foundation grid takes the ceiling caption list: identifier,
                    // area, thickness and volume.
                    this.setColumnNameCeiling(columnList);
                    break;
                case "ultraGridStripFoundation":
                    // The strip foundation layer band gets identifier, material, thickness and
                    // volume. Band 0 then gets the seven strip foundation captions.
                    this.setColumnNameStripFoundationLayer(columnList);
                    int numColumnsStripFound = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount;
                    //body-Layer
                    for (int i = 0; i < columnList.Count; i++)
                    {
                        if (i >= numColumnsStripFound)
                            break;
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Header.Caption = columnList[i];
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = false;
                    }
                    for (int i = ultraGrid.DisplayLayout.Bands[1].Columns.BoundColumnsCount - 1; i >= columnList.Count; i--)
                    {
                        ultraGrid.DisplayLayout.Bands[1].Columns[i].Hidden = true;
                    }
                    columnList = new List<string>();
                    this.setColumnNameStripFoundation(columnList);
                    break;
            }
            //head
            int numColumns = ultraGrid.DisplayLayout.Bands[0].Columns.BoundColumnsCount;
            // Applies the final columnList to band 0 for every grid, using the same cap and
            // hide-the-rest rule as the child bands. Example: seven door captions on six columns
            // caption all six, and the seventh caption is never used.
            for (int i = 0; i < columnList.Count; i++)
            {
                if (i >= numColumns)
                    break;
                ultraGrid.DisplayLayout.Bands[0].Columns[i].Header.Caption = columnList[i];
                ultraGrid.DisplayLayout.Bands[0].Columns[i].Hidden = false;
            }
            // With an empty columnList, which happens only for a grid name that matches no case,
            // this loop hides every bound column in band 0.
            for (int i = ultraGrid.DisplayLayout.Bands[0].Columns.BoundColumnsCount - 1; i >= columnList.Count; i--)
            {
                ultraGrid.DisplayLayout.Bands[0].Columns[i].Hidden = true;
            }
        }

        //---- Methoden: Spaltentitel
        private void setColumnNameRoom(List<string> sl)
        {
            // Captions must stay in the same order as the band's bound columns, because initBands
            // assigns them by index.
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            // Unit captions are built as the resource text followed by the unit token in
            // parentheses, such as the height text plus " (" + LengthUnitToken + ")".
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
            // This caption is read from Resources.Strings rather than through
            // ResourceHelper.GetString, unlike the others in this method.
            sl.Add(Resources.Strings.strCeilingArea + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        /// <summary>
        /// Caption list for the wall layer child band: identifier, material, thickness and volume.
        /// </summary>
        private void setColumnNameWallLayer(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strMaterial"));
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        /// <summary>
        /// Caption list for the room's wall face band, band 2: identifier, length, height and area.
        /// </summary>
        private void setColumnNameWallFace(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strLength") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
        }

        /// <summary>
        /// Caption list for wall band 0. It has seven entries, and the eighth bound column is left
        /// uncaptioned so that it is hidden.
        /// </summary>
        private void setColumnNameWall(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strWallType"));
            sl.Add(ResourceHelper.GetString("strLength") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        private void setColumnNameStripFoundationLayer(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strMaterial"));
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")"); 
        }

        private void setColumnNameCeilingLayer(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strMaterial"));
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        /// <summary>
        /// Caption list for strip foundation band 0. The type caption comes from Resources.Strings,
        /// and the rest come from ResourceHelper.
        /// </summary>
        private void setColumnNameStripFoundation(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(Resources.Strings.strFoundationType);
            sl.Add(ResourceHelper.GetString("strLength") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        private void setColumnNameFoundationLayer(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strMaterial"));
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")"); 
        }

        /// <summary>
        /// Caption list for room band 1, the floor layers.
        /// </summary>
        private void setColumnNameFloorLayer(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strMaterial"));
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        /// <summary>
        /// Caption list for door band 0, with six entries in the order width, height, depth, area
        /// and volume after the identifier.
        /// </summary>
        private void setColumnNameDoor(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strWidth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strDepth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        private void setColumnNameWinkon(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strWidth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strDepth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        private void setColumnNameWindow(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strWidth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strDepth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        /// <summary>
        /// Support captions run width, depth, then height, matching the collection order Width,
        /// Depth, Height declared for that band.
        /// </summary>
        private void setColumnNameSupport(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strSupportType"));
            sl.Add(ResourceHelper.GetString("strWidth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strDepth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strLateralArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        /// <summary>
        /// Caption list for ceiling band 0: identifier, area, thickness and volume. The foundation
        /// grid also uses it for its band 0.
        /// </summary>
        private void setColumnNameCeiling(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strThickness") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }


        /// <summary>
        /// Chimney captions include both a cross-section area and a lateral area, each with the
        /// area unit token.
        /// </summary>
        private void setColumnNameChimney(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strWidth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strDepth") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strHeight") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strCrossSectArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strLateralArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strVolume") + " (" + UnitTokens.VolumeUnitToken + ")");
        }

        /// <summary>
        /// Roof captions give one area followed by five lengths, all with the unit tokens appended.
        /// </summary>
        private void setColumnNameRoof(List<string> sl)
        {
            sl.Add(ResourceHelper.GetString("strIdentifier"));
            sl.Add(ResourceHelper.GetString("strRoofArea") + " (" + UnitTokens.AreaUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strRoofEavesLength") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strRoofRidgeLength") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strRoofVergeLength") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strRoofAngleLength") + " (" + UnitTokens.LengthUnitToken + ")");
            sl.Add(ResourceHelper.GetString("strRoofValleyLength") + " (" + UnitTokens.LengthUnitToken + ")");
        }
        #region Visual Studio generated code	

        /// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Releases the designer container, which owns the BindingSources created with it, only
			// on an explicit dispose and not from a finalizer.
			if( disposing )
			{
				if( components != null ) components.Dispose();
			}
			// Always calls the base method so the Form releases its own handle and child controls.
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DetailsForm));
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout5 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand3 = new Infragistics.Win.UltraWinGrid.UltraGridBand("", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn100 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("InverterProposalID");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn101 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("NumberOfNeededInverters");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn102 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("NumberOfCoveredModules");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn103 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FittingInverterInfos");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand4 = new Infragistics.Win.UltraWinGrid.UltraGridBand("FittingInverterInfos", 0);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn104 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("InvTypeName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn105 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("numberOfThisInverterType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn106 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ModulesPerString");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn107 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("InvNumberOfStrings");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn108 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("InverterPower");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn109 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("NumberOfCoveredModules");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn110 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PowerRatioProposal");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand5 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationRoom", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn160 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoomName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn161 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoomHeight");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn162 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoomArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn163 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoomCeilingArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn164 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoomVolume");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn165 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FloorLayerInfoList");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn166 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("WallFacesInfoList");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand9 = new Infragistics.Win.UltraWinGrid.UltraGridBand("FloorLayerInfoList", 0);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn195 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn196 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FloorType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn197 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn198 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand10 = new Infragistics.Win.UltraWinGrid.UltraGridBand("WallFacesInfoList", 0);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn199 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn200 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Length");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn201 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn202 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Area");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout7 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand11 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationWall", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn203 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn204 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("WallType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn205 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Length");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn206 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn207 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn208 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Area");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn209 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn210 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LayerInfoList");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand12 = new Infragistics.Win.UltraWinGrid.UltraGridBand("LayerInfoList", 0);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn211 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn212 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("WallType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn213 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn214 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout8 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand13 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationDoor", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn215 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn216 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Width");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn217 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn218 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Depth");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn219 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("OpeningArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn220 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout9 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand14 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationWinCon", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn221 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn222 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Width");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn223 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn224 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Depth");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn225 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("OpeningArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn226 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout10 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand15 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationWin", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn227 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn228 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Width");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn229 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn230 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Depth");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn231 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("OpeningArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn232 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout11 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand16 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationSupport", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn233 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn234 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SuppType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn235 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Width");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn236 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Depth");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn237 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn238 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LateralArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn239 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout12 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand17 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationCeiling", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn240 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn241 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Area");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn242 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn243 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn244 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("CeilLayerInfoList");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand18 = new Infragistics.Win.UltraWinGrid.UltraGridBand("CeilLayerInfoList", 0);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn245 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn246 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MatType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn247 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn248 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout13 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand19 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationChimney", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn249 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn250 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Width");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn251 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Depth");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn252 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn253 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("CrossSectArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn254 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LateralArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn255 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout14 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand20 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationRoof", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn256 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn257 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoofArea");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn258 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoofEavesLength");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn259 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoofRidgeLength");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn260 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoofVergeLength");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn261 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoofAngleLength");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn262 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("RoofValleyLength");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout15 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand21 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationStripFoundation", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn263 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn264 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("WallType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn265 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Length");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn266 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Height");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn267 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn268 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Area");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn269 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn270 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LayerInfoList");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand22 = new Infragistics.Win.UltraWinGrid.UltraGridBand("LayerInfoList", 0);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn271 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn272 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("WallType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn273 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn274 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout16 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand23 = new Infragistics.Win.UltraWinGrid.UltraGridBand("BaseInformationFoundation", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn275 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn276 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Area");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn277 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn278 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn279 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FoundationLayerInfoList");
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand24 = new Infragistics.Win.UltraWinGrid.UltraGridBand("FoundationLayerInfoList", 0);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn280 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Identifier");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn281 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MatType");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn282 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Thickness");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn283 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Volume");
            Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout17 = new Infragistics.Win.UltraWinGrid.UltraGridLayout("LayOUT1");
            this.ultraGrid = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.btnCancelQuantitySurvey = new System.Windows.Forms.Button();
            this.btnExportResults = new System.Windows.Forms.Button();
            this.tabQuantitySurvey = new System.Windows.Forms.TabControl();
            this.tabPageRooms = new System.Windows.Forms.TabPage();
            this.ultraGridRoom = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageWalls = new System.Windows.Forms.TabPage();
            this.ultraGridWall = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageDoors = new System.Windows.Forms.TabPage();
            this.ultraGridDoor = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageWinConst = new System.Windows.Forms.TabPage();
            this.ultraGridWinCon = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageWindows = new System.Windows.Forms.TabPage();
            this.ultraGridWin = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageSupports = new System.Windows.Forms.TabPage();
            this.ultraGridSupp = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageCeilings = new System.Windows.Forms.TabPage();
            this.ultraGridCeil = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageChimney = new System.Windows.Forms.TabPage();
            this.ultraGridChim = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageRoofs = new System.Windows.Forms.TabPage();
            this.ultraGridRoof = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageStripFoundations = new System.Windows.Forms.TabPage();
            this.ultraGridStripFoundation = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.tabPageFoundations = new System.Windows.Forms.TabPage();
            this.ultraGridFoundation = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.BaseInformationRoomBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationWallBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationWinConBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationWinBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationSupportBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationCeilingBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationDoorBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationChimneyBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationRoofBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationStripFoundationBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.BaseInformationFoundationBindingSource = new System.Windows.Forms.BindingSource(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGrid)).BeginInit();
            this.tabQuantitySurvey.SuspendLayout();
            this.tabPageRooms.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridRoom)).BeginInit();
            this.tabPageWalls.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridWall)).BeginInit();
            this.tabPageDoors.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridDoor)).BeginInit();
            this.tabPageWinConst.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridWinCon)).BeginInit();
            this.tabPageWindows.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridWin)).BeginInit();
            this.tabPageSupports.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridSupp)).BeginInit();
            this.tabPageCeilings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridCeil)).BeginInit();
            this.tabPageChimney.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridChim)).BeginInit();
            this.tabPageRoofs.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridRoof)).BeginInit();
            this.tabPageStripFoundations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridStripFoundation)).BeginInit();
            this.tabPageFoundations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridFoundation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationRoomBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationWallBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationWinConBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationWinBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationSupportBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationCeilingBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationDoorBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationChimneyBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationRoofBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationStripFoundationBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationFoundationBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // ultraGrid
            // 
            resources.ApplyResources(this.ultraGrid, "grQuantitySurvey");
            this.ultraGrid.Cursor = System.Windows.Forms.Cursors.Default;
            this.ultraGrid.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGrid.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            this.ultraGrid.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGrid.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGrid.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGrid.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGrid.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGrid.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout5.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridColumn100.Header.VisiblePosition = 0;
            ultraGridColumn100.Width = 137;
            ultraGridColumn101.Header.VisiblePosition = 1;
            ultraGridColumn101.Width = 196;
            ultraGridColumn102.Header.VisiblePosition = 2;
            ultraGridColumn102.Width = 194;
            ultraGridColumn103.Header.VisiblePosition = 3;
            ultraGridColumn103.Width = 83;
            ultraGridBand3.Columns.AddRange(new object[] {
            ultraGridColumn100,
            ultraGridColumn101,
            ultraGridColumn102,
            ultraGridColumn103});
            ultraGridBand3.HeaderVisible = true;
            ultraGridBand3.LevelCount = 2;
            ultraGridColumn104.Header.VisiblePosition = 0;
            ultraGridColumn104.Width = 110;
            ultraGridColumn105.Header.VisiblePosition = 1;
            ultraGridColumn105.Width = 72;
            ultraGridColumn106.Header.VisiblePosition = 2;
            ultraGridColumn106.Width = 103;
            ultraGridColumn107.Header.VisiblePosition = 3;
            ultraGridColumn107.Width = 56;
            ultraGridColumn108.Header.VisiblePosition = 4;
            ultraGridColumn108.Width = 76;
            ultraGridColumn109.Header.VisiblePosition = 5;
            ultraGridColumn109.Width = 86;
            ultraGridColumn110.Header.VisiblePosition = 6;
            ultraGridColumn110.Width = 107;
            ultraGridBand4.Columns.AddRange(new object[] {
            ultraGridColumn104,
            ultraGridColumn105,
            ultraGridColumn106,
            ultraGridColumn107,
            ultraGridColumn108,
            ultraGridColumn109,
            ultraGridColumn110});
            ultraGridBand4.HeaderVisible = true;
            ultraGridBand4.Indentation = 0;
            ultraGridLayout5.BandsSerializer.Add(ultraGridBand3);
            ultraGridLayout5.BandsSerializer.Add(ultraGridBand4);
            ultraGridLayout5.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout5.Key = "LayOUT1";
            this.ultraGrid.Layouts.Add(ultraGridLayout5);
            this.ultraGrid.Name = "grQuantitySurvey";
            // 
            // btnCancelQuantitySurvey
            // 
            resources.ApplyResources(this.btnCancelQuantitySurvey, "btnCancel");
            this.btnCancelQuantitySurvey.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancelQuantitySurvey.Name = "btnCancel";
            this.btnCancelQuantitySurvey.UseVisualStyleBackColor = true;
            // 
            // btnExportResults
            // 
            resources.ApplyResources(this.btnExportResults, "btnExportResults");
            this.btnExportResults.Name = "btnExportResults";
            this.btnExportResults.UseVisualStyleBackColor = true;
            this.btnExportResults.Click += new System.EventHandler(this.OnCreateReport_Click);
            // 
            // tabQuantitySurvey
            // 
            resources.ApplyResources(this.tabQuantitySurvey, "tabQuantitySurvey");
            this.tabQuantitySurvey.Controls.Add(this.tabPageRooms);
            this.tabQuantitySurvey.Controls.Add(this.tabPageWalls);
            this.tabQuantitySurvey.Controls.Add(this.tabPageDoors);
            this.tabQuantitySurvey.Controls.Add(this.tabPageWinConst);
            this.tabQuantitySurvey.Controls.Add(this.tabPageWindows);
            this.tabQuantitySurvey.Controls.Add(this.tabPageSupports);
            this.tabQuantitySurvey.Controls.Add(this.tabPageCeilings);
            this.tabQuantitySurvey.Controls.Add(this.tabPageChimney);
            this.tabQuantitySurvey.Controls.Add(this.tabPageRoofs);
            this.tabQuantitySurvey.Controls.Add(this.tabPageStripFoundations);
            this.tabQuantitySurvey.Controls.Add(this.tabPageFoundations);
            this.tabQuantitySurvey.Name = "tabQuantitySurvey";
            this.tabQuantitySurvey.SelectedIndex = 0;
            // 
            // tabPageRooms
            // 
            this.tabPageRooms.Controls.Add(this.ultraGridRoom);
            resources.ApplyResources(this.tabPageRooms, "tabPageRooms");
            this.tabPageRooms.Name = "tabPageRooms";
            this.tabPageRooms.UseVisualStyleBackColor = true;
            // 
            // ultraGridRoom
            // 
            resources.ApplyResources(this.ultraGridRoom, "ultraGridRoom");
            this.ultraGridRoom.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridRoom.DataSource = this.BaseInformationRoomBindingSource;
            this.ultraGridRoom.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridRoom.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn160.Header.VisiblePosition = 0;
            ultraGridColumn160.RowLayoutColumnInfo.OriginX = 0;
            ultraGridColumn160.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn160.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn160.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn160.Width = 300;
            ultraGridColumn161.Header.VisiblePosition = 1;
            ultraGridColumn161.RowLayoutColumnInfo.OriginX = 2;
            ultraGridColumn161.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn161.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn161.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn161.Width = 80;
            ultraGridColumn162.Header.VisiblePosition = 2;
            ultraGridColumn162.RowLayoutColumnInfo.OriginX = 4;
            ultraGridColumn162.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn162.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn162.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn162.Width = 80;
            ultraGridColumn163.Header.VisiblePosition = 4;
            ultraGridColumn163.RowLayoutColumnInfo.OriginX = 6;
            ultraGridColumn163.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn163.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn163.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn164.Header.VisiblePosition = 3;
            ultraGridColumn164.RowLayoutColumnInfo.OriginX = 8;
            ultraGridColumn164.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn164.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn164.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn164.Width = 80;
            ultraGridColumn165.Header.VisiblePosition = 5;
            ultraGridColumn166.Header.VisiblePosition = 6;
            ultraGridBand5.Columns.AddRange(new object[] {
            ultraGridColumn160,
            ultraGridColumn161,
            ultraGridColumn162,
            ultraGridColumn163,
            ultraGridColumn164,
            ultraGridColumn165,
            ultraGridColumn166});
            ultraGridBand5.Override.HeaderPlacement = Infragistics.Win.UltraWinGrid.HeaderPlacement.RepeatOnBreak;
            ultraGridBand5.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard;
            ultraGridBand5.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout;
            ultraGridColumn195.Header.VisiblePosition = 0;
            ultraGridColumn196.Header.VisiblePosition = 1;
            ultraGridColumn197.Header.VisiblePosition = 2;
            ultraGridColumn198.Header.VisiblePosition = 3;
            ultraGridBand9.Columns.AddRange(new object[] {
            ultraGridColumn195,
            ultraGridColumn196,
            ultraGridColumn197,
            ultraGridColumn198});
            ultraGridColumn199.Header.VisiblePosition = 0;
            ultraGridColumn200.Header.VisiblePosition = 1;
            ultraGridColumn200.Width = 180;
            ultraGridColumn201.Header.VisiblePosition = 2;
            ultraGridColumn202.Header.VisiblePosition = 3;
            ultraGridBand10.Columns.AddRange(new object[] {
            ultraGridColumn199,
            ultraGridColumn200,
            ultraGridColumn201,
            ultraGridColumn202});
            this.ultraGridRoom.DisplayLayout.BandsSerializer.Add(ultraGridBand5);
            this.ultraGridRoom.DisplayLayout.BandsSerializer.Add(ultraGridBand9);
            this.ultraGridRoom.DisplayLayout.BandsSerializer.Add(ultraGridBand10);
            this.ultraGridRoom.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridRoom.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridRoom.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridRoom.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridRoom.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridRoom.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout7.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout7.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout7.Key = "LayOUT1";
            this.ultraGridRoom.Layouts.Add(ultraGridLayout7);
            this.ultraGridRoom.Name = "ultraGridRoom";
            // 
            // tabPageWalls
            // 
            this.tabPageWalls.Controls.Add(this.ultraGridWall);
            resources.ApplyResources(this.tabPageWalls, "tabPageWalls");
            this.tabPageWalls.Name = "tabPageWalls";
            this.tabPageWalls.UseVisualStyleBackColor = true;
            // 
            // ultraGridWall
            // 
            resources.ApplyResources(this.ultraGridWall, "ultraGridWall");
            this.ultraGridWall.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridWall.DataSource = this.BaseInformationWallBindingSource;
            this.ultraGridWall.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridWall.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn203.Header.VisiblePosition = 0;
            ultraGridColumn204.Header.VisiblePosition = 1;
            ultraGridColumn205.Header.VisiblePosition = 2;
            ultraGridColumn206.Header.VisiblePosition = 3;
            ultraGridColumn207.Header.VisiblePosition = 4;
            ultraGridColumn208.Header.VisiblePosition = 5;
            ultraGridColumn209.Header.VisiblePosition = 6;
            ultraGridColumn210.Header.VisiblePosition = 7;
            ultraGridBand11.Columns.AddRange(new object[] {
            ultraGridColumn203,
            ultraGridColumn204,
            ultraGridColumn205,
            ultraGridColumn206,
            ultraGridColumn207,
            ultraGridColumn208,
            ultraGridColumn209,
            ultraGridColumn210});
            ultraGridColumn211.Header.VisiblePosition = 0;
            ultraGridColumn212.Header.VisiblePosition = 1;
            ultraGridColumn213.Header.VisiblePosition = 2;
            ultraGridColumn214.Header.VisiblePosition = 3;
            ultraGridBand12.Columns.AddRange(new object[] {
            ultraGridColumn211,
            ultraGridColumn212,
            ultraGridColumn213,
            ultraGridColumn214});
            this.ultraGridWall.DisplayLayout.BandsSerializer.Add(ultraGridBand11);
            this.ultraGridWall.DisplayLayout.BandsSerializer.Add(ultraGridBand12);
            this.ultraGridWall.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridWall.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridWall.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridWall.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridWall.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout8.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout8.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout8.Key = "LayOUT1";
            this.ultraGridWall.Layouts.Add(ultraGridLayout8);
            this.ultraGridWall.Name = "ultraGridWall";
            // 
            // tabPageDoors
            // 
            this.tabPageDoors.Controls.Add(this.ultraGridDoor);
            resources.ApplyResources(this.tabPageDoors, "tabPageDoors");
            this.tabPageDoors.Name = "tabPageDoors";
            this.tabPageDoors.UseVisualStyleBackColor = true;
            // 
            // ultraGridDoor
            // 
            resources.ApplyResources(this.ultraGridDoor, "ultraGridDoor");
            this.ultraGridDoor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridDoor.DataSource = this.BaseInformationDoorBindingSource;
            this.ultraGridDoor.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridDoor.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn215.Header.VisiblePosition = 0;
            ultraGridColumn216.Header.VisiblePosition = 1;
            ultraGridColumn217.Header.VisiblePosition = 2;
            ultraGridColumn218.Header.VisiblePosition = 3;
            ultraGridColumn219.Header.VisiblePosition = 4;
            ultraGridColumn220.Header.VisiblePosition = 5;
            ultraGridBand13.Columns.AddRange(new object[] {
            ultraGridColumn215,
            ultraGridColumn216,
            ultraGridColumn217,
            ultraGridColumn218,
            ultraGridColumn219,
            ultraGridColumn220});
            this.ultraGridDoor.DisplayLayout.BandsSerializer.Add(ultraGridBand13);
            this.ultraGridDoor.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridDoor.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridDoor.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridDoor.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridDoor.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridDoor.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout9.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout9.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout9.Key = "LayOUT1";
            this.ultraGridDoor.Layouts.Add(ultraGridLayout9);
            this.ultraGridDoor.Name = "ultraGridDoor";
            // 
            // tabPageWinConst
            // 
            this.tabPageWinConst.Controls.Add(this.ultraGridWinCon);
            resources.ApplyResources(this.tabPageWinConst, "tabPageWinConst");
            this.tabPageWinConst.Name = "tabPageWinConst";
            this.tabPageWinConst.UseVisualStyleBackColor = true;
            // 
            // ultraGridWinCon
            // 
            resources.ApplyResources(this.ultraGridWinCon, "ultraGridWinCon");
            this.ultraGridWinCon.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridWinCon.DataSource = this.BaseInformationWinConBindingSource;
            this.ultraGridWinCon.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridWinCon.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn221.Header.VisiblePosition = 0;
            ultraGridColumn222.Header.VisiblePosition = 1;
            ultraGridColumn223.Header.VisiblePosition = 2;
            ultraGridColumn224.Header.VisiblePosition = 3;
            ultraGridColumn225.Header.VisiblePosition = 4;
            ultraGridColumn226.Header.VisiblePosition = 5;
            ultraGridBand14.Columns.AddRange(new object[] {
            ultraGridColumn221,
            ultraGridColumn222,
            ultraGridColumn223,
            ultraGridColumn224,
            ultraGridColumn225,
            ultraGridColumn226});
            this.ultraGridWinCon.DisplayLayout.BandsSerializer.Add(ultraGridBand14);
            this.ultraGridWinCon.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridWinCon.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridWinCon.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridWinCon.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridWinCon.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridWinCon.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout10.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout10.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout10.Key = "LayOUT1";
            this.ultraGridWinCon.Layouts.Add(ultraGridLayout10);
            this.ultraGridWinCon.Name = "ultraGridWinCon";
            // 
            // tabPageWindows
            // 
            this.tabPageWindows.Controls.Add(this.ultraGridWin);
            resources.ApplyResources(this.tabPageWindows, "tabPageWindows");
            this.tabPageWindows.Name = "tabPageWindows";
            this.tabPageWindows.UseVisualStyleBackColor = true;
            // 
            // ultraGridWin
            // 
            resources.ApplyResources(this.ultraGridWin, "ultraGridWin");
            this.ultraGridWin.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridWin.DataSource = this.BaseInformationWinBindingSource;
            this.ultraGridWin.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridWin.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn227.Header.VisiblePosition = 0;
            ultraGridColumn228.Header.VisiblePosition = 1;
            ultraGridColumn229.Header.VisiblePosition = 2;
            ultraGridColumn230.Header.VisiblePosition = 3;
            ultraGridColumn231.Header.VisiblePosition = 4;
            ultraGridColumn232.Header.VisiblePosition = 5;
            ultraGridBand15.Columns.AddRange(new object[] {
            ultraGridColumn227,
            ultraGridColumn228,
            ultraGridColumn229,
            ultraGridColumn230,
            ultraGridColumn231,
            ultraGridColumn232});
            this.ultraGridWin.DisplayLayout.BandsSerializer.Add(ultraGridBand15);
            this.ultraGridWin.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridWin.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridWin.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridWin.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridWin.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridWin.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout11.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout11.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout11.Key = "LayOUT1";
            this.ultraGridWin.Layouts.Add(ultraGridLayout11);
            this.ultraGridWin.Name = "ultraGridWin";
            // 
            // tabPageSupports
            // 
            this.tabPageSupports.Controls.Add(this.ultraGridSupp);
            resources.ApplyResources(this.tabPageSupports, "tabPageSupports");
            this.tabPageSupports.Name = "tabPageSupports";
            this.tabPageSupports.UseVisualStyleBackColor = true;
            // 
            // ultraGridSupp
            // 
            resources.ApplyResources(this.ultraGridSupp, "ultraGridSupp");
            this.ultraGridSupp.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridSupp.DataSource = this.BaseInformationSupportBindingSource;
            this.ultraGridSupp.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridSupp.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn233.Header.VisiblePosition = 0;
            ultraGridColumn234.Header.VisiblePosition = 1;
            ultraGridColumn235.Header.VisiblePosition = 2;
            ultraGridColumn236.Header.VisiblePosition = 3;
            ultraGridColumn237.Header.VisiblePosition = 4;
            ultraGridColumn238.Header.VisiblePosition = 5;
            ultraGridColumn239.Header.VisiblePosition = 6;
            ultraGridBand16.Columns.AddRange(new object[] {
            ultraGridColumn233,
            ultraGridColumn234,
            ultraGridColumn235,
            ultraGridColumn236,
            ultraGridColumn237,
            ultraGridColumn238,
            ultraGridColumn239});
            this.ultraGridSupp.DisplayLayout.BandsSerializer.Add(ultraGridBand16);
            this.ultraGridSupp.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridSupp.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridSupp.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridSupp.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridSupp.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridSupp.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout12.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout12.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout12.Key = "LayOUT1";
            this.ultraGridSupp.Layouts.Add(ultraGridLayout12);
            this.ultraGridSupp.Name = "ultraGridSupp";
            // 
            // tabPageCeilings
            // 
            this.tabPageCeilings.Controls.Add(this.ultraGridCeil);
            resources.ApplyResources(this.tabPageCeilings, "tabPageCeilings");
            this.tabPageCeilings.Name = "tabPageCeilings";
            this.tabPageCeilings.UseVisualStyleBackColor = true;
            // 
            // ultraGridCeil
            // 
            resources.ApplyResources(this.ultraGridCeil, "ultraGridCeil");
            this.ultraGridCeil.Cursor = System.Windows.Forms.Cursors.Default;
            this.ultraGridCeil.DataSource = this.BaseInformationCeilingBindingSource;
            this.ultraGridCeil.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridCeil.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn240.Header.VisiblePosition = 0;
            ultraGridColumn241.Header.VisiblePosition = 1;
            ultraGridColumn242.Header.VisiblePosition = 2;
            ultraGridColumn243.Header.VisiblePosition = 3;
            ultraGridColumn244.Header.VisiblePosition = 4;
            ultraGridBand17.Columns.AddRange(new object[] {
            ultraGridColumn240,
            ultraGridColumn241,
            ultraGridColumn242,
            ultraGridColumn243,
            ultraGridColumn244});
            ultraGridColumn245.Header.VisiblePosition = 0;
            ultraGridColumn246.Header.VisiblePosition = 1;
            ultraGridColumn247.Header.VisiblePosition = 2;
            ultraGridColumn248.Header.VisiblePosition = 3;
            ultraGridBand18.Columns.AddRange(new object[] {
            ultraGridColumn245,
            ultraGridColumn246,
            ultraGridColumn247,
            ultraGridColumn248});
            this.ultraGridCeil.DisplayLayout.BandsSerializer.Add(ultraGridBand17);
            this.ultraGridCeil.DisplayLayout.BandsSerializer.Add(ultraGridBand18);
            this.ultraGridCeil.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridCeil.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridCeil.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridCeil.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridCeil.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridCeil.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout13.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout13.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout13.Key = "LayOUT1";
            this.ultraGridCeil.Layouts.Add(ultraGridLayout13);
            this.ultraGridCeil.Name = "ultraGridCeil";
            // 
            // tabPageChimney
            // 
            this.tabPageChimney.Controls.Add(this.ultraGridChim);
            resources.ApplyResources(this.tabPageChimney, "tabPageChimney");
            this.tabPageChimney.Name = "tabPageChimney";
            this.tabPageChimney.UseVisualStyleBackColor = true;
            // 
            // ultraGridChim
            // 
            resources.ApplyResources(this.ultraGridChim, "ultraGridChim");
            this.ultraGridChim.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridChim.DataSource = this.BaseInformationChimneyBindingSource;
            this.ultraGridChim.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridChim.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn249.Header.VisiblePosition = 0;
            ultraGridColumn250.Header.VisiblePosition = 1;
            ultraGridColumn251.Header.VisiblePosition = 2;
            ultraGridColumn252.Header.VisiblePosition = 3;
            ultraGridColumn253.Header.VisiblePosition = 4;
            ultraGridColumn254.Header.VisiblePosition = 5;
            ultraGridColumn255.Header.VisiblePosition = 6;
            ultraGridBand19.Columns.AddRange(new object[] {
            ultraGridColumn249,
            ultraGridColumn250,
            ultraGridColumn251,
            ultraGridColumn252,
            ultraGridColumn253,
            ultraGridColumn254,
            ultraGridColumn255});
            this.ultraGridChim.DisplayLayout.BandsSerializer.Add(ultraGridBand19);
            this.ultraGridChim.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridChim.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridChim.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridChim.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridChim.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridChim.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout14.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout14.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout14.Key = "LayOUT1";
            this.ultraGridChim.Layouts.Add(ultraGridLayout14);
            this.ultraGridChim.Name = "ultraGridChim";
            // 
            // tabPageRoofs
            // 
            this.tabPageRoofs.Controls.Add(this.ultraGridRoof);
            resources.ApplyResources(this.tabPageRoofs, "tabPageRoofs");
            this.tabPageRoofs.Name = "tabPageRoofs";
            this.tabPageRoofs.UseVisualStyleBackColor = true;
            // 
            // ultraGridRoof
            // 
            resources.ApplyResources(this.ultraGridRoof, "ultraGridRoof");
            this.ultraGridRoof.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridRoof.DataSource = this.BaseInformationRoofBindingSource;
            this.ultraGridRoof.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridRoof.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn256.Header.VisiblePosition = 0;
            ultraGridColumn257.Header.VisiblePosition = 1;
            ultraGridColumn258.Header.VisiblePosition = 2;
            ultraGridColumn259.Header.VisiblePosition = 3;
            ultraGridColumn260.Header.VisiblePosition = 4;
            ultraGridColumn261.Header.VisiblePosition = 5;
            ultraGridColumn262.Header.VisiblePosition = 6;
            ultraGridBand20.Columns.AddRange(new object[] {
            ultraGridColumn256,
            ultraGridColumn257,
            ultraGridColumn258,
            ultraGridColumn259,
            ultraGridColumn260,
            ultraGridColumn261,
            ultraGridColumn262});
            this.ultraGridRoof.DisplayLayout.BandsSerializer.Add(ultraGridBand20);
            this.ultraGridRoof.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridRoof.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridRoof.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridRoof.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridRoof.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridRoof.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout15.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout15.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout15.Key = "LayOUT1";
            this.ultraGridRoof.Layouts.Add(ultraGridLayout15);
            this.ultraGridRoof.Name = "ultraGridRoof";
            // 
            // tabPageStripFoundations
            // 
            this.tabPageStripFoundations.Controls.Add(this.ultraGridStripFoundation);
            resources.ApplyResources(this.tabPageStripFoundations, "tabPageStripFoundations");
            this.tabPageStripFoundations.Name = "tabPageStripFoundations";
            this.tabPageStripFoundations.UseVisualStyleBackColor = true;
            // 
            // ultraGridStripFoundation
            // 
            resources.ApplyResources(this.ultraGridStripFoundation, "ultraGridStripFoundation");
            this.ultraGridStripFoundation.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ultraGridStripFoundation.DataSource = this.BaseInformationStripFoundationBindingSource;
            this.ultraGridStripFoundation.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridStripFoundation.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn263.Header.VisiblePosition = 0;
            ultraGridColumn263.Width = 227;
            ultraGridColumn264.Header.VisiblePosition = 1;
            ultraGridColumn265.Header.VisiblePosition = 2;
            ultraGridColumn266.Header.VisiblePosition = 4;
            ultraGridColumn267.Header.VisiblePosition = 3;
            ultraGridColumn268.Header.VisiblePosition = 5;
            ultraGridColumn269.Header.VisiblePosition = 6;
            ultraGridColumn270.Header.VisiblePosition = 7;
            ultraGridBand21.Columns.AddRange(new object[] {
            ultraGridColumn263,
            ultraGridColumn264,
            ultraGridColumn265,
            ultraGridColumn266,
            ultraGridColumn267,
            ultraGridColumn268,
            ultraGridColumn269,
            ultraGridColumn270});
            ultraGridColumn271.Header.VisiblePosition = 0;
            ultraGridColumn271.Width = 208;
            ultraGridColumn272.Header.VisiblePosition = 1;
            ultraGridColumn273.Header.VisiblePosition = 2;
            ultraGridColumn274.Header.VisiblePosition = 3;
            ultraGridBand22.Columns.AddRange(new object[] {
            ultraGridColumn271,
            ultraGridColumn272,
            ultraGridColumn273,
            ultraGridColumn274});
            this.ultraGridStripFoundation.DisplayLayout.BandsSerializer.Add(ultraGridBand21);
            this.ultraGridStripFoundation.DisplayLayout.BandsSerializer.Add(ultraGridBand22);
            this.ultraGridStripFoundation.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridStripFoundation.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridStripFoundation.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridStripFoundation.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridStripFoundation.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout16.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout16.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout16.Key = "LayOUT1";
            this.ultraGridStripFoundation.Layouts.Add(ultraGridLayout16);
            this.ultraGridStripFoundation.Name = "ultraGridStripFoundation";
            // 
            // tabPageFoundations
            // 
            this.tabPageFoundations.Controls.Add(this.ultraGridFoundation);
            resources.ApplyResources(this.tabPageFoundations, "tabPageFoundations");
            this.tabPageFoundations.Name = "tabPageFoundations";
            this.tabPageFoundations.UseVisualStyleBackColor = true;
            // 
            // ultraGridFoundation
            // 
            resources.ApplyResources(this.ultraGridFoundation, "ultraGridFoundation");
            this.ultraGridFoundation.Cursor = System.Windows.Forms.Cursors.Default;
            this.ultraGridFoundation.DataSource = this.BaseInformationFoundationBindingSource;
            this.ultraGridFoundation.DisplayLayout.AddNewBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridFoundation.DisplayLayout.AddNewBox.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
            ultraGridColumn275.Header.VisiblePosition = 0;
            ultraGridColumn275.Width = 227;
            ultraGridColumn276.Header.VisiblePosition = 2;
            ultraGridColumn277.Header.VisiblePosition = 1;
            ultraGridColumn278.Header.VisiblePosition = 3;
            ultraGridColumn279.Header.VisiblePosition = 4;
            ultraGridBand23.Columns.AddRange(new object[] {
            ultraGridColumn275,
            ultraGridColumn276,
            ultraGridColumn277,
            ultraGridColumn278,
            ultraGridColumn279});
            ultraGridColumn280.Header.VisiblePosition = 0;
            ultraGridColumn280.Width = 208;
            ultraGridColumn281.Header.VisiblePosition = 1;
            ultraGridColumn282.Header.VisiblePosition = 2;
            ultraGridColumn283.Header.VisiblePosition = 3;
            ultraGridBand24.Columns.AddRange(new object[] {
            ultraGridColumn280,
            ultraGridColumn281,
            ultraGridColumn282,
            ultraGridColumn283});
            this.ultraGridFoundation.DisplayLayout.BandsSerializer.Add(ultraGridBand23);
            this.ultraGridFoundation.DisplayLayout.BandsSerializer.Add(ultraGridBand24);
            this.ultraGridFoundation.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraGridFoundation.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGridFoundation.DisplayLayout.Override.MultiCellSelectionMode = Infragistics.Win.UltraWinGrid.MultiCellSelectionMode.Standard;
            this.ultraGridFoundation.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free;
            this.ultraGridFoundation.DisplayLayout.RowConnectorColor = System.Drawing.Color.Black;
            this.ultraGridFoundation.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Dashed;
            ultraGridLayout17.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridLayout17.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ultraGridLayout17.Key = "LayOUT1";
            this.ultraGridFoundation.Layouts.Add(ultraGridLayout17);
            this.ultraGridFoundation.Name = "ultraGridFoundation";
            // 
            // BaseInformationRoomBindingSource
            // 
            this.BaseInformationRoomBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationRoom);
            // 
            // BaseInformationWallBindingSource
            // 
            this.BaseInformationWallBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationWall);
            // 
            // BaseInformationWinConBindingSource
            // 
            this.BaseInformationWinConBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationWinCon);
            // 
            // BaseInformationWinBindingSource
            // 
            this.BaseInformationWinBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationWin);
            // 
            // BaseInformationSupportBindingSource
            // 
            this.BaseInformationSupportBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationSupport);
            // 
            // BaseInformationCeilingBindingSource
            // 
            this.BaseInformationCeilingBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationCeiling);
            // 
            // BaseInformationDoorBindingSource
            // 
            this.BaseInformationDoorBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationDoor);
            // 
            // BaseInformationChimneyBindingSource
            // 
            this.BaseInformationChimneyBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationChimney);
            // 
            // BaseInformationRoofBindingSource
            // 
            this.BaseInformationRoofBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationRoof);
            // 
            // BaseInformationStripFoundationBindingSource
            // 
            this.BaseInformationStripFoundationBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationStripFoundation);
            // 
            // BaseInformationFoundationBindingSource
            // 
            this.BaseInformationFoundationBindingSource.DataSource = typeof(Torvolio.PlugIns.QuantitySurvey.BaseInformation.BaseInformationFoundation);
            // 
            // DetailsForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabQuantitySurvey);
            this.Controls.Add(this.btnExportResults);
            this.Controls.Add(this.btnCancelQuantitySurvey);
            this.Controls.Add(this.ultraGrid);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Name = "DetailsForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.ultraGrid)).EndInit();
            this.tabQuantitySurvey.ResumeLayout(false);
            this.tabPageRooms.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridRoom)).EndInit();
            this.tabPageWalls.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridWall)).EndInit();
            this.tabPageDoors.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridDoor)).EndInit();
            this.tabPageWinConst.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridWinCon)).EndInit();
            this.tabPageWindows.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridWin)).EndInit();
            this.tabPageSupports.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridSupp)).EndInit();
            this.tabPageCeilings.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridCeil)).EndInit();
            this.tabPageChimney.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridChim)).EndInit();
            this.tabPageRoofs.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridRoof)).EndInit();
            this.tabPageStripFoundations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridStripFoundation)).EndInit();
            this.tabPageFoundations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGridFoundation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationRoomBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationWallBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationWinConBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationWinBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationSupportBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationCeilingBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationDoorBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationChimneyBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationRoofBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationStripFoundationBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BaseInformationFoundationBindingSource)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        #endregion 
	}
}
