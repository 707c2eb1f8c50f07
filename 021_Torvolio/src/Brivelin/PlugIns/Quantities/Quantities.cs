/*
 * Hooks a quantities viewer into the host application and adds room-book export and help menu
 * entries. Initialize checks the host, loads the shared default visualizer properties, subscribes
 * to document and object events, registers the viewer as a toolbox tab and adds the menu entries.
 * After that, the event handlers keep the viewer pointed at the active document and refresh its
 * model tree when model nodes are inserted or removed. The export handlers reuse or create
 * per-document export data, show its dialog and write a report on OK. The licensing members pass
 * trial and key-file checks to the SevLock helper classes under a fixed application ID.
 */
using System;
using System.Reflection;
using System.Windows.Forms;

using Infragistics.Win.UltraWinTree;

using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Licensing;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Collections;

using Torvolio.PrilaZo.Win32;

using Torvolio.PlugIns.Quantities.Export;


namespace Torvolio.PlugIns.Quantities
{
	// Interface class of the plugin
	//------------------------------
	/// <summary>
	/// Plugin for displaying quantities of building models (e.g. sum of areas of rooms) .
	/// </summary>
	public class Quantities : ILicenseComponent, IPlugIn
	{
		#region Member variables

		private readonly String m_Name = ResourceHelper.GetString("PlugInName");
		private readonly String m_Description = ResourceHelper.GetString("PlugInDescription");
		private readonly String m_Author = ResourceHelper.GetString("PlugInAuthor");
		/// <summary>
		/// Read from the executing assembly, so it reports this plugin assembly's version metadata.
		/// </summary>
		private readonly String m_Version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

		/// <summary>
		/// Stays null when the host finds no help file, and then no help menu entry is added.
		/// </summary>
		private String m_HelpFilePath = null;

		//License check
		private const string m_AppID = "CACAD|Quantities";
		/// <summary>
		/// Passed with the application ID to every SevLock initialization; TrialDaysLeft subtracts
		/// the days used from it, e.g. 5 - 2 = 3.
		/// </summary>
		private const int TRIAL_DAYS = 5;

		#endregion

		/// <summary>
		/// Created in Initialize; every handler below dereferences it, so they depend on Initialize
		/// having run.
		/// </summary>
		private QuantitiesViewer m_Viewer = null;

		/// <summary>
		/// Static so the viewer can reach it through DefaultVisualizerProperties; it is null until
		/// Initialize, and afterwards it is the fallback for documents without a visualizer and the
		/// seed for new ones.
		/// </summary>
		private static QuantitiesVisualizerProperties s_DefaultProps = null;
		public static QuantitiesVisualizerProperties DefaultVisualizerProperties { get { return s_DefaultProps; } }

		public Quantities()
		{
		}

		#region IPlugIn members

		public void Initialize(IPlugInHost plugInHost)
		{
			// Check if the host is CADconnect
			if(!CyCore.Application.AppGuid.Equals(new Guid("{493B11AA-E1D5-44f4-848E-635A962CA9A1}")))
			{
				// Thrown before any event subscription or menu registration, so a rejected host is
				// left without handlers or entries.
				throw new InvalidHostAppException();
			}

			// The defaults are set up before the viewer exists, because the viewer falls back to
			// them whenever a document has no visualizer of its own.
			s_DefaultProps = new QuantitiesVisualizerProperties();
			s_DefaultProps.ReadDefaults(new CyDialogDefaultsEventArgs(s_DefaultProps, false));
			s_DefaultProps.UpdateDissectionSettings();

			CyCore.Application.DocManager.ActiveDocumentChanged += new DocumentEventHandler(OnActiveDocumentChanged);
			CyCore.Application.DocManager.DocumentClosed += new DocumentEventHandler(OnDocumentClosed);
			// These events are subscribed on the Document type, so they fire for every document;
			// the handlers filter by the viewer's document.
			CyCore.Document.InsertedObjects += new Document.InsertObjectsEventHandler(OnInsertedObjects);
			CyCore.Document.RemovedObjects += new Document.RemoveObjectsEventHandler(OnRemovedObjects);

			m_Viewer = new QuantitiesViewer();
			ToolboxItemData tabData = new ToolboxItemData(m_Viewer, ResourceHelper.GetString("strTabName"), ResourceHelper.LoadBitmap("imgTab"));
			CyCore.Application.MDIParent.AddToolboxItem(tabData);

			PlugInMenuEntry roomBookEntryWoflV = new PlugInMenuEntry(this, ResourceHelper.GetString("strRoomBookWoFlV"), MenuCategories.Project_Tools, SubMenuCategories.Project_Reports, new MenuEntryEventHandler(ExportRoomBookWoflV));
			plugInHost.MenuAddEntry(roomBookEntryWoflV);

			PlugInMenuEntry roomBookEntryDIN277 = new PlugInMenuEntry(this, ResourceHelper.GetString("strRoomBookDIN277"), MenuCategories.Project_Tools, SubMenuCategories.Project_Reports, new MenuEntryEventHandler(ExportRoomBookDIN277));
			plugInHost.MenuAddEntry(roomBookEntryDIN277);

			m_HelpFilePath = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
			// The help entry is added only when the host returned a help file path.
			if (m_HelpFilePath != null)
			{
				PlugInMenuEntry menuEntryHelp = new PlugInMenuEntry(this, ResourceHelper.GetString("PlugInName"), MenuCategories.User_Plugins, SubMenuCategories.User_Pulgins, new MenuEntryEventHandler(this.MenuHelpHandler));
				plugInHost.MenuAddEntry(menuEntryHelp);
			}

			// Lets apartment property dialogs receive an extra page through OnAddedDialogPages.
			BaseProperties.AddedDialogPages += new AddDialogPagesEventHandler(OnAddedDialogPages);
		}

