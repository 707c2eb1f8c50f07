/*
 * Imports an XML building description into a Document. Load parses the file with external
 * resolution switched off, suspends view managers and clipping, makes sure a map view exists, then
 * walks each top-level Building node. ParseBuilding creates or reuses a building and calls
 * ParseStory for each Story. ParseStory sets levels and heights, sets up a plan foil, and passes
 * the Wall and Support nodes to ParseWall and ParseSupport. ParseWall in turn looks up each wall's
 * Window and Door references by ID in the top-level lists. After all buildings, UpdateStories
 * intersects walls and refreshes layouts and ceilings per story. The fields document, xmlDoc and
 * progressDlg are set by Load and read by every parse method, so those methods depend on being
 * called from within Load.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Support;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;

using ResourceHelper = Brivelin.PlugIns.ArConXmlImport.ResourceHelper;

namespace ArConImport {
	internal class ArConXmlLoader : ILoader {

		/// <summary>
		/// Holds one entry, an XML description with the ".xml" extension, built in the constructor
		/// and returned unchanged by SupportedFileTypes.
		/// </summary>
		private FileTypeDescriptionList supportedTypes;

		/// <summary>
		/// Target document, assigned at the start of Load and used by every parse method to create
		/// and insert objects.
		/// </summary>
		private Document document;
		/// <summary>
		/// Parsed file, kept so ParseWindow and ParseDoor can search the whole file for the Windows
		/// and Doors entries a wall refers to.
		/// </summary>
		private XmlDocument xmlDoc;

		/// <summary>
		/// Created in Load once the element count is known; each parse method and UpdateStories
		/// advances OverallValue, and the finally block in Load closes it.
		/// </summary>
		private CyProgressDialog progressDlg;

		public ArConXmlLoader() {
			supportedTypes = new FileTypeDescriptionList(1);
			supportedTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strXmlFileDescription"), ".xml"));
		}

		#region ILoader member variables & methods...

		#region properties

		public String Name {
			get { return "ArConXmlLoader"; }
		}

		public FileTypeDescriptionList SupportedFileTypes {
			get { return supportedTypes; }
		}
		#endregion

		/// <summary>
		/// The XML is loaded before views or clipping are touched, so a file that fails to parse
		/// throws before any document state has been changed.
		/// </summary>
		public void Load(string fileName, Document doc) {
			document = doc;

			bool wasViewVisible = false;
			bool clippingDisabled = false;
			try {
				xmlDoc = new XmlDocument();
				// A null resolver stops the XmlDocument from fetching external DTDs or entities
				// that the file refers to.
				xmlDoc.XmlResolver = null;
				xmlDoc.Load(fileName);

				//Document
				wasViewVisible = doc.DisableAllViewMans(ViewManEnableToggleFlags.ViewMansOnlyFlag);

				AECManager.DisableClipping();
				// The flag is set right after disabling, so the finally block re-enables clipping
				// only when this call actually disabled it.
				clippingDisabled = true;

				// Search order is the active map view, then the first document view implementing
				// IViewMapGeo, and failing both a newly created 2D view.
				IViewMapGeo viewMapGeo = Application.ActiveViewMap as IViewMapGeo;
				if(viewMapGeo == null) {
					foreach(IView view in doc.Views) {
						viewMapGeo = view as IViewMapGeo;
						if(viewMapGeo != null) {
							break;
						}
					}
				}
				if(viewMapGeo == null) {
					Application.DocManager.New2DView();
					viewMapGeo = Application.ActiveViewMap as IViewMapGeo;
				}
				if(viewMapGeo != null) {
					// Terrain objects are hidden in this view before zooming, so ZoomAll fits the
					// extent of the other objects.
					viewMapGeo.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BaseTerrain));
					viewMapGeo.ViewMan.AdjustVisibility();
					viewMapGeo.ZoomAll();
				}

				//Xml
				XPathNavigator navigator = xmlDoc.CreateNavigator();
				// Sum of all building, wall, storey, window, door and support elements in the file, used as
				// the progress maximum. Windows and doors are halved because each one appears
				// twice: once as a reference under its wall and once in the top-level Windows or
				// Doors list, which is where ParseWindow and ParseDoor read the data from.
				int buildingCount = navigator.Select("//Wall").Count +
									navigator.Select("//Story").Count +
									navigator.Select("//Window").Count / 2 +
									navigator.Select("//Door").Count / 2 +
									navigator.Select("//Support").Count +
									navigator.Select("ArCon/Building").Count;

				//progress
				progressDlg = new CyProgressDialog();
				// Story nodes are counted here but not ticked while parsing; UpdateStories ticks
				// once per story after all buildings are read.
				progressDlg.OverallMaximum = buildingCount;
				progressDlg.Show(Application.ActiveView as System.Windows.Forms.Form);
				progressDlg.ShowBothBars = false;

				// Buildings are numbered from 0 in file order, and only index 0 may reuse the
				// environment's existing building.
				XPathNodeIterator bldgNodes = navigator.Select("ArCon/Building");
				int bldgCounter = 0;
				while(bldgNodes.MoveNext()) {
					ParseBuilding(bldgNodes.Current,
						bldgCounter++);
				}

				//finish progress
				progressDlg.OverallText = ResourceHelper.GetString("strEndLoading");
				BEnvironment env = AECManager.GetEnvironment(doc);
				// Wall intersection and ceiling updates run only when the document has an
				// environment.
				if(env != null) {
					UpdateStories();
				}

				AECManager.EnableClipping();
				// The flag is cleared before UpdateClipping so the finally block does not enable
				// clipping a second time.
				clippingDisabled = false;
				AECManager.UpdateClipping(doc);
			} catch(Exception ex) {
				Logging.Log(this, "ArCon Import Error: " + ex.ToString());
				// The exception is logged and rethrown, so the caller still sees the failure once
				// the finally block has restored the document state.
				throw;
			} finally {
				if(clippingDisabled) {
					AECManager.EnableClipping();
				}
				if(progressDlg != null) {
					progressDlg.Close();
				}
				// View managers are re-enabled only if DisableAllViewMans reported that they were
				// visible beforehand.
				if(wasViewVisible) {
					doc.EnableAllViewMans(true);
				}
			}

			// Runs after the finally block, so the active map view, possibly the one created
			// above, is zoomed to the imported content.
			IViewMapGeo activeMapGeo = Application.ActiveViewMap as IViewMapGeo;
			if(activeMapGeo != null) {
				activeMapGeo.ZoomAll();
			}
		}

		/// <summary>
		/// For each story, every wall is first intersected into the shared intWalls list. The walls
		/// are then added to the story, the foil layouts are intersected against the same list, and
		/// paneling and inner segments are recomputed. AddNewWall and IntersectAll both read
		/// intWalls, so the first loop must finish before either of them runs.
		/// </summary>
		private void UpdateStories() {
			BEnvironment environment = AECManager.GetEnvironment(document);
			if(environment == null) {
				return;
			}

			foreach(BBuilding building in environment.Buildings) {
				foreach(BStory story in building.Stories) {
					//walls
					BaseObjectCollList walls = environment.GetObjects(
						ObjectSearchScope.Storey, story,
						typeof(BaseWall));
					BaseObjectCollList intWalls = new BaseObjectCollList();
					foreach(BaseWall curWall in walls) {
						BaseWall wall = (BaseWall)curWall;
						// Complete wall length mode with a 0.01 tolerance; each result is
						// collected in intWalls for use in the later steps.
						WallIntersector.AddOneWall(wall,
							wall.Foil, IntersectionMode.CompleteWallLength,
							false, true, intWalls, true, 0.01);
					}

					foreach(BaseWall curWall in walls) {
						BaseWall addWall = (BaseWall)curWall;
						story.AddNewWall(addWall, intWalls);
					}

					//layout
					foreach(BFoil foil in story.Foils.BaseObjectList) {
						WallLayoutIntersector.IntersectAll(foil, intWalls);
					}

					foreach(BaseWall curWall in walls) {
						BaseWall wall = (BaseWall)curWall;
						wall.SetPanelingThickness();
						wall.UpdateInnerSegmentData();
					}

					//ceiling
					story.UpdateCeiling();

					// One progress tick per story, matching the "//Story" count in Load.
					progressDlg.OverallValue++;
				}
			}
		}

		/// <summary>
		/// Uses the first Name child as the building name, then parses all Story children before
		/// inserting the building and its stories into the document.
		/// </summary>
		private void ParseBuilding(XPathNavigator curNode, int buildingLevel) {
			BEnvironment environment = AECManager.GetEnvironment(document);
			XPathNodeIterator subNodes = curNode.Select("Name");
			subNodes.MoveNext();
			String buildingName = subNodes.Current.InnerXml;

			//there is always an environment with one building
			//but we should check this anyway
			BBuilding bldg;
			bool reusedBuilding = false;
			// Reuse applies only to the first building, and only when the environment's first
			// building looks untouched. That means it has one story and exactly four objects in
			// its foil, and that story has a single BFoilAEC holding no objects.
			if(buildingLevel == 0 && environment.Buildings[0].Stories.Count == 1 && 
				environment.Buildings[0].Foil.BaseObjectList.Count == 4 &&
				environment.Buildings[0].Stories[0].Foils.BaseObjectList.Count == 1 &&
				environment.Buildings[0].Stories[0].Foils.BaseObjectList[0] is BFoilAEC &&
				((BFoilAEC)environment.Buildings[0].Stories[0].Foils.BaseObjectList[0]).BaseObjectList.Count == 0) {
				bldg = environment.Buildings[0];
				reusedBuilding = true;
			} else {
				bldg = new BBuilding(document, environment);
				environment.AddBuilding(bldg);
			}

			bldg.Props.ObjectName = buildingName;

			//parse all stories
			XPathNodeIterator storyNodes = curNode.Select("Story");
			int storyCounter = 0;
			while(storyNodes.MoveNext()) {
				ParseStory(storyNodes.Current, bldg, storyCounter++);
			}

			// A reused building is already in the document, so only a newly created one is
			// inserted here, before its stories.
			if(!reusedBuilding) {
				//insert building first
				document.Insert(bldg, environment.Foil, Document.UndoMode.DontRecordUndo,
					false, false);
			}

			// A reused building's first story is already inserted, so insertion starts at index 1;
			// for a new building it starts at 0.
			for(int i = (reusedBuilding ? 1 : 0); i < bldg.Stories.Count; i++) {
				BStory story = bldg.Stories[i];
				// Each story's current foil is inserted first, then the story itself into the
				// building's foil.
				document.Insert(story.CurrentFoil, null, Document.UndoMode.DontRecordUndo,
					false, false);

				// Only the insert of the last story passes true as the final argument; all earlier
				// stories pass false.
				if(i == (bldg.Stories.Count - 1)) {
					document.Insert(story, bldg.Foil, Document.UndoMode.DontRecordUndo,
						false, true);
				} else {
					document.Insert(story, bldg.Foil, Document.UndoMode.DontRecordUndo,
						false, false);
				}
			}

			// One tick per building, matching the "ArCon/Building" count in Load.
			progressDlg.OverallValue++;
		}

		private void ParseStory(XPathNavigator curNode, BBuilding bldg, int level) {
			BStory story = null;
			// The first Story node of a building that already has stories reuses that first story
			// instead of creating a new one.
			if(level == 0 && bldg.Stories.Count > 0) {
				story = bldg.Stories[0];
			} else {
				story = new BStory(document, bldg, new StoryProperties(), 0, false);
			}

			XPathNodeIterator subNodes = curNode.Select("Name");
			subNodes.MoveNext();
			story.Props.ObjectName = subNodes.Current.InnerXml;

			subNodes = curNode.Select("BaseHeight");
			subNodes.MoveNext();
			double level_ = XmlConvert.ToDouble(subNodes.Current.InnerXml);

			subNodes = curNode.Select("Ceiling");
			subNodes.MoveNext();
			XPathNodeIterator subNodes2 = subNodes.Current.Select("Height");
			subNodes2.MoveNext();
			double height = XmlConvert.ToDouble(subNodes2.Current.InnerXml);
			//floor
			subNodes2 = subNodes.Current.Select("Thickness");
			subNodes2.MoveNext();
			double thickness = XmlConvert.ToDouble(subNodes2.Current.InnerXml);

			// Example: BaseHeight 0, Ceiling/Height 2.5 and Ceiling/Thickness 0.2 give a story
			// height of 2.7.
			double storyHeight = height - level_ + thickness;
			double floorHeightPreset = 0;
			double offsetPresetHeight = 0.01;

			// Holds when the first-story name matches the strGrounding resource text in its first
			// nine characters, ignoring case, with a height of at most 2.0 and a base below zero.
			// In that case offsetPresetHeight keeps its 0.01 default.
			if(level == 0 && bldg.Stories.Count > 0 &&
				String.Compare(story.Props.ObjectName, 0,
					ResourceHelper.GetString("strGrounding"), 0, 9, true) == 0 &&
				storyHeight <= 2.0 && level_ < 0) {
				floorHeightPreset = storyHeight;
			} else {
				//since a story may not contain walls, the wall height is only used
				//when a wall exists
				subNodes = curNode.Select("Wall");
				bool wallExists = subNodes.MoveNext();
				subNodes = subNodes.Current.Select("Height");
				subNodes.MoveNext();
				if(wallExists) {
					floorHeightPreset = XmlConvert.ToDouble(subNodes.Current.InnerXml);
					// Example: level 0, ceiling height 2.5, first wall height 2.6 and thickness
					// 0.2 give an offset of 0.1 and a story height of 2.8.
					offsetPresetHeight = level_ + floorHeightPreset - height;
					height = level_ + floorHeightPreset;
					floorHeightPreset += thickness;

					storyHeight = floorHeightPreset;
				} else {
					// Without walls, the story keeps whatever floor height preset it already has.
					offsetPresetHeight = story.Props.FloorHeightPreset;
				}
			}

			story.Props.Level = level_;
			story.Props.Height = storyHeight;
			// The computed offset, not the wall-based height, goes into FloorHeightPreset, and the
			// ceiling thickness becomes CeilingHeightPreset.
			story.Props.FloorHeightPreset = offsetPresetHeight;
			story.Props.CeilingHeightPreset = thickness;

			// A reused story only has its existing foil's working plane moved to the base level. A
			// new story is added to the building and given a fresh plan-view foil at that level.
			if(level == 0 && bldg.Stories.Count > 0) {
				story.CurrentFoil.WorkingPlane.PlanePoint.z = level_;
			} else {
				bldg.AddStory(story);
				WorkingPlane workingPlane = new WorkingPlane("");
				workingPlane.PlanePoint.z = level_;
				BFoilAEC foil = new BFoilAEC(document, story,
					Torvolio.CaltaRa.ResourceHelper.GetString("strFoilPlanView"),
					workingPlane);
				story.AddFoil(foil);
			}

			//wall
			XPathNodeIterator wallNodes = curNode.Select("Wall");
			// Walls are parsed before supports, and each wall's openings are parsed with it.
			ParseWall(wallNodes, story);

			//support
			if(story != null) {
				XPathNodeIterator supportNodes = curNode.Select("Support");
				ParseSupport(supportNodes, story);
			}
		}

		/// <summary>
		/// Builds one BaseSupport per Support node and adds it to the story's current foil; the
		/// progress text counts supports from 1 within each story.
		/// </summary>
		private void ParseSupport(XPathNodeIterator curNode, BStory story) {
			int i = 1;
			while(curNode.MoveNext()) {
				progressDlg.OverallText = ResourceHelper.GetString("strLoading") + story.Building.Props.ObjectName +
					", " + story.Props.ObjectName + ", " + ResourceHelper.GetString("strSupport") + " " +
					(i++);
				XPathNodeIterator subNodes = curNode.Current.Select("Type");
				subNodes.MoveNext();
				int type = XmlConvert.ToInt32(subNodes.Current.InnerXml);

				//make the support type agree with what ArCon has written
				type = (type == 1) ? 0 : 1;

				// File values are written into the properties returned for the mapped type, and
				// the support is then constructed from them.
				BaseSupportProperties props = (BaseSupportProperties)Application.BaseProps.FindBaseProperties(
					typeof(BaseSupport), type);
				subNodes = curNode.Current.Select("Height");
				subNodes.MoveNext();
				props.Height = XmlConvert.ToDouble(subNodes.Current.InnerXml);
				// With AutoHeight set, the story height replaces the height read from the file.
				if(props.AutoHeight) {
					props.Height = story.Height;
				}

				subNodes = curNode.Current.Select("Width");
				subNodes.MoveNext();
				props.Width = XmlConvert.ToDouble(subNodes.Current.InnerXml);

				subNodes = curNode.Current.Select("Thickness");
				subNodes.MoveNext();
				// The file's Thickness becomes the support's Depth.
				props.Depth = XmlConvert.ToDouble(subNodes.Current.InnerXml);

				subNodes = curNode.Current.Select("zBottom");
				subNodes.MoveNext();
				double zBottom = XmlConvert.ToDouble(subNodes.Current.InnerXml);

				subNodes = curNode.Current.Select("Point2D");
				subNodes.MoveNext();
				XPathNodeIterator xyIterator = subNodes.Current.Select("x");
				xyIterator.MoveNext();
				double x = XmlConvert.ToDouble(xyIterator.Current.InnerXml);
				xyIterator = subNodes.Current.Select("y");
				xyIterator.MoveNext();
				double y = XmlConvert.ToDouble(xyIterator.Current.InnerXml);

				// The plan position comes from Point2D, and the height from zBottom rather than
				// the story level.
				Vector3 pos = new Vector3(x, y, zBottom);

				subNodes = curNode.Current.Select("Angle");
				subNodes.MoveNext();
				double angle = XmlConvert.ToDouble(subNodes.Current.InnerXml);

				BaseSupport support = new BaseSupport(document, pos, props);
				// Rotated about the vertical axis through its own base point by Angle, passed as
				// read from the file.
				support.Rotate(pos, Vector3.unitZ, angle, false);
				((BGroup)story.CurrentFoil).AddBaseObject(support);

				progressDlg.OverallValue++;
			}
		}

		/// <summary>
		/// Builds one BaseWall per Wall node from its type, thickness, height and first two points,
		/// adds it to the story's current foil, then attaches the wall's windows and doors.
		/// </summary>
		private void ParseWall(XPathNodeIterator curNode, BStory story) {
			int i = 1;
			while(curNode.MoveNext()) {
				progressDlg.OverallText = ResourceHelper.GetString("strLoading") + story.Building.Props.ObjectName +
					", " + story.Props.ObjectName + ", " + Torvolio.CaltaRa.ResourceHelper.GetString("strWall") + " " +
					(i++);
				//Creation of wall is about here
				XPathNodeIterator subNodes = curNode.Current.Select("Type");
				subNodes.MoveNext();
				int typeTruth = XmlConvert.ToInt32(subNodes.Current.InnerXml);

				WallType type = WallType.Normal;
				// A file type of 0 or 1 maps to a normal wall; any value above 1 maps to an
				// interior wall.
				if(typeTruth > 1) {
					type = WallType.Interior;
				}

				BasePropertiesCollList propsList =
					Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)type);
				BaseWallProperties wallProps = propsList.GetTypedObject(typeof(BaseWallProperties))
					as BaseWallProperties;
				// When the registry holds no wall properties for this type, new ones are created
				// and filled from the configured defaults.
				if(wallProps == null) {
					wallProps = new BaseWallProperties(typeof(BaseWall), (int)type, true);
					CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
					args.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(
						CyConfigCategoryType.Properties, wallProps)];
					wallProps.ReadDefaults(args);
				}

				subNodes = curNode.Current.Select("Thickness");
				subNodes.MoveNext();
				double wallThickness = XmlConvert.ToDouble(subNodes.Current.InnerXml);
				BaseLayoutProperties layoutProps = new BaseLayoutProperties(typeof(BaseWall),
					(int)type, true);
				// Only the first layer's width is set, from the file's wall thickness.
				layoutProps.Layers[0].Width = wallThickness;

				subNodes = curNode.Current.Select("Height");
				subNodes.MoveNext();
				wallProps.Height = XmlConvert.ToDouble(subNodes.Current.InnerXml);
				if(wallProps.AutoHeight) {
					wallProps.Height = story.Height;
				}

				subNodes = curNode.Current.Select("Point2D");
				List<Vector3> points = new List<Vector3>();

				// Every Point2D child is collected at the story level, but only the first two are
				// used. With fewer than two, the indexer below throws, and Load logs and rethrows
				// the exception.
				while(subNodes.MoveNext()) {
					XPathNodeIterator xyIterator = subNodes.Current.Select("x");
					xyIterator.MoveNext();
					double x = XmlConvert.ToDouble(xyIterator.Current.InnerXml);
					xyIterator = subNodes.Current.Select("y");
					xyIterator.MoveNext();
					double y = XmlConvert.ToDouble(xyIterator.Current.InnerXml);
					points.Add(new Vector3(x, y, story.Level));
				}

				List<BaseProperties> propList = new List<BaseProperties>();
				propList.Add(wallProps);
				propList.Add(layoutProps);

				BaseWall wall = new BaseWall(document, story, points[0], points[1],
					0, 0, propList);
				((BGroup)story.CurrentFoil).AddBaseObject(wall);

				// Openings are parsed after the wall is in its foil because they are attached to
				// that wall and to its foil.
				ParseWindow(curNode.Current.Select("Window"), story, wall);
				ParseDoor(curNode.Current.Select("Door"), story, wall);

				progressDlg.OverallValue++;
			}
		}

		/// <summary>
		/// Each Window child under a wall carries only an ID. The full data is read from the first
		/// //Windows/Window node with the same ID.
		/// </summary>
		private void ParseWindow(XPathNodeIterator curNode, BStory story, BaseWall wall) {
			while(curNode.MoveNext()) {
				string wId = curNode.Current.GetAttribute("ID", "");

				XPathNavigator navigator = xmlDoc.CreateNavigator();
				wId = "//Windows/Window[@ID=" + XPathLiteral(wId) + "]";

				XPathNodeIterator windows = navigator.Select(wId);
				windows.MoveNext();

				BaseWindowConstruction bwc = ParseFenestration(windows, story,
					wall, false);
				if(bwc != null) {
					// Each opening is registered both as a child element of the wall and as an
					// object in the wall's foil.
					wall.AddChildElement(bwc, false);
					((BGroup)wall.Foil).AddBaseObject(bwc);
				}

				progressDlg.OverallValue++;
			}
		}

		/// <summary>
		/// Resolves each Door reference by ID in the //Doors list, the same way windows are
		/// resolved, then picks the builder from the door's Type.
		/// </summary>
		private void ParseDoor(XPathNodeIterator curNode, BStory story, BaseWall wall) {
			while(curNode.MoveNext()) {
				BaseWindowConstruction bwc = null;
				BaseDoor bdoor = null;

				string wId = curNode.Current.GetAttribute("ID", "");

				XPathNavigator navigator = xmlDoc.CreateNavigator();
				wId = "//Doors/Door[@ID=" + XPathLiteral(wId) + "]";

				XPathNodeIterator windows = navigator.Select(wId);
				windows.MoveNext();

				XPathNodeIterator type = windows.Current.Select("Type");
				type.MoveNext();
				int typeInt = XmlConvert.ToInt32(type.Current.InnerXml);

				//3 = Fenestration; == Design Door
				if(typeInt == 3) {
					bwc = ParseFenestration(windows, story, wall, true);
				} else {
					bdoor = ParseDoorInternal(windows, story, wall);
				}

				if(bwc != null) {
					wall.AddChildElement(bwc, false);
					((BGroup)wall.Foil).AddBaseObject(bwc);
				}
				if(bdoor != null) {
					wall.AddChildElement(bdoor, false);
					((BGroup)wall.Foil).AddBaseObject(bdoor);
				}



				progressDlg.OverallValue++;
			}
		}

		/// <summary>
		/// Quotes an ID for use inside an XPath predicate. Single quotes are used if the value has
		/// none, double quotes if it has no double quote, and otherwise a concat call. Example:
		/// a'b"c becomes concat('a',"'",'b"c').
		/// </summary>
		private static string XPathLiteral(string value) {
			if(value.IndexOf('\'') < 0) {
				return "'" + value + "'";
			}
			if(value.IndexOf('"') < 0) {
				return "\"" + value + "\"";
			}
			return "concat('" + value.Replace("'", "',\"'\",'") + "')";
		}

		/// <summary>
		/// Fills the registry's type-0 window construction properties, adding one if absent, from
		/// the file node. It then builds a construction placed and oriented on the given wall.
		/// </summary>
		private BaseWindowConstruction ParseFenestration(XPathNodeIterator curNode, BStory story,
			BaseWall wall, bool isDoor) {
			BasePropertiesCollList propsList =
				Application.BaseProps.FindBasePropertiesList(typeof(BaseWindowConstruction), 0);
			WindowConstructionProperties wProps = propsList.GetTypedObject(
				typeof(WindowConstructionProperties))
				as WindowConstructionProperties;
			if(wProps == null) {
				wProps = new WindowConstructionProperties();
				propsList.Add(wProps);
			}

			XPathNodeIterator subNodes = curNode.Current.Select("Width");
			subNodes.MoveNext();
			wProps.Width = XmlConvert.ToDouble(subNodes.Current.InnerXml);

			subNodes = curNode.Current.Select("Height");
			subNodes.MoveNext();
			wProps.Height = XmlConvert.ToDouble(subNodes.Current.InnerXml);

			double parapetHeight = Double.MaxValue;
			// For doors the parapet is the lowest y among the LeftDoorHole polygon points.
			// Example: ys of 0.05, 2.1, 0.05 and 2.1 give 0.05. If there are no points, the
			// MaxValue sentinel survives and is replaced by 0.
			if(isDoor) {
				subNodes = curNode.Current.Select("LeftDoorHole/HolePolygon/Polygon2D/Point2D/y");
				while(subNodes.MoveNext()) {
					double tmp = XmlConvert.ToDouble(subNodes.Current.InnerXml);
					if(parapetHeight > tmp) {
						parapetHeight = tmp;
					}
				}
			} else {
				subNodes = curNode.Current.Select("ParapetHeight");
				subNodes.MoveNext();
				parapetHeight = XmlConvert.ToDouble(subNodes.Current.InnerXml);
			}
			if(parapetHeight == Double.MaxValue) {
				parapetHeight = 0;
			}
			wProps.ParapetHeight = parapetHeight;

			subNodes = curNode.Current.Select("HungLeft");
			subNodes.MoveNext();
			wProps.LeftHinge = XmlConvert.ToBoolean(subNodes.Current.InnerXml);

			subNodes = curNode.Current.Select("OpensToLeft");
			subNodes.MoveNext();

			Vector3 vect = new Vector3();
			XPathNodeIterator parent = curNode.Current.Select("Position/Point2D");
			parent.MoveNext();
			XPathNodeIterator subNodes_ = parent.Current.Select("x");
			subNodes_.MoveNext();
			vect.x = XmlConvert.ToDouble(subNodes_.Current.InnerXml);
			subNodes_ = parent.Current.Select("y");
			subNodes_.MoveNext();
			vect.y = XmlConvert.ToDouble(subNodes_.Current.InnerXml);
			// z is the opening's vertical centre. Example: level 0, parapet 0.9 and height 1.2
			// give 1.5.
			vect.z = story.Level + wProps.ParapetHeight + wProps.Height / 2;

			Transform3D trfm = new Transform3D();
			// Rotation is 90 degrees minus the direction angle of wall side index 3, and the
			// opening is then moved to the computed point.
			trfm.Rotate(Vector3.zeroVector, Vector3.unitZ,
				Util.DegreesToRadians(90) - wall.WallSides[3].Direction.Angle);
			trfm.MoveTo(vect);

			BaseWindowConstruction bwc = new BaseWindowConstruction(document, wall,
				trfm, new Vector3(), propsList, false);

			// The reference normal is taken from the wall's interior side.
			bwc.RefNormal.CopyValuesFrom(wall.WallSides[WallSideType.Interior].GetNormal());

			TextProperties txtSillProps = new TextProperties(typeof(BSillText), 0);
			CyDialogDefaultsEventArgs defaultArgs = new CyDialogDefaultsEventArgs(txtSillProps, false);
			txtSillProps.ReadDefaults(defaultArgs);
			return bwc;
		}

		/// <summary>
		/// Mirrors ParseFenestration for ordinary doors, using the registry's type-0
		/// BaseDoorProperties. No parapet is read from the file here; vect.z uses whatever
		/// ParapetHeight the properties object already holds.
		/// </summary>
		private BaseDoor ParseDoorInternal(XPathNodeIterator curNode, BStory story, BaseWall wall) {
			BasePropertiesCollList propsList =
				Application.BaseProps.FindBasePropertiesList(typeof(BaseDoor), 0);
			BaseDoorProperties dProps = propsList.GetTypedObject(
				typeof(BaseDoorProperties))
				as BaseDoorProperties;
			if(dProps == null) {
				dProps = new BaseDoorProperties();
				propsList.Add(dProps);
			}

			XPathNodeIterator subNodes = curNode.Current.Select("Width");
			subNodes.MoveNext();
			dProps.Width = XmlConvert.ToDouble(subNodes.Current.InnerXml);

			subNodes = curNode.Current.Select("Height");
			subNodes.MoveNext();
			dProps.Height = XmlConvert.ToDouble(subNodes.Current.InnerXml);

			Vector3 vect = new Vector3();
			XPathNodeIterator parent = curNode.Current.Select("Position/Point2D");
			parent.MoveNext();
			XPathNodeIterator subNodes_ = parent.Current.Select("x");
			subNodes_.MoveNext();
			vect.x = XmlConvert.ToDouble(subNodes_.Current.InnerXml);
			subNodes_ = parent.Current.Select("y");
			subNodes_.MoveNext();
			vect.y = XmlConvert.ToDouble(subNodes_.Current.InnerXml);
			vect.z = story.Level + dProps.ParapetHeight + dProps.Height / 2;

			Transform3D trfm = new Transform3D();
			trfm.Rotate(Vector3.zeroVector, Vector3.unitZ,
				Util.DegreesToRadians(90) - wall.WallSides[3].Direction.Angle);
			trfm.MoveTo(vect);

			BaseDoor dr = new BaseDoor(document, wall, trfm, new Vector3(), propsList,
				false);

			dr.RefNormal.CopyValuesFrom(wall.WallSides[WallSideType.Interior].GetNormal());
			return dr;
		}
		#endregion

	}
}
