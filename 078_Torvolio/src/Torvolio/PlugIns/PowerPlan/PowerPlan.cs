using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PlugIns.PowerPlan.Export;
using Torvolio.PlugIns.PowerPlan.Properties;
using PowerPlacement;

namespace Torvolio.PlugIns.PowerPlan
{
	public class PowerPlan : IPlugIn
	{
		public PowerPlan()
		{
			imageList.TransparentColor = System.Drawing.Color.Transparent;
			// The image indices are stored in static fields and are reassigned here from the
			// cleared list.
			imageList.Images.Clear();
			iFlash = imageList.Images.Add(Resources.imgFlash16, imageList.TransparentColor);
			iPowerOutlet = imageList.Images.Add(Resources.imgPowerOutlet16, imageList.TransparentColor);
			iSettings = imageList.Images.Add(Resources.imgSettings16, imageList.TransparentColor);
		}

		public void Initialize(IPlugInHost plugInHost)
		{
			pathPowerSymbols = Path.Combine(GlobalConfig.CatalogPath, @"Graphics2D\Elektro");
			pathPowerSymbols = Path.Combine(pathPowerSymbols, System.Windows.Forms.Application.CurrentCulture.Name);
			RibbonTabData ribbon = new RibbonTabData("RibbonWizards", imageList);
			LoadItems();
			InitConfigData(false);
			ribbon.RibbonText = Resources.strWizards;
			RibbonGroupData ribbonGroup = new RibbonGroupData(Resources.strPlugInName);
			ribbonGroup.GroupText = Resources.strPlugInName;
			ribbon.Groups.Add(ribbonGroup);
			CategoryToolsData catTools = new CategoryToolsData(new Guid(Resources.guidElectricalEditor));
			catTools.CategoryPlugIn = this;
			catTools.CategoryAndToolsImageList = imageList;
			catTools.CategoryImageIndex = iFlash;
			catTools.CategoryName = Resources.strCategoryName;
			catTools.CategoryToolTipText = catTools.CategoryName;
			catTools.CategoryTools = new ToolsDataList();
			ToolsData toolPowerWizard = new ToolsData(new Guid(Resources.guidElectricalWizard));
			toolPowerWizard.ToolName = Resources.strEquipRooms;
			toolPowerWizard.ToolType = ToolsData.TypeOfTool.Tool;
			toolPowerWizard.ToolImageIndex = iPowerOutlet;
			toolPowerWizard.ToolTipText = toolPowerWizard.ToolName;
			toolPowerWizard.SubOrHowTools = new ToolsDataList();
			toolPowerWizard.ToolClickHandler += new ToolClickEventHandler(ToolPowerWizard_Click);
			catTools.CategoryTools.Add(toolPowerWizard);
			ribbonGroup.ToolsDataList.Add(toolPowerWizard);
			ToolsData toolGlobalSettings = new ToolsData(new Guid(Resources.guidSettingsDialog));
			toolGlobalSettings.ToolName = Resources.strSettings;
			toolGlobalSettings.ToolType = ToolsData.TypeOfTool.Tool;
			toolGlobalSettings.ToolImageIndex = iSettings;
			toolGlobalSettings.ToolTipText = toolGlobalSettings.ToolName;
			toolGlobalSettings.SubOrHowTools = new ToolsDataList();
			toolGlobalSettings.ToolClickHandler += new ToolClickEventHandler(ToolGlobalSettings_Click);
			catTools.CategoryTools.Add(toolGlobalSettings);
			ribbonGroup.ToolsDataList.Add(toolGlobalSettings);
			plugInHost.CategoryAddTools(catTools, ApplicationRibbonTabs.None, "");
			plugInHost.AddRibbonTabWithGroupsAndTools(ribbon);
			string categoryName = Resources.strCategoryName;
			// An existing category with the same name is reused, so the power symbols join it
			// instead of creating a second one.
			BaseObjectCategory powerCategory = CyCore.Application.Categories.FindCategoryByName(categoryName, false) ?? new BaseObjectCategory(null, categoryName, true, true, true);
			plugInHost.RegisterBaseObjectType(powerCategory, typeof(PowerSymbol), Resources.strPowerSymbolPlural, true);
			plugInHost.RegisterBasePropertiesObject(new PowerSymbolProperties(typeof(PowerSymbol), 0, 0.3, 0.3));
			plugInHost.RegisterBasePropertiesObject(new RoomPowerEquipmentProperties(typeof(BRoom), 0));
			PlugInMenuEntry menuEntry = new PlugInMenuEntry(this, Resources.strPlugInName, MenuCategories.Tools, SubMenuCategories.BuildingPlanning, new MenuEntryEventHandler(ToolPowerWizard_Menu), -1, null);
			plugInHost.MenuAddEntry(menuEntry);
			// Register the tool that should be used for power symbols
			IFileTypeCategory fileCategory = IOManager.IOCategories[AECCategoryType.InteriorObjects];
			// The special placement tool is registered only if the interior objects category
			// exists.
			if (fileCategory != null)
				ToolPlaceObject.SpecializedToolTypes[fileCategory] = typeof(PowerSymbolPlaceTool);
		}