		public void Dispose()
		{
		}

		#endregion

		public String Description
		{
			get { return m_Description; }
		}
		/// <summary>
		/// Who made plugin?
		/// </summary>
		public String Author
		{
			get { return m_Author; }
		}
		/// <summary>
		/// Name of Plugin
		/// </summary>
		public String Name
		{
			get { return m_Name; }
		}
		/// <summary>
		/// Version of Plugin.
		/// </summary>
		public String Version
		{
		    get { return m_Version; }
		}



		/// <summary>
		///  Returns the application ID.
		/// </summary>
		public String ApplicationID
		{
			get
			{

				return m_AppID;
			}
		}

		/// <summary>
		/// True if at least one license is available.
		/// </summary>
		public bool IsLicensed
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Returns the number of trial-days left or 0 if expired.
		/// </summary>
		public Int32 TrialDaysLeft
		{
			get
			{
				SevLockHelper.InitializeAccess(m_AppID, TRIAL_DAYS);
				return (TRIAL_DAYS - SevLockApi.DaysUsed());
			}
		}

		/// <summary>
		/// True if TrialDaysLeft returns 0.
		/// </summary>
		public bool TrialExpired
		{
			get
			{
				SevLockHelper.InitializeAccess(m_AppID, TRIAL_DAYS);
				return (SevLockApi.HasExpired() != 0);
			}
		}

		/// <summary>
		/// Reads the license file specified by path.
		/// </summary>
		/// <param name="path">Path of the license file.</param>
		public Int32 ReadLicenseFile(string path)
		{
			if (!System.IO.File.Exists(path))
				return 9; //SUG_PATH

			SevLockHelper.InitializeAccess(m_AppID, TRIAL_DAYS);
			// Otherwise the library is initialized for this application ID and the key file's
			// result code is returned unchanged.
			return SevLockApi.ReadKeyFile(path, 0);
		}

		#region Event handlers

		/// <summary>
		/// Called when ActiveDocument is changed.
		/// </summary>
		private void OnActiveDocumentChanged(DocumentEventArgs e)
		{
			m_Viewer.Document = e.Document;
		}

		private void OnDocumentClosed(DocumentEventArgs e)
		{
			// Closing one of several documents leaves the viewer alone, since
			// OnActiveDocumentChanged repoints it; only the last close clears it.
			if (CyCore.Application.DocList.Count == 0)
			{
				m_Viewer.Document = null;
			}
		}

		private void OnInsertedObjects(object sender, InsertObjectsEventArgs e)
		{
			// Changes in documents other than the one the viewer shows are ignored.
			if (Object.ReferenceEquals(m_Viewer.Document, e.Document))
			{
				foreach (IBaseObject curObj in e.Objects)
				{
					if (curObj is AECModelNode)
					{
						m_Viewer.OnAECModelChanged();
						// Stops at the first model node, so a batch with many nodes refreshes the
						// tree only once.
						break;
					}
				}
			}
		}

		private void OnRemovedObjects(Document sender, RemoveObjectsEventArgs e)
		{
			// Mirrors OnInsertedObjects for removals: one tree refresh per batch that touches a
			// model node of the viewed document.
			if (Object.ReferenceEquals(m_Viewer.Document, e.Document))
			{
				foreach (IBaseObject curObj in e.Objects)
				{
					if (curObj is AECModelNode)
					{
						m_Viewer.OnAECModelChanged();
						break;
					}
				}
			}
		}

