/*
 * Registers the quantity-survey plug-in with the host and produces area reports from the active
 * building model. Initialize checks the host, hooks document and view events, adds a dock tab
 * showing the quantity tree, and adds a menu with floor, wall-and-ceiling and roof report entries
 * plus an optional help entry. Each created or loaded document gets a modification handler that
 * refreshes the tree while its tab is selected, and geographic map views get a wall context-menu
 * entry for facade areas. Report handlers need an environment on the active document, show a
 * building selection, then read the static ChosenBuildings, gather data per building and write the
 * report once its data dialog is confirmed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo.Collections;
using Torvolio.PlugIns.QuantitySurvey.Dialogs;
using Torvolio.PlugIns.QuantitySurvey.Export;
using Torvolio.PlugIns.QuantitySurvey.Facade;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PlugIns.QuantitySurvey.Roof;
using FenviVan.MelvaTix.Elements.Roof;
using Foundation;
using Infragistics.Win.UltraWinDock;
using QuantitySurveyReporting;
using QuantitySurveyTreeViews;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.QuantitySurvey
{
	public class QuantitySurvey : IPlugIn, ILicenseComponent
	{
		#region Constants, Fields
		/// <summary>
		/// Path to help file
		/// </summary>
		private string helpFilePath;

		/// <summary>
		/// Dock window which shows the quantity tree
		/// </summary>
		private QuantitySelectionControl dockWindow;

		/// <summary>
		/// Built on the first call to GetElementList and returned by every later call, so changes
		/// to its membership are seen by all callers.
		/// </summary>
		private static List<IQuantityNode> elementList;

		/// <summary>
		/// Made at the same moment as elementList. It is a separate list holding the same node
		/// objects, so adding or removing entries in one list leaves the other unchanged, while
		/// changes to a node show in both.
		/// </summary>
		internal static List<IQuantityNode> elementListCopy;

		internal static bool dataLoaded;

		/// <summary>
		/// Application id used for licensing
		/// </summary>
		private const string licenseApplicationId = "TORVODEX|QuantitySurvey";

		public static readonly List<Guid> WallGuidList = new List<Guid>();

		public static readonly List<TypeGuid> ElementGuidList = new List<TypeGuid>();

		/// <summary>
		/// Pairs an element guid with a type and a settable index; the constructor is internal, so
		/// only this assembly creates instances.
		/// </summary>
		public class TypeGuid
		{
			public Guid Guid { get; }

			public Type Type { get; }

			public int Index { get; set; }

			internal TypeGuid( Guid guid, Type type, int index )
			{
				Guid = guid;
				Type = type;
				Index = index;
			}
		}

		/// <summary>
		/// Activation key for this plugin
		/// </summary>
		private static readonly Guid activationKey = new Guid( "{9A5B3A9D-D32B-4B82-9CA7-BC968BCE8ED0}" );
		#endregion

		
		#region IPlugIn Members

		/// <summary>
		/// Ctor
		/// </summary>
		public QuantitySurvey()
		{
			// Display texts come from the string resources through ResourceHelper each time an
			// instance is constructed.
			Description = ResourceHelper.GetString("PlugInDescription");
			Author = ResourceHelper.GetString("PlugInAuthor");
			Name = ResourceHelper.GetString("PlugInName");

			// Uses the version of the assembly holding this code, which is the plug-in's own
			// assembly rather than the host's.
			Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

			// PrintSelection is static, so every construction replaces the instance shared by the
			// report handlers.
			PrintSelection = new PrintSelection();
		}

		/// <summary>
		/// Method will be called by the host application to initialize this plug-in
		/// </summary>
		public void Initialize( IPlugInHost plugInHost )
		{
			// Throws InvalidHostAppException unless the host's id matches this fixed guid; the
			// check comes before any subscription or UI change, so a rejected host is left
			// untouched.
			if( Application.AppGuid.Equals( new Guid( "{03ED16D9-915C-4890-A08A-2E912EAB9A91}" ) ) == false )
				throw new Torvolio.CyCore.PlugIn.InvalidHostAppException();

			// These subscriptions route the document and view lifecycle to the handlers below,
			// which attach and detach the per-document and per-view hooks.
			Application.DocManager.ActiveDocumentChanged += OnActiveDocumentChanged;
			Application.DocManager.DocumentCreated += OnDocumentCreated;
			Application.DocManager.DocumentClosed += OnDocumentClosed;
			Application.DocManager.DocumentLoaded += OnDocumentLoaded;
			Application.DocManager.ViewCreated += OnViewCreated;
			Application.DocManager.ViewClosed += OnViewClosed;

			//Add DockWindow
			dockWindow = new QuantitySelectionControl();
			// Wraps the dock control as a toolbox tab with a resource caption and image, so the
			// quantity tree appears in the host's toolbox.
			ToolboxItemData quantityTab = new ToolboxItemData( dockWindow, ResourceHelper.GetString("strTabName"),
				ResourceHelper.LoadBitmap("imgTab"));
			Application.MDIParent.AddToolboxItem( quantityTab ); 

			//Add menu items
			PlugInMenuEntry mainAreaMenu = new PlugInMenuEntry( this, Resources.Strings.strAreaCalculation, 
				MenuCategories.AppOptionsAuditEpwPlugIns, SubMenuCategories.AppPlugIns, null, 0, null );
			// The area menu is always active.
			mainAreaMenu.Activate = MenuEntryActivation.NoDocOrWorksessions;

			//Add sub menu items for area calculation
			mainAreaMenu.SubEntries = new List<PlugInMenuEntry>();		
			
			// The numbers passed to each entry run 1 to 3 for the three reports and 4 for help,
			// and each entry names the handler that runs on click.
			PlugInMenuEntry floorAreaItem = new PlugInMenuEntry( this, Resources.Strings.strFloorAreas,
				MenuCategories.AppOptionsAuditEpwPlugIns, SubMenuCategories.AppPlugIns, CreateTradeQuantitiesReport_Click, 1, null );
			mainAreaMenu.SubEntries.Add( floorAreaItem );

			PlugInMenuEntry wallAndCeilingAreaItem = new PlugInMenuEntry( this, Resources.Strings.strWallAndCeilingAreas,
				MenuCategories.AppOptionsAuditEpwPlugIns, SubMenuCategories.AppPlugIns, CreateWallAndCeilingAreasReport_Click, 2, null );
			mainAreaMenu.SubEntries.Add( wallAndCeilingAreaItem );

			PlugInMenuEntry roofAreaItem = new PlugInMenuEntry(this, Resources.Strings.strRoofAreas,
				MenuCategories.AppOptionsAuditEpwPlugIns, SubMenuCategories.AppPlugIns, CreateRoofAreasReport_Click, 3, null);
			mainAreaMenu.SubEntries.Add(roofAreaItem);

			plugInHost.MenuAddEntry( mainAreaMenu );

			//Add menu item for help
			helpFilePath = plugInHost.GetHelpFilePath( ResourceHelper.GetString("strHelpFile") );
			// The help entry is added only when the host resolves a help file path; otherwise
			// ShowHelp_Click can never be reached.
			if( helpFilePath != null )
			{
				// add the menu entry:
				PlugInMenuEntry mi = new PlugInMenuEntry( this, ResourceHelper.GetString("PlugInName"), 
					MenuCategories.HelpInformation, SubMenuCategories.HelpPlugin, ShowHelp_Click,4, null );
				plugInHost.MenuAddEntry( mi );
			}

			// Turns off the dissection setting of FormulaCreator for the whole session, from
			// plug-in start onward.
			FormulaCreator.DissectionSettings.Enabled = false;

			// update the dock window when a manager window is activated
			DockableWindow parent = dockWindow.Parent as DockableWindow;
			// The tree refreshes on pane activation only when the dock control already sits in a
			// DockableWindow owned by an UltraDockManager; in any other case no handler is
			// attached.
			if( parent != null && parent.Owner is UltraDockManager dockManager )
				dockManager.PaneActivate += OnDockPaneActivate;
		}

		private void OnDockPaneActivate( object sender, ControlPaneEventArgs e )
		{
			// Refreshes only when the activated pane holds this plug-in's control and a document
			// is open, so activating other panes costs nothing.
			if( e.Pane.Control == dockWindow && Application.ActiveDocument != null )
				dockWindow.RefreshTree();
		}

		/// <summary>
		/// Method will be called when the host application is closed. At this
		/// time the plug-in dll must release all kind of allocated resources.
		/// </summary>
		public void Dispose()
		{
		}

		/// <summary>
		/// Description which is displayed in the list box of the corresponding menu
		/// </summary>
		public string Description { get; private set; }

		public string Author { get; private set; }

		public string Name { get; private set; }

		public string Version { get; private set; }

		/// <summary>
		/// The same id is passed by ReadLicenseFile when adding a license.
		/// </summary>
		public string ApplicationID => licenseApplicationId;

		public bool IsLicensed => true;

		/// <summary>
		/// Trial state is looked up by activationKey, not by the application id.
		/// </summary>
		public int TrialDaysLeft => Torvolio.PrilaZo.Licensing.LicenseHelper.TrialDaysLeft(activationKey);

		public bool TrialExpired => Torvolio.PrilaZo.Licensing.LicenseHelper.HasExpired(activationKey);

		public int ReadLicenseFile(string path)
		{
			// Maps the helper's success flag to 1 and failure to 0.
			return Torvolio.PrilaZo.Licensing.LicenseHelper.AddLicense(path, licenseApplicationId) ? 1 : 0;
		}
		#endregion

		#region Properties
		internal static PrintSelection PrintSelection { get; set; }

		/// <summary>
		/// Read by the report handlers right after the building dialog returns, so it must hold the
		/// selection by then.
		/// </summary>
		internal static List<string> ChosenBuildings { get; set; }
		#endregion

		#region Methods
		/// <summary>
		/// Returns the list of quantity nodes, which is created on first use
		/// </summary>
		/// <returns></returns>
		public static List<IQuantityNode> GetElementList()
		{
			// Lazy creation: the first call builds the list and its copy, and later calls return
			// the same instance.
			if(elementList == null)
			{
				// Order is building, story, room, then element kinds. The two window entries and
				// the two roof entries differ only in the element type passed to them.
				elementList = new List<IQuantityNode>
				{
					new BuildingNode(),
					new StoryQuantityNode(),
					new RoomQuantityNode(),
					new WallQuantityElement(),
					new DoorNode( typeof( BaseDoor ) ),
					new SupportQuantity(),
					new WindowQuantityElement( typeof( BaseWindowConstruction ) ),
					new WindowQuantityElement( typeof( BaseWindow ) ),
					new CeilingNode(),
					new ChimneyNode(),
					new RoofNode( typeof(BaseRoofShape ) ),
					new RoofNode( typeof(BaseRoofShapeEx ) ),
					new StripFoundationQuantity(),
					new FoundationQuantity()
				};
				elementListCopy = new List<IQuantityNode>(elementList) ;  
			}
			return elementList;
		}

		/// <summary>
		/// Shows the help file of the plug-in
		/// </summary>
		private void ShowHelp_Click(IView view, string parentItemCaption )
		{
			// Opens the help file on its table of contents with the main MDI form as owner.
			Help.ShowHelp(Application.MDIForm , helpFilePath, HelpNavigator.TableOfContents );
		}

		private void baseObjHost_Modified( Document sender, BaseObjectEventArgs e )
		{
			// Edits to lines, polygons, texts, grid parts, wooden beams and measure lines return
			// early, so they never refresh the quantity tree.
			if( e.Sender is BaseLine || e.Sender is BasePoly || e.Sender is BaseMultiLines || e.Sender is BText ||
			    e.Sender is BaseGridElement || e.Sender is BaseGridRowElement || e.Sender is BaseGridColumnElement ||
			    e.Sender is BaseWoodenBeam || e.Sender is BMeasureLine )
				return;
	
			// Refreshes only while the dock control's pane is the selected tab, so edits made
			// while another tab is shown do no tree work.
			if(dockWindow.Parent is DockableWindow parent && parent.Owner is UltraDockManager dockManager)
				foreach (DockableControlPane pane in dockManager.ControlPanes)
					if( pane.Control == dockWindow && pane.IsSelectedTab  )
						dockWindow.RefreshTree();
		}
		
		private void OnActiveDocumentChanged( DocumentEventArgs args )
		{
			// The dock control always follows the active document, including a null one if the
			// host passes it.
			dockWindow.Document = args.Document;
		}

		private void OnDocumentCreated( DocumentEventArgs args )
		{
			// Created and loaded documents both get the handler, and OnDocumentClosed removes it
			// again.
			args.Document.DocumentBaseObjectModified += baseObjHost_Modified;
		}

		private void OnDocumentClosed( DocumentEventArgs args )
		{
			// Cleared only when the last document closes; while others stay open,
			// ActiveDocumentChanged supplies the next document.
			if( Application.DocList.Count == 0 ) //so that the dock window releases the document
				dockWindow.Document = null;

			args.Document.DocumentBaseObjectModified -= baseObjHost_Modified;
		}

		private void OnDocumentLoaded( DocumentEventArgs args )
		{
			args.Document.DocumentBaseObjectModified += baseObjHost_Modified;
			// A loaded document already has its views, so OnViewCreated is replayed for each one
			// to hook its context menu.
			foreach( IView view in args.Document.Views )
				OnViewCreated( new ViewEventArgs( view ) );
		}

		private void OnViewCreated( ViewEventArgs args )
		{
			// Only ViewMapGeo maps get the context-menu hook, and OnViewClosed removes it with the
			// same type test.
			if( args.View.ViewMap is ViewMapGeo map )
				map.AddingAdditionalTasks += map_AddingAdditionalTasks;
		}

		private void OnViewClosed( ViewEventArgs args )
		{
			if( args.View.ViewMap is ViewMapGeo map )
				map.AddingAdditionalTasks -= map_AddingAdditionalTasks;
		}
		
		/// <summary>
		/// Calculate all facades for the selected wall or a specified facade of the selected wall at the context menu entry
		/// </summary>
		private static void CalculateFacadeAreas_Click( object sender, EventArgs e )
		{
			// Acts on the first selected object, not on the object the menu was opened on; the
			// count check guards the index, and any other selection does nothing.
			if( Application.ActiveDocument.SelectedObjects.Count > 0 && Application.ActiveDocument.SelectedObjects[ 0 ] is BaseWall)
			{
				CheckForDisregardedOpeningAreas check = new CheckForDisregardedOpeningAreas();
				// The opening-areas dialog must be confirmed before the facade dialog is built.
				if(check.ShowDialog() == DialogResult.OK)
				{
					FacadeProperties childFacade = new FacadeProperties((BaseWall)Application.ActiveDocument.SelectedObjects[ 0 ]);
					// The facade dialog appears only when the facade found at least one wall.
					if( childFacade.Walls.Count > 0 )
						childFacade.ShowDialog();
				}
			}
		}

		private void CreateTradeQuantitiesReport_Click( IView view, string parentItemCaption )
		{
			// With no environment on the active document the handler returns without a message.
			if( AECManager.GetEnvironment( Application.ActiveDocument ) == null )
				return;

			BuildingSelection dialog = new BuildingSelection(false);
			if(dialog.ShowDialog() == DialogResult.OK && ChosenBuildings.Count > 0)
			{
				// Same flow as the wall-and-ceiling handler, differing only in the report type.
				ExportToExcel( QuantitySurveyReportData.ReportType.FloorAreas, PrintSelection, ChosenBuildings);
			}
		}

		private void CreateWallAndCeilingAreasReport_Click( IView view, string parentItemCaption )
		{
			if( AECManager.GetEnvironment( Application.ActiveDocument ) == null )
				return;

			BuildingSelection dialog = new BuildingSelection(false);
			if (dialog.ShowDialog() == DialogResult.OK && ChosenBuildings.Count > 0)
			{
				ExportToExcel( QuantitySurveyReportData.ReportType.WallAndCeilingAreas, PrintSelection, ChosenBuildings );
			}
		}

		/// <summary>
		/// Collects exterior facades of the chosen buildings after two confirmations: the building
		/// selection and the opening-areas dialog.
		/// </summary>
		private void CreateFacadeAreasReport_Click( IView view, string parentItemCaption )
		{
			BEnvironment baseEnvironment = AECManager.GetEnvironment( Application.ActiveDocument );
			if( baseEnvironment == null )
				return;

			BuildingSelection dialog = new BuildingSelection( true );

			// Stops when the building dialog is cancelled or no building was chosen.
			if (dialog.ShowDialog() != DialogResult.OK || ChosenBuildings.Count <= 0)
				return;

			CheckForDisregardedOpeningAreas check = new CheckForDisregardedOpeningAreas();

			if(check.ShowDialog() == DialogResult.OK)
				ExportFacadesToExcel( GetFacades( baseEnvironment ) );
		}

		private void CreateRoofAreasReport_Click(IView view, string parentItemCaption)
		{
			if (AECManager.GetEnvironment(Application.ActiveDocument) == null)
				return;

			BuildingSelection dialog = new BuildingSelection(true);

			if(dialog.ShowDialog() == DialogResult.OK && ChosenBuildings.Count > 0)
			{
				// One collection is added per chosen building, even one with no matching roofs, so
				// the list is non-empty whenever a building was chosen.
				List<RoofInformationItemCollection> roofInformationItemCollectionList = new List<RoofInformationItemCollection>();
				foreach (string building in ChosenBuildings)
				{
					RoofInformationItemCollection roofInformationItemCollection = new RoofInformationItemCollection(building);
					// Each building repeats all three whole-document searches; with 2 chosen
					// buildings that is six searches.
					IEnumerable<BaseRoofShape> roofShapes =
						Application.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>( false );
					foreach (BaseRoofShape roofShape in roofShapes)
					{
						// This is an exact name match: for example, a roof in building "A" does not
						// match the selected name "Block A".
						if (building == roofShape.ParentStory.Building.Props.ObjectName)
						{
							RoofInformationItem roofInformationItem = new RoofInformationItem(roofShape);
							roofInformationItemCollection.RoofInformationItems.Add(roofInformationItem);
						}
					}

					IEnumerable<BaseRoofShapeEx> roofShapesEx =
						Application.ActiveDocument.FindBaseObjectsByType<BaseRoofShapeEx>( false );
					foreach (BaseRoofShapeEx roofShape in roofShapesEx)
					{
						// Same exact building-name match as for plain roof shapes.
						if (building == roofShape.ParentStory.Building.Props.ObjectName)
						{
							RoofInformationItem roofInformationItem = new RoofInformationItem(roofShape);
							roofInformationItemCollection.RoofInformationItems.Add(roofInformationItem);
						}
					}

					IEnumerable<BaseDormerShape> dormerShapes =
						Application.ActiveDocument.FindBaseObjectsByType<BaseDormerShape>( false );
					foreach (BaseDormerShape dormerShape in dormerShapes)
					{
						// Dormers use the same match and end up in the same collection as the
						// roofs.
						if (building == dormerShape.ParentStory.Building.Props.ObjectName)
						{
							RoofInformationItem roofInformationItem = new RoofInformationItem(dormerShape);
							roofInformationItemCollection.RoofInformationItems.Add(roofInformationItem);
						}
					}

					roofInformationItemCollectionList.Add(roofInformationItemCollection);
				}

				if(roofInformationItemCollectionList.Any())
					ExportRoofsToExcel(roofInformationItemCollectionList);
			}
		}

		/// <summary>
		/// Returns as collection of FacadeInfos which contains building names and the FacadeWallInfoCollection of all
		/// exterior facades. If a chosenBuilding contains multiple facades or complex wall objects they will be summed up
		/// and set to together in the reference of the blockBuildingName string.
		/// </summary>
		/// <param name="baseEnvironment"></param>
		/// <returns></returns>
		private static List<BuildingFacadesCollectionItem> GetFacades(BEnvironment baseEnvironment)
		{
			// For each chosen building: find the building by name, collect its exterior walls,
			// group them into facades, and render a bitmap for each facade that has walls.
			List< BuildingFacadesCollectionItem > facadeInfoList = new List<BuildingFacadesCollectionItem>();
			foreach (string building in ChosenBuildings)
			{
				string chosenBuilding = building;
				// First throws if no building has exactly this name, unlike the roof report, which
				// skips names without a match.
				BBuilding targetBuilding = baseEnvironment.Buildings.OfType<BBuilding>().First(b => b.Props.ObjectName == chosenBuilding);
				List<BaseWall> exteriorWallCollection = GetExteriorFacadeLines( baseEnvironment, targetBuilding );
				List<FacadeWallInfoCollection> exteriorFacadeInfoList = new List<FacadeWallInfoCollection>();
				// Reset for each building, so repeats are filtered only within one building.
				// Example: walls A, B, C where the facade started at A takes A and B; B is then
				// skipped and C starts the next facade.
				List<Guid> wallGuidList = new List<Guid>();
				foreach( BaseWall baseWall in exteriorWallCollection)
				{
					if( !wallGuidList.Contains( baseWall.ObjectGuid ) )
					{
						FacadeProperties nextFacade = new FacadeProperties( baseWall );
						// Taken walls are recorded before the wall count is checked, so walls
						// claimed by a facade with no walls are still skipped later.
						wallGuidList.AddRange( nextFacade.WallsAlreadyTaken );
						if( nextFacade.Walls.Count > 0 )
						{
							// The bitmap is set before the info is added, so every listed facade
							// carries its picture.
							nextFacade.FacadeWallInfos.FacadeBitmap = GetFacadeBitmap( nextFacade );
							exteriorFacadeInfoList.Add( nextFacade.FacadeWallInfos );
						}
					}
				}
				BuildingFacadesCollectionItem facadeInfo = new BuildingFacadesCollectionItem( chosenBuilding, exteriorFacadeInfoList );

				facadeInfoList.Add( facadeInfo );
			}

			return facadeInfoList;
		}

		private static List<BaseWall> GetExteriorFacadeLines( BEnvironment baseEnvironment, BBuilding building )
		{
			// A wall counts as exterior when at least one of its sides has segments and lies
			// outside.
			List<BaseWall> exteriorWallCollection = new List<BaseWall>();
			foreach( BStory target in building.Stories )
			{
				// The search scope is the given story; should a wall still appear more than once
				// in the result, the guid check in GetFacades filters out the repeats.
				BaseObjectCollList wallCol = baseEnvironment.GetObjects( ObjectSearchScope.BaseStoryAndLessStories, target, typeof( BaseWall ) );
				// Stories without walls are skipped.
				if( wallCol.Count <= 0 )
					continue;

				foreach( BaseWall next in wallCol.OfType<BaseWall>() )
				{
					// FirstOrDefault compared with null acts as an any-match test over the wall
					// sides.
					if( next.WallSides.OfType<WallSide>().FirstOrDefault( ws => ws.Segments.Count > 0 && ws.IsOutside() ) != null )
						exteriorWallCollection.Add( next );
				}
			}

			return exteriorWallCollection;
		}

		private static Bitmap GetFacadeBitmap( FacadeProperties facadeProperties )
		{
			// Renders the facade into a hidden 480 by 480 front view form, copies its client area
			// into a new bitmap and disposes the form; the caller owns the bitmap.
			FrontViewForm frontView = new FrontViewForm();
			DefaultFrontViewObject imageZipItem = new DefaultFrontViewObject( null );
			imageZipItem.DisplayList = facadeProperties.GetDisplayList();
			frontView.Size = new Size( 480, 480 );
			frontView.Insert( new BaseList<IFrontViewRepresentable>() { imageZipItem }, true );
			Bitmap resultBitmap = new Bitmap( 480, 480 );
			frontView.DrawToBitmap( resultBitmap, frontView.ClientRectangle);
			frontView.Dispose();
			return resultBitmap;
		}

		private static void ExportToExcel( QuantitySurveyReportData.ReportType reportType, PrintSelection printSelection,
			List<string> chosenBuildings )
		{
			//Creates Export for all buildings
			QuantitySurveyReportData reportData = new QuantitySurveyReportData( reportType
, printSelection )
			{
				QuantitySurveyList = new QuantityBuilder( chosenBuildings ).BuildingQuantityInfoList,
				PrintDoc = true
			};

			// The writer is created before the dialog, and writing happens only when the dialog
			// returns OK.
			QuantitySurveyListReportWriter repWriter = new QuantitySurveyListReportWriter( reportData, true );
			if (reportData.ShowDialog() == DialogResult.OK)
				repWriter.Write( ExportMode.Printformat);
		}

		/// <summary>
		/// Same pattern as ExportToExcel, using the facade report data and writer.
		/// </summary>
		private static void ExportFacadesToExcel( List< BuildingFacadesCollectionItem > facadeProperties )
		{
			//Creates Export for all Facades

			QuantitySurveyReportDataFacades reportData = new QuantitySurveyReportDataFacades( facadeProperties )
			{
				PrintDoc = true
			};
			QuantitySurveyReportWriterFacades repWriter = new QuantitySurveyReportWriterFacades( reportData, true );

			if (reportData.ShowDialog() == DialogResult.OK)
				repWriter.Write( ExportMode.Printformat);
		}

		/// <summary>
		/// Same pattern again for the roof collections built per building.
		/// </summary>
		private static void ExportRoofsToExcel(List<RoofInformationItemCollection> roofInformationItemCollectionList)
		{
			//Creates Export for all buildings
			QuantitySurveyReportDataRoofs data = new QuantitySurveyReportDataRoofs(roofInformationItemCollectionList)
			{
				PrintDoc = true
			};
			QuantitySurveyReportWriterRoofs repWriter = new QuantitySurveyReportWriterRoofs(data, true);
			if(data.ShowDialog() == DialogResult.OK)
				repWriter.Write(ExportMode.Printformat);
		}
		#endregion

		#region DockWindow

		/// <summary>
		/// Adds the facade entry only when the menu is opened on a wall; the click handler then
		/// reads the current selection.
		/// </summary>
		private void map_AddingAdditionalTasks( BaseObject sender, ContextMenuStrip contextMenuStrip )
		{
			if (sender is BaseWall )
			{
				ViewMapGeo.ContextMenuAddItem(contextMenuStrip, Resources.Strings.strCalculateFacadeAreas ,
					CalculateFacadeAreas_Click );
			}
		}
		#endregion
	}
}