		public void Dispose()
		{
		}

		public string Description => strDescription;

		public string Author => strAuthor;

		public string Name => strName;

		public string Version => strVersion;

		private readonly string strName = Resources.strPlugInName;
		private readonly string strDescription = Resources.strPlugInDescription;
		private readonly string strAuthor = Resources.strPlugInAuthor;
		private readonly string strVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
		private static int iFlash, iPowerOutlet, iSettings;
		string pathPowerSymbols;
		private static readonly ImageList imageList = new ImageList();
		public static List<PowerItemInfo> PowerItemList = new List<PowerItemInfo>();
		/// <summary>
		/// list of all existing power types
		/// </summary>
		internal static List<PowerEquipmentType> equipmentTypes = new List<PowerEquipmentType>();
		internal static string graphicsPath = Path.Combine(@"Graphics2D\Elektro", System.Windows.Forms.Application.CurrentCulture.Name);
		internal static string objectsPath = Path.Combine(@"Objects\Innenraum\Elektro", System.Windows.Forms.Application.CurrentCulture.Name);

		/// <summary>
		/// searches the object catalog for the ini files of the power symbols and
		/// loads the values of each symbol
		/// </summary>
		private void LoadItems()
		{
			// The list is rebuilt from scratch, so loading again does not duplicate items.
			PowerItemList.Clear();
			string objCatalog = Path.Combine(GlobalConfig.AppCulturePath, "PowerItems.xml");
			if (File.Exists(objCatalog))
			{
				FileStream inputFile = new FileStream(objCatalog, FileMode.Open, FileAccess.Read, FileShare.Read);
				XmlDocument xDoc = new XmlDocument();

				// Load the document from the file. 
				xDoc.Load(inputFile);
				if (xDoc.HasChildNodes)
				{
					XmlNodeList xmlNodes = xDoc.ChildNodes;
					for (int i = 0; i < xmlNodes.Count; i++)
					{
						XmlNode topNode = xDoc.ChildNodes[i];
						// Only the first child of each top-level node is checked for being
						// "Category". Its children are the items.
						if (topNode.HasChildNodes && topNode.ChildNodes[0].Name == "Category")
						{
							XmlNode categoryNode = topNode.ChildNodes[0];
							if (categoryNode.HasChildNodes)
							{
								XmlNodeList itemNodes = categoryNode.ChildNodes;
								for (int j = 0; j < itemNodes.Count; j++)
								{
									PowerItemInfo pwI = new PowerItemInfo();
									pwI.Country = System.Windows.Forms.Application.CurrentCulture.Name;
									// Attributes are read by position, not by name: name, file,
									// description, then the 3D object. A node without attributes
									// still adds an entry that has only Country set.
									if (itemNodes[j].Attributes?.Count > 0)
									{
										pwI.Name = itemNodes[j].Attributes[0].Value;
										if (itemNodes[j].Attributes.Count > 1)
											pwI.File = itemNodes[j].Attributes[1].Value;
										if (itemNodes[j].Attributes.Count > 2)
											pwI.Description = itemNodes[j].Attributes[2].Value;
										if (itemNodes[j].Attributes.Count > 3)
											pwI.Object3D = itemNodes[j].Attributes[3].Value;
									}
									PowerItemList.Add(pwI);
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// searches the goal catalog for the ini file of the power plans and
		/// loads the values of each power plan
		/// </summary>
		/// <param name="forUser">Do the configuration for the user data folder</param>
		private static void InitConfigData(bool forUser)
		{
			// Global types are read only during the first initialisation. A reload for the user
			// (forUser) only touches the user file.
			if (!forUser)
			{
				// add all types from the global config
				string pathGoalMan = Path.Combine(GlobalConfig.AppCulturePath, "PowerPlan.xml");
				if (File.Exists(pathGoalMan))
				{
					new XmlDocument();
					CyConfig configGoalMan = new CyConfig(pathGoalMan);
					foreach (CyConfigOption configOption in configGoalMan.Categories["Types"].Options)
					{
						PowerEquipmentType equipmentType = new PowerEquipmentType(configOption.ItemName.ToString(), configOption.Value as string);
						equipmentTypes.Add(equipmentType);
					}
					// get the rooms from the global config
					for (int i = 1; i < configGoalMan.Categories.Count; i++)
					{
						CyConfigCategory configCategory = configGoalMan.Categories[i];
						CyConfigOption optionRoomName = configCategory.Options["Name"];
						// Every global room is added to every type, each loaded with that type's
						// values.
						foreach (PowerEquipmentType equipmentType in equipmentTypes)
						{
							RoomPowerEquipment roomEquipment = new RoomPowerEquipment(optionRoomName != null ? optionRoomName.Value.ToString() : configCategory.ItemName,
								configCategory.ItemName, equipmentType.Description);
							roomEquipment.LoadFromConfig(configCategory, equipmentType.Name);
							equipmentType.Rooms.Add(roomEquipment);
						}
					}
				}
				// the last type is for the values of the user own types
				PowerEquipmentType userType = new PowerEquipmentType("User", Resources.strUser);
				// if we have no EquipmentTypes yet, the '_User'-type will be the only type
				if (equipmentTypes.Count > 0) // no user defined type yet
					userType.IsEmpty = true; // don't write '_Unser' until the user made changes
			}
			// Before the user file is read again, the existing "UserType" entry is removed so it
			// is not listed twice.
			if (forUser) // delete all local entries from EquipmentsTypes
			{
				PowerEquipmentType userType = equipmentTypes.Find(t => t.Name == "UserType");
				if (userType != null)
					equipmentTypes.Remove(userType);
			}
			// add all types from the user config 
			string pathUserGoalMan = Path.Combine(GlobalConfig.GetLocalStoragePath(CyConfigStorageType.User, true), "PowerPlan.xml");
			if (File.Exists(pathUserGoalMan))
			{
				CyConfig configGoalMan = new CyConfig(pathUserGoalMan);
				PowerEquipmentType newType = null;
				// Only the last type read from the user file receives the rooms below.
				// equipmentTypes[Count - 1] is that same newType.
				foreach (CyConfigOption configOption in configGoalMan.Categories["Types"].Options)
				{
					newType = new PowerEquipmentType(configOption.ItemName.ToString(), configOption.Value as string);
					equipmentTypes.Add(newType);
				}
				// newType stays null when the user file has no types, and then its rooms are
				// skipped.
				if (newType != null)
				{
					for (int i = 1; i < configGoalMan.Categories.Count; i++)
					{
						CyConfigCategory configCategory = configGoalMan.Categories[i];
						CyConfigOption optionRoomName = configCategory.Options["Name"];
						RoomPowerEquipment roomEquipment = new RoomPowerEquipment(optionRoomName != null ? optionRoomName.Value.ToString() : configCategory.ItemName,
							configCategory.ItemName, newType.Description);
						roomEquipment.LoadFromConfig(configCategory, newType.Name);
						equipmentTypes[equipmentTypes.Count - 1].Rooms.Add(roomEquipment);
					}
				}
			}
		}

		internal static void SaveEquipmentTypes(List<RoomPowerEquipment> roomsEquipments, RoomPowerEquipment roomEquipment)
		{
			// all user data get saved in file 'PowerPlan.xml' in the user AppData folder
			string path = Path.Combine(GlobalConfig.GetLocalStoragePath(CyConfigStorageType.User, true), "PowerPlan.xml");
			new XmlDocument();
			CyConfig config;
			if (File.Exists(path))
				config = new CyConfig(path);
			else
			{
				// A new user file starts with the "UserType" entry under "Types", so
				// InitConfigData can find a type to attach the rooms to.
				config = new CyConfig(Path.GetFileNameWithoutExtension(path), true, CyConfigStorageType.User);
				config.Categories["Types", true].Options["UserType", true].Value = Resources.strUser;
			}

			// save the values from roomsEquipments TO the Storage config, which ever Type we got
			foreach (RoomPowerEquipment tmpRoomEquipment in roomsEquipments)
			{
				// A room missing from the file gets a new category written from its own values. A
				// room already in the file is rewritten only if it is the edited room.
				CyConfigCategory category = config.Categories[tmpRoomEquipment.RoomKey, false];
				if (category == null)
					category = config.Categories[tmpRoomEquipment.RoomKey, true];
				else if (tmpRoomEquipment.RoomKey != roomEquipment.RoomKey)
					continue;
				// For the edited room the values of roomEquipment are written, for the others the
				// entry itself.
				RoomPowerEquipment from = tmpRoomEquipment.RoomKey != roomEquipment.RoomKey ? tmpRoomEquipment : roomEquipment;
				// Without a RoomKey, the key is taken from the room with the same name in the
				// first equipment type. That relies on at least one type existing.
				if (from.RoomKey == null)
				{
					RoomPowerEquipment tmpRoomEqui = equipmentTypes[0].Rooms.Find(r => r.RoomName == tmpRoomEquipment.RoomName);
					from.RoomKey = tmpRoomEqui.RoomKey;
				}
				from.SaveToConfig(category, "UserType");
			}
			// get the userType and save the type
			PowerEquipmentType userType = equipmentTypes.Find(t => t.Name == "UserType");
			config.PersistChanges();

			// since the config was persisted, the type is no longer empty
			if (equipmentTypes.Find(t => t.Name == "UserType") == null)
				InitConfigData(true);
		}

		/// <summary>
		/// Copy currently selected power symbol attributes to all other power symbols
		/// </summary>
		/// <param name="source"></param>
		public static void CopyPowerSymbolProps(PowerSymbol source)
		{
			// One undo entry covers every symbol changed in this call. It is closed after the
			// loop. Inside the properties dialog's entry (it holds the edited symbol) the symbols
			// are added to that entry, so one Undo restores them all.
			bool entryOpened = source.Document.DocUndoManager.CurrentEntry == null;
			if (entryOpened)
				source.Document.DocUndoManager.OpenEntry(UndoManager.UndoType.UserData, Resources.strPowerSymbolSingular);
			PowerSymbolProperties srcProps = source.PowerProps;
			BRoom room = null;
			// If several referenced objects are rooms, the last one found is used.
			foreach (System.Guid guid in source.ReferencedGuids)
			{
				if (source.Document.FindBaseObjectByGuid(guid) is BRoom tmpRoom)
					room = tmpRoom;
			}
			// View updates are suppressed while many symbols change. They are enabled again at the
			// end.
			source.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			// Step through all power symbols (from the room) and change settings
			List<PowerSymbol> powerSymbols = source.Document.FindBaseObjectsByType<PowerSymbol>(false);
			foreach (PowerSymbol symbol in powerSymbols)
			{
				if (symbol == source)  // if we are the origin, continue
					continue;

				// TransferSettings limits the copy to the source's room, its foil (story) or its
				// building. Any other value copies to every power symbol in the document.
				if (srcProps.TransferSettings == PowerRepTransferSettings.Room && !symbol.ReferencedGuids.Contains(room.ObjectGuid))
					continue;
				if (srcProps.TransferSettings == PowerRepTransferSettings.Story && symbol.Foil != source.Foil)
					continue;
				if (srcProps.TransferSettings == PowerRepTransferSettings.Building)
				{
					BStory srcStory = AECManager.GetStoryFromFoil(source.Document, source.Foil);
					BStory destStory = AECManager.GetStoryFromFoil(symbol.Document, symbol.Foil);
					if (srcStory.Building != destStory.Building)
						continue;
				}

				// The symbol is taken out of the view managers and recorded in the undo entry
				// before it is changed. It is reinserted below so its display is rebuilt from the
				// new properties.
				source.Document.ViewManRemove(symbol, true);
				source.Document.DocUndoManager.AddElement(symbol);
				PowerSymbolProperties props = symbol.PowerProps;
				// transfer symbol attributes
				props.LineColor = srcProps.LineColor;
				// NoObject3D is copied from the source by adding or subtracting 0x10. It only
				// happens when the flag differs between the two symbols, so the value is never
				// changed twice in the same direction.
				if (props.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D) && !srcProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D))
					props.PlaceSettings += 0x10;
				else if (!props.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D) && srcProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D))
					props.PlaceSettings -= 0x10;

				// The z height is taken over only between symbols of the same kind: both switches,
				// both sockets, or the same PowerSymbolType.
				if ((source.IsSwitch && symbol.IsSwitch) || (source.IsSocket && symbol.IsSocket) || source.PowerSymbolType == symbol.PowerSymbolType)
					props.FixedPosition.z = srcProps.FixedPosition.z;

				// Sizes that differ by 0.00001 or less count as equal, which avoids a reshape
				// caused by floating point noise.
				if (Math.Abs(props.Width - srcProps.Width) > 0.00001 || Math.Abs(props.Height - srcProps.Height) > 0.00001)
				{
					Vector3 currentPosition = symbol.Transformation.ExtractTranslate();
					// Rect3 is built from the lower-left corner, so the centre translation is
					// shifted by half the width and height. Old and new rectangles share the same
					// centre.
					Vector3 newPosition = new Vector3(currentPosition.x - srcProps.Width / 2, currentPosition.y - srcProps.Height / 2, currentPosition.z);
					IGeo3D formerGeo3D = new Rect3(new Vector3(currentPosition.x - props.Width / 2, currentPosition.y - props.Height / 2, currentPosition.z), props.Width, props.Height);
					IGeo3D newGeo3D = new Rect3(newPosition, srcProps.Width, srcProps.Height);
					BaseObjectEventDataReshaped reshapeData = new BaseObjectEventDataReshaped(formerGeo3D, newGeo3D);
					symbol.Reshape(reshapeData, true);
				}
				source.Document.ViewManInsert(symbol, true);
			}
			if (entryOpened)
				source.Document.DocUndoManager.CloseEntry();
			source.Document.EnableAllViewMans(true);
		}

		/// <summary>
		/// checks if the building, story or room is visible
		/// </summary>
		/// <param name="viewMan">the 2-dim top view</param>
		/// <param name="treeBuildings">the tree view control with all the buildings, stories and rooms</param>
		/// <returns>true whether a building and its ... is visible</returns>
		public static bool CollectVisibleRooms(ViewManTopView viewMan, TreeView treeBuildings = null)
		{
			if (viewMan == null)
			{
				throw new ArgumentNullException(nameof(viewMan));
			}

			bool visibleRoom = false;
			// Buildings, stories and rooms on excluded foils are skipped, along with everything
			// below them.
			BuildingList buildings = AECManager.GetEnvironment(viewMan.View.Document).Buildings;
			foreach (BBuilding building in buildings)
			{
				if (viewMan.ViewVisibilities.ExcludedFoils.Contains(building.Foil))
					continue;
				TreeNode nodeBuilding = null;
				if (treeBuildings != null)
				{
					nodeBuilding = new TreeNode(building.Props.ObjectName);
					treeBuildings.Nodes.Add(nodeBuilding);
				}
				foreach (BStory story in building.Stories)
				{
					if (viewMan.ViewVisibilities.ExcludedFoils.Contains(story.Foil))
						continue;
					TreeNode nodeStory = null;
					if (treeBuildings != null)
					{
						nodeStory = new TreeNode(story.Props.ObjectName);
						nodeStory.Tag = story;
					}
					foreach (BRoom areaRoom in story.Rooms)
					{
						if (viewMan.ViewVisibilities.ExcludedFoils.Contains(areaRoom.Foil))
							continue;
						// The result is true as soon as one room is not excluded, whether or not a
						// tree is filled.
						visibleRoom = true;
						if (treeBuildings != null)
						{
							TreeNode nodeRoom = new TreeNode(areaRoom.Props.ObjectName);
							nodeRoom.Tag = areaRoom;
							nodeStory.Nodes.Add(nodeRoom);
							// A room that already has power equipment properties starts checked,
							// and its story and building are checked with it.
							if (areaRoom.Properties.GetTypedObject(typeof(RoomPowerEquipmentProperties)) is RoomPowerEquipmentProperties)
							{
								nodeRoom.Checked = true;
								if (nodeRoom.Checked)
								{
									nodeStory.Checked = true;
									nodeBuilding.Checked = true;
								}
							}
						}
					}
					// A story is added to the tree only if it has at least one visible room.
					if (nodeStory != null && nodeStory.Nodes.Count > 0 && nodeBuilding != null)
						nodeBuilding.Nodes.Add(nodeStory);
				}
			}
			return visibleRoom;
		}

		#region EventHandler Functions

		private void ToolPowerWizard_ToolClickHandler(IView view, Guid toolGuid)
		{
			// find out, which user wants to place
			PowerItemInfo itI = PowerItemList.Find(p => p.Name == Resources.strDontTranslateFuseBox);
			string path = IOManager.IORegistry[CyFileType.InteriorObjects].DefaultPaths.GetAbsolutePath(itI.File);
			Tool tool = new PowerSymbolPlaceTool(new BMeshObject(view.Document, path), view.Document, view.ActiveFoil, "", Tool.ExclusiveMode.Exclusive);
			view.Document.ToolStack.Push(tool, true);
		}

		private void ToolPowerWizard_Menu(IView view, string menuEntryName)
		{
			PowerPlanExportData exportData = new PowerPlanExportData();
			// The writer is created before the dialog and writes only after it is confirmed with
			// OK.
			PowerPlanExportWriter exportWriter = new PowerPlanExportWriter(exportData);
			if (exportData.ShowDialog() == DialogResult.OK)
				exportWriter.Write();
		}

		private void ToolGlobalSettings_Click(IView view, Guid toolGuid)
		{
			Form tmpForm = new GlobalPowerSettingsDialog();
			tmpForm.ShowDialog(CyCore.Application.MDIForm);
		}

		#endregion

		#region Tool Buttons from Plugin.ini

		/// <summary>
		/// It's a EventHandler for the tool "Equip rooms". With this tool you get a wizard, to find a power symbol for each room of your model.
		/// </summary>
		/// <param name="view">current active document view</param>
		/// <param name="toolGuid">own guid</param>
		private void ToolPowerWizard_Click(IView view, Guid toolGuid)
		{
			// The wizard needs the 2D top view, because it reads the excluded foils from that
			// view's visibilities.
			if (!(view.ViewMap.ViewMan is ViewManTopView viewMan))
			{
				MessageBox.Show(Resources.msgNo2DView);
				return;
			}
			// When called without a tree, this only checks that some room is visible.
			if (!CollectVisibleRooms(viewMan))
			{
				MessageBox.Show(Resources.msgNoRooms);
				return;
			}
			// 1. initialize Wizard parameters and property page
			PowerPlanProperties data = new PowerPlanProperties(equipmentTypes);
			// 2. initialize Wizard
			view.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
			try
			{
				CyWizard wizard = new CyWizard();
				CyDialogDataList properties = new CyDialogDataList();
				properties.Add(data);
				// The selection is cleared before the wizard opens.
				view.Document.SelectObjects(new SelectionList(), true);
				// 3. Execute Wizard
				if (wizard.ShowDialog(CyCore.Application.MDIWindow, properties) == DialogResult.OK)
				{
					// 4. Place objects in way specify
					foreach (PowerRoomInfo power in data.Rooms)
					{
						if (power.Changed || power.SymbolRepChanged)  // rooms to change or have selected another symbol as representive
						{
							// find room from object manager, since changing properties does not change the values of BRoom
							IBaseObject tmpBaseObject = view.Document.FindBaseObjectByGuid(power.RoomGuid);
							if (!(tmpBaseObject is BRoom room))
								continue;
							List<PowerSymbol> tmpSymbols = view.Document.FindBaseObjectsByType<PowerSymbol>(false).FindAll(p => p.ReferencedGuids.Contains(room.ObjectGuid));
							// before we delete the power symbol we have to store the original symbol (for change reasons)
							if (power.SymbolRepChanged || power.PositionChanged)
							{
								foreach (PowerSymbol tmpSymbol in tmpSymbols)
								{
									tmpSymbol.PowerProps.LineColor = power.PowerEquipment.LineColor; // every symbol gets new LineColor
									if (power.PositionChanged)
										if (tmpSymbol.IsSocket)
											tmpSymbol.PowerProps.FixedPosition.z = power.PowerEquipment.HeightSockets;
										else if (tmpSymbol.IsSwitch)
											tmpSymbol.PowerProps.FixedPosition.z = power.PowerEquipment.HeightSwitches;
										else if (tmpSymbol.PowerSymbolType == PowerSymbolType.LampWall)
											tmpSymbol.PowerProps.FixedPosition.z = power.PowerEquipment.HeightLampWall;
									// update references, in case the properties of the power symbols were changed
									// the references must be manually updated to trigger the update of the power symbol
									if (!power.Changed) // already recreates the power symbols later, no need to do it here
									{
										tmpSymbol.Document.ViewManRemove(tmpSymbol, true);
										tmpSymbol.Document.ViewManInsert(tmpSymbol, true);
									}
								}
								// If no recreation is needed, the room keeps the new values by
								// copying, and the loop goes on to the next room.
								if (!power.Changed) // preserve the last selected symbol, but only if we no need to change power symbols
								{
									if (!(room.Properties.GetTypedObject(typeof(RoomPowerEquipmentProperties)) is RoomPowerEquipmentProperties powerEquipmentProps))
										continue;
									powerEquipmentProps.PowerEquipment.CopyValuesFrom(power.PowerEquipment);
									continue;
								}
							}
							// create new power symbols
							RoomPowerEquipmentProperties roomProps = room.Properties.GetTypedObject(typeof(RoomPowerEquipmentProperties)) as RoomPowerEquipmentProperties;
							if (roomProps == null)
							{
								roomProps = new RoomPowerEquipmentProperties();
								room.Properties.Add(roomProps);
							}
							// The room properties are pointed at the wizard's equipment before the
							// symbols are removed and recreated.
							roomProps.PowerEquipment = power.PowerEquipment; // roomProps.PowerEquipment must tranfer, because the range objects will try to find it

							roomProps.Create = power.Create;

							BaseObjectCollList collDel = new BaseObjectCollList();
							// always remove all power symbols, in case we change the properties, we have to create them again
							collDel.AddRange(tmpSymbols.ToArray());
							if (collDel.Count > 0)   // we delete every power symbols and recreate them no, since they were added as BaseObjects
								view.Document.Remove(collDel, CyCore.Document.UndoMode.NoUndo);

							if (power.Create) // add new symbols
							{
								roomProps.PowerEquipment.CopyValuesFrom(power.PowerEquipment);   // copy and save new values to room properties (instead of overwriting reference)
								List<PowerSymbol> tmpUnPlacedSymbols = new List<PowerSymbol>();
								BaseObjectCollList collAdd = new BaseObjectCollList();
								// Symbols the user already placed keep their positions. Only the
								// rest are laid out in a grid around the room centre.
								foreach (PowerSymbol symbol in power.Symbols)
								{
									if (symbol.IsPlaced)
										collAdd.Add(symbol);
									else
										tmpUnPlacedSymbols.Add(symbol);
									// Symbols built by the wizard are assigned to the document
									// here, before they are inserted.
									symbol.Document = view.Document;
								}
								Vector2 roomCenter = room.Contour.GetCenter();
								if (tmpUnPlacedSymbols.Count > 0)
								{
									int numLine = (int)Math.Ceiling(Util.Sqrt(tmpUnPlacedSymbols.Count));
									Vector2 symbolSize = roomProps.PowerEquipment.SymbolSize;
									// Integer division runs before Math.Ceiling, so the row count
									// is rounded down. With 5 unplaced symbols, numLine =
									// ceil(sqrt 5) = 3 and numy = 5 / 3 = 1.
									int numy = (int)Math.Ceiling((double)(tmpUnPlacedSymbols.Count / numLine));
									// numLine / 2 is also integer division. With numLine = 3, a
									// symbol width of 0.3 and a room centre x of 10: curX = 10 -
									// 0.3 * 1 + 0.15 = 9.85 and endX = 9.85 + 0.9 = 10.75, so
									// three columns fit before the row wraps.
									double curX = roomCenter.x - symbolSize.x * (numLine / 2) + symbolSize.x / 2, endX = curX + symbolSize.x * numLine;
									// curY is the running x coordinate of the next column despite
									// its name. It starts at the first column and returns to curX
									// at each row break.
									double curY = curX;
									// The grid starts above the room centre, by numy rows plus
									// half a symbol, and fills downwards.
									double y = roomCenter.y + symbolSize.y * numy + symbolSize.y / 2;
									foreach (PowerSymbol symbol in tmpUnPlacedSymbols)
									{
										// instead of setting a moveCenter and move(true), do move(true), because it was always moving to the same position 
										Vector3 oldPosition = symbol.Transformation.ExtractTranslate();
										// The move is relative: the target position minus the
										// current translation. The z height the symbol already had
										// is kept.
										symbol.Move(new Vector3(curY, y, oldPosition.z) - symbol.Transformation.ExtractTranslate(), false);
										curY += symbolSize.x;
										if (curY >= endX)
										{
											curY = curX;
											// Each new row drops by one symbol height plus a 0.005
											// gap.
											y = y - symbolSize.y - 0.005;// gab between the symbols
										}
										// These symbols now count as placed, so a later pass sends
										// them straight to collAdd and does not lay them out
										// again.
										symbol.IsPlaced = true;
										collAdd.Add(symbol);
									}
								}
								// insert Power Symbols into model
								BFoilPowerSymbols foil = room.Story.Foils.BaseObjectList.OfType<BFoilPowerSymbols>().FirstOrDefault() as BFoilPowerSymbols;
								if (foil == null)
								{
									CyCore.WorkingPlane wp = new CyCore.WorkingPlane(room.Foil.WorkingPlane);
									foil = new BFoilPowerSymbols(view.Document, room.Story, CaltaRa.ResourceHelper.GetString("strPowerFoil"), wp);
									view.Document.Insert(foil, null, CyCore.Document.UndoMode.NoUndo);
									room.Story.AddFoil(foil);
								}

								view.Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Insert, Resources.strInsertPowerSymbols);

								// The foil is made active before the visual objects are built, and
								// those objects are created against this foil.
								foil.SetActive();
								foreach (IBaseObject obj in collAdd)
								{
									if (obj is PowerSymbol symbol)
									{
										symbol.VisuObject = null;
										symbol.CreateVisuObject(collAdd, foil);
										// since CreateVisuObject changes the properties, lets add them to the list which is done recently
										symbol.PowerProps.LineColor = power.PowerEquipment.LineColor;
										symbol.IsViewSpecific = false;
									}
								}
								view.Document.Insert(collAdd, foil, CyCore.Document.UndoMode.NoUndo);
							}
							else if (collDel.Count > 0) // remove symbols
								view.Document.Remove(collDel, CyCore.Document.UndoMode.NoUndo);
						}
					}
				}
			}
			finally
			{
				view.Document.DocUndoManager.CloseEntry();
				view.Document.EnableAllViewMans(true);
			}
		}

		#endregion
	}


	#region Profile Settings

	public class PowerItemInfo
	{
		public string Name;
		public string Description;
		public string File;
		public string Object3D;
		public string Country;
	}
	#endregion
}