		/// <summary>
		/// Reuses the export data stored in the active document or creates it, shows its dialog and
		/// writes the report only on OK.
		/// </summary>
		private static void ExportRoomBookWoflV(IView sender, string key)
		{
			RoomBookWoFlVExportData exportData = null;
			bool isNew = false;

			if (CyCore.Application.ActiveDocument != null)
			{
				exportData = CyCore.Application.ActiveDocument.DataObjects.GetTypedObject(typeof(RoomBookWoFlVExportData)) as RoomBookWoFlVExportData;
			}

			if (exportData == null)
			{
				// Marks data added during this call, so that a cancelled dialog can take it back
				// out.
				isNew = true;
				exportData = new RoomBookWoFlVExportData();

				// New export data starts with the GUID of every room in every story of every
				// building.
				BEnvironment environment = AECManager.GetEnvironment(sender.Document);
				foreach (BBuilding building in environment.Buildings)
				{
					foreach (BStory story in building.Stories)
					{
						foreach (BRoom room in story.Rooms)
						{
							exportData.RoomGuids.Add(room.ObjectGuid);
						}
					}
				}

				CyCore.Application.ActiveDocument.DataObjects.Add(exportData);
			}

			RoomBookDIN277Report exporter = new RoomBookDIN277Report(exportData, true);
			// The flag is true only while the dialog runs and is cleared afterwards whatever the
			// result.
			exportData.ShowDialog = true;
			if (((CyDialogData)exportData).ShowDialog() == DialogResult.OK)
			{
				exporter.Write();
			}
			else if (isNew)
			{
				// Only newly created data is removed on cancel; data already stored in the
				// document stays.
				CyCore.Application.ActiveDocument.DataObjects.Remove(exportData);
			}
			exportData.ShowDialog = false;
		}

		/// <summary>
		/// Same flow as ExportRoomBookWoflV, but for the DIN277 export data type.
		/// </summary>
		private static void ExportRoomBookDIN277(IView sender, string key)
		{
			RoomBookDIN277ExportData exportData = null;
			bool isNew = false;

			if (CyCore.Application.ActiveDocument != null)
			{
				exportData = CyCore.Application.ActiveDocument.DataObjects.GetTypedObject(typeof(RoomBookDIN277ExportData)) as RoomBookDIN277ExportData;
			}

			if (exportData == null)
			{
				exportData = new RoomBookDIN277ExportData();

				BEnvironment environment = AECManager.GetEnvironment(sender.Document);
				foreach (BBuilding building in environment.Buildings)
				{
					foreach (BStory story in building.Stories)
					{
						foreach (BRoom room in story.Rooms)
						{
							exportData.RoomGuids.Add(room.ObjectGuid);
						}
					}
				}

				CyCore.Application.ActiveDocument.DataObjects.Add(exportData);
				isNew = true;
			}

			exportData.ShowDialog = true;
			RoomBookDIN277Report exporter = new RoomBookDIN277Report(exportData, true);
			if (((CyDialogData)exportData).ShowDialog() == DialogResult.OK)
			{
				exporter.Write();
			}
			else if (isNew)
			{
				CyCore.Application.ActiveDocument.DataObjects.Remove(exportData);
			}
			exportData.ShowDialog = false;
		}

		private void MenuHelpHandler(IView sender, string key)
		{
			// Opens the help file at its table of contents, owned by the main MDI form.
			Help.ShowHelp(CyCore.Application.MDIForm, m_HelpFilePath, HelpNavigator.TableOfContents);
		}

		private static void OnAddedDialogPages(object sender, AddDialogPagesEventArgs e)
		{
			// Only apartment property dialogs get the extra page; senders of other types are
			// ignored.
			ApartmentProperties dataObject = sender as ApartmentProperties;

			if (dataObject != null)
			{
				BApartment parent = dataObject.Parent as BApartment;
				if (parent != null)
				{
					ApartmentWoflVProperties props = parent.Properties.GetTypedObject(typeof(ApartmentWoflVProperties)) as ApartmentWoflVProperties;
					// An apartment without these properties gets a new object attached, so the
					// page always has data to bind to.
					if (props == null)
					{
						props = new ApartmentWoflVProperties();
						parent.Properties.Add(props);
					}

					ApartmentWoflVPropertiesPage curPage = new ApartmentWoflVPropertiesPage();
					curPage.ListImage = ResourceHelper.LoadBitmap("imgVisualizerPage32");
					curPage.TreeImage = ResourceHelper.LoadBitmap("imgVisualizerPage16");
					curPage.SetDataReference(props);
					// The page is nested under the parent page when there is one, otherwise added
					// at the top level of the container.
					if (e.ParentPageNode != null)
					{
						e.ParentPageNode.PageNodes.Add(curPage);
					}
					else
					{
						e.PageContainer.PageNodes.Add(curPage);
					}
					curPage.FinishedDialogPage += new CyFinishDialogEventHandler(OnFinishedDialogPages);
				}
			}
		}

		private static void OnFinishedDialogPages(object sender, CyFinishDialogEventArgs e)
		{
			ApartmentWoflVProperties props = e.Data as ApartmentWoflVProperties;
			// Properties still flagged new when their page finishes are detached from the
			// apartment again.
			if (props != null && props.IsNew)
			{
				BApartment parent = props.Parent as BApartment;
				if (parent != null)
				{
					parent.Properties.Remove(props);
				}
			}
		}
		#endregion
	}
}
