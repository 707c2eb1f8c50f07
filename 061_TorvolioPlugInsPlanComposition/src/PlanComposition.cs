/*
 * Builds a plug-in for a host CAD application that adds a ribbon category of plan-composition
 * tools: one tool creates plan views (sheets) and others place, select or delete plan children
 * inside them. ResourceHelper loads strings, images and GUIDs from embedded resources for every
 * other part. The constructor fills a shared static image list, and Initialize must run afterwards
 * because it reads those image indices when it builds the tool data and registers with the host.
 * Tool clicks create views and push interactive tools onto the document's tool stack. Active-view
 * and active-child events keep each tool's enabled state in step with what is shown.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Torvolio;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn; 
using Torvolio.CyPlugIn;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Licensing;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Licensing;
using Torvolio.PlugIns.PlanComposition.Plan;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using Torvolio.PlugIns.PlanComposition.Tools;

namespace Torvolio.PlugIns.PlanComposition
{
	/// <summary>
	/// Summary description for ResourceHelper.
	/// </summary>
	public sealed class ResourceHelper
	{
		/// <summary>
		/// Each manager reads a named embedded resource set from this assembly; GetString returns
		/// null for a missing key, which callers below do not check.
		/// </summary>
		static System.Resources.ResourceManager myStrings = new System.Resources.ResourceManager("Torvolio.PlugIns.PlanComposition.Resources.Strings", typeof(ResourceHelper).Assembly);
		static System.Resources.ResourceManager myImages = new System.Resources.ResourceManager("Torvolio.PlugIns.PlanComposition.Resources.Images", typeof(ResourceHelper).Assembly);
		static System.Resources.ResourceManager myGuids = new System.Resources.ResourceManager("Torvolio.PlugIns.PlanComposition.Resources.Guids", typeof(ResourceHelper).Assembly );

		#region Static Methods
		public static Bitmap LoadBitmap(string name)
		{
            // The resource image is disposed when the using block ends, so the Bitmap copy made
            // from it is the only object the caller owns.
            using (Image img = (Image)(myImages.GetObject(name)))
            {
                return new Bitmap(img);
            }
		}

        /// <summary>
        /// load icon
        /// </summary>
        /// <param name="name"></param>
        /// <param name="width"></param>
        /// <param name="height"></param>
        /// <returns></returns>
        public static Icon LoadIcon(string name, int width, int height)
        {
            // Icon(icon, width, height) looks for the entry of the resource icon closest to the
            // requested size, e.g. 16 by 16 for the small view symbol.
            Icon icon = (Icon)(myImages.GetObject(name));

            return new Icon(icon, width, height);
        }

		public static string GetString(string name)
		{
			return myStrings.GetString(name);
		} 

		public static Guid GetGuid(string guidName)
		{
			// The Guid constructor throws if the resource string is missing (null) or is not a
			// valid GUID format, so a bad key fails at type load for the static fields below.
			return new Guid(myGuids.GetString(guidName));
		}

		#endregion
	}

	/// <summary>
	/// 
	/// </summary>
	[ComVisible(true)]
	public class PlanComposition : IPlugIn, ILicenseComponent
	{
		// static images will be added to its ressource lists
		static readonly System.Windows.Forms.ImageList categoryToolsImageList = new System.Windows.Forms.ImageList();
		/// <summary>
		/// Filled by the constructor and later read in Initialize, so a PlanComposition must be
		/// constructed before Initialize builds the category.
		/// </summary>
		static int indexOfImgPlan; 

		#region Plan Tool Image Ressources
        //================================
        static int indexOfPlanTool;
        /// <summary>
        /// Static like the image list they index into; each new instance recomputes them after
        /// clearing that list.
        /// </summary>
        static int indexOfPlanChild2DTool;
        static int indexOfPlanChildSelectTool;
        static int indexOfPlanChildDeleteTool;
        #endregion
        #region Images
        // this is the main Category
        private readonly static string pugInName = ResourceHelper.GetString("PlugInName");
		/// <summary>
		/// Static readonly strings are read once from the string resources, the first time the
		/// class is used.
		/// </summary>
		private readonly static string pugInDescription = ResourceHelper.GetString("PlugInDescription");
		private readonly static string pugInAuthor = ResourceHelper.GetString("PlugInAuthor");
		/// <summary>
		/// Taken from the running assembly's version, not from a resource.
		/// </summary>
		private readonly static string plugInVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Created in Initialize and handed to the host; it holds the category, its image list and
        /// all four tool entries.
        /// </summary>
        private CategoryToolsData categoryToolsData;

        // tool for generating a sheet
        // this has to be in the tools list of the categories
        private readonly static Guid planChild2DTool = ResourceHelper.GetGuid("PlanChild2DTool");

        // tool for selecting a plan-fragement in the current plan
        // the tool automates the selection proccess of a specific 
        // plan fragment.
        private readonly static Guid planChildSelectTool = ResourceHelper.GetGuid("PlanChildSelectTool");

        // tool deleting a child-plan
        private readonly static Guid planChildDeleteTool = ResourceHelper.GetGuid("PlanChildDeleteTool");
        #endregion

        // Licensing
        private readonly static Guid moduleGuid = new Guid("{4128AC89-8400-4C2D-9CF3-8B1649595505}");
        /// <summary>
        /// Returned as ApplicationID and passed to LicenseHelper.AddLicense when a license file is
        /// read.
        /// </summary>
        private const string plugInAppGuid = "CACAD|PlanComposition";
        private const int licenseVersion = 5;
        /// <summary>
        /// Set in Initialize from the host; stays null when the host returns no path, and OnHelp
        /// passes it on as the help file.
        /// </summary>
        private string helpFilePath;

		#region Constructor/Destructor
		/// <summary>
		/// constructor
		/// </summary>
		public PlanComposition()
		{
            // prepare image-list for the category-tools: set the transparent color
			categoryToolsImageList.TransparentColor = Color.Magenta;
			// The list is static and shared, so clearing it first keeps a second construction from
			// appending duplicates; the indices below restart from zero each time.
			categoryToolsImageList.Images.Clear();

            // register all images
            indexOfImgPlan = categoryToolsImageList.Images.Add(ResourceHelper.LoadBitmap("imgPlan"), categoryToolsImageList.TransparentColor);

            // Add returns the new image's position, so the order of these calls fixes each tool's
            // ToolImageIndex.
            indexOfPlanTool = categoryToolsImageList.Images.Add(ResourceHelper.LoadBitmap("imgPlanTool"), categoryToolsImageList.TransparentColor);
            indexOfPlanChild2DTool = categoryToolsImageList.Images.Add(ResourceHelper.LoadBitmap("imgPlanChild2DTool"), categoryToolsImageList.TransparentColor);
            indexOfPlanChildSelectTool = categoryToolsImageList.Images.Add(ResourceHelper.LoadBitmap("imgPlanChildSelectTool"), categoryToolsImageList.TransparentColor);
            indexOfPlanChildDeleteTool = categoryToolsImageList.Images.Add(ResourceHelper.LoadBitmap("imgPlanChildDeleteTool"), categoryToolsImageList.TransparentColor);
		}
		#endregion

		#region IPlugIn Member

		/// <summary>
		/// Initialize
		/// </summary>
		/// <param name="plugInHost"></param>
		public void Initialize(IPlugInHost plugInHost)
		{
            // Initialization stops with InvalidHostAppException unless the running host reports
            // the one application GUID this plug-in accepts; nothing is subscribed or registered
            // in that case.
            if(!Torvolio.CyCore.Application.AppGuid.Equals(new Guid("{E0F331B8-49D4-40a5-9260-C1D813E82CE9}")))
                throw new InvalidHostAppException();

            // subscribe to events
			plugInHost.ApplicationClosing += new Torvolio.CyPlugIn.ApplicationClosingEventHandler(OnApplicationClosing);
			// Active-view changes drive SetMyCategoryToolsEnabledDisabledState, so the plan-child
			// tools follow whichever view has focus.
			CyCore.Application.DocManager.ActiveViewChanged += new Torvolio.CyCore.ViewEventHandler(OnActiveViewChanged);

            // Add Commands to the Category Ribbon
			categoryToolsData = new CategoryToolsData(ResourceHelper.GetGuid("PlanComposition"));
			// The category reuses the shared static image list; every ToolImageIndex below is a
			// position in that list.
			categoryToolsData.CategoryPlugIn = this;
			categoryToolsData.CategoryAndToolsImageList = categoryToolsImageList;
			categoryToolsData.CategoryImageIndex = indexOfImgPlan;
			categoryToolsData.CategoryName = ResourceHelper.GetString("CategoryName");
			categoryToolsData.CategoryToolTipText = categoryToolsData.CategoryName;
			categoryToolsData.CategoryTools = new ToolsDataList();
			// Clicking the category itself only refreshes the enabled state of its tools.
			categoryToolsData.CategoryToolClickHandler += new ToolClickEventHandler(OnPlanComposition);

			// The plan tool's GUID is read here from resources, unlike the three child tools,
			// whose GUIDs are static fields also used by CategoryEnableTool.
			ToolsData ttplan = new ToolsData(ResourceHelper.GetGuid("PlanTool"));
			ttplan.ToolName = ResourceHelper.GetString("strPlanTool");
			ttplan.ToolType = ToolsData.TypeOfTool.Immediate;
			ttplan.RibbonToolType = ToolsData.TypeOfTool.Immediate;
			ttplan.ToolImageIndex = indexOfPlanTool;
			ttplan.ToolTipText = ttplan.ToolName;
			ttplan.SubOrHowTools = new ToolsDataList();
			ttplan.ToolClickHandler += new ToolClickEventHandler(this.OnPlanTool);
			categoryToolsData.CategoryTools.Add(ttplan);

            // The same ToolsData variable is reused for each child tool; every instance is added
            // to the list before the next one is created.
            ToolsData tt = new ToolsData(planChild2DTool);
			tt.ToolName = ResourceHelper.GetString("strPlanChild2DTool");
			tt.ToolType = ToolsData.TypeOfTool.Immediate;
			tt.RibbonToolType = ToolsData.TypeOfTool.Immediate;
			tt.ToolImageIndex = indexOfPlanChild2DTool;
			tt.ToolTipText = tt.ToolName;
			tt.SubOrHowTools = new ToolsDataList();
			tt.ToolClickHandler += new ToolClickEventHandler(OnPlanChild2DTool);
			categoryToolsData.CategoryTools.Add(tt);

			tt = new ToolsData(planChildSelectTool);
			tt.ToolName = ResourceHelper.GetString("strPlanChildSelectTool");
			tt.ToolType = ToolsData.TypeOfTool.Immediate;
			tt.RibbonToolType = ToolsData.TypeOfTool.Immediate;
			tt.ToolImageIndex = indexOfPlanChildSelectTool;
			tt.ToolTipText = tt.ToolName;
			tt.SubOrHowTools = new ToolsDataList();
			tt.ToolClickHandler += new ToolClickEventHandler(OnPlanChildSelectTool);
			categoryToolsData.CategoryTools.Add(tt);
            
			tt = new ToolsData(planChildDeleteTool);
			tt.ToolName = ResourceHelper.GetString("strPlanChildDeleteTool");
			// Unlike the Immediate tools above, the delete tool uses the PostFused tool type for
			// both its tool and ribbon settings.
			tt.ToolType = ToolsData.TypeOfTool.PostFused;
			tt.RibbonToolType = ToolsData.TypeOfTool.PostFused;
			tt.ToolImageIndex = indexOfPlanChildDeleteTool;
			tt.ToolTipText = tt.ToolName;
			tt.SubOrHowTools = new ToolsDataList();
			tt.ToolClickHandler += new ToolClickEventHandler(OnPlanChildDeleteTool);
			categoryToolsData.CategoryTools.Add(tt);

            // add the category ribbon
			plugInHost.CategoryAddTools(categoryToolsData, ApplicationRibbonTabs.Apps, CyCore.LayoutRibbonGroups.Apps.ToString());

            // help file
            helpFilePath = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));

            // add an entry in the main menu
            if (helpFilePath != null)
			{
                // The menu entry calls OnHelp and is created only when a help file path was found.
                PlugInMenuEntry ttMenu = new PlugInMenuEntry(this, ResourceHelper.GetString("PlugInName"),MenuCategories.Applications,
					SubMenuCategories.CustomPlugInApp,new MenuEntryEventHandler(this.OnHelp),-1,null);

                // Passed as object to the host; the entry keeps a reference to this plug-in
                // instance.
                plugInHost.MenuAddEntry((object)ttMenu);
                //============
                // register the internal types of this plug-in
                CyCore.Application.RegisterInternalBaseObjectType(typeof(Torvolio.PlugIns.PlanComposition.PlanChild.BPlanChild2D), null);
                // Both plug-in object types are registered with the application only inside this
                // branch, after the menu entry is added.
                CyCore.Application.RegisterInternalBaseObjectType(typeof(Torvolio.PlugIns.PlanComposition.Plan.BViewPlan), null);
            }
		} 

		/// <summary>
		/// dispose this object
		/// </summary>
		public void Dispose()
		{
		} // Dispose


        /// <summary>
		/// 
		/// </summary>
		public string Description
		{
			// Returns the description read once from the string resources.
			get
			{
				return pugInDescription;
			}
		} 

		/// <summary>
		/// 
		/// </summary>
		public string Author
		{
			get
			{
				// Resource value cached in a static field.
				return pugInAuthor;
			}
		} 

		/// <summary>
		/// 
		/// </summary>
		public string Name
		{
			get
			{
				// Same resource value that labels the help menu entry.
				return pugInName;
			}
		} 

		/// <summary>
		/// 
		/// </summary>
		public string Version
		{
			get
			{
				return plugInVersion;
			}
		}    

        //{{ License
        /// <summary>
        /// 
        /// </summary>
        public string ApplicationID
        {
            get
            {
                // Constant application ID, not read from resources.
                return plugInAppGuid;
            }
        } // ApplicationID

        /// <summary>
        /// 
        /// </summary>
        public bool IsLicensed
        {
            get
            {
                // Returns constant true; the trial properties below query LicenseHelper separately
                // through moduleGuid.
                return true;
            }
        } // IsLicensed

        /// <summary>
        /// 
        /// </summary>
        public int TrialDaysLeft
        {
            get
            {
                // Looked up by moduleGuid, not by the application ID string.
                return LicenseHelper.TrialDaysLeft(moduleGuid);
            }
        } // TrialDaysLeft

        /// <summary>
        /// 
        /// </summary>
        public bool TrialExpired
        {
            get
            {
                // Looked up by the same module GUID as TrialDaysLeft.
                return LicenseHelper.HasExpired(moduleGuid);
            }
        } // TrialExpired

        /// <summary>
        /// 
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public int ReadLicenseFile(string path)
        {
            // Maps the boolean result of AddLicense to an integer: true gives 1, false gives 0.
            return LicenseHelper.AddLicense(path, plugInAppGuid) == true ? 1 : 0;
        } //ReadLicenseFile
        //}} Licensing
		#endregion

		#region OnCycle ViewChanged
		/// <summary>
		/// Create new Plan-View (Enlargements/Sheet) within the document given as input parameter
		/// </summary>
		/// <param name="document"></param>
		/// <param name="viewFoilProps"></param>
		/// <returns></returns>
		public static IView CreatePlanView(Document document, CyCore.Collections.BasePropertiesCollList viewFoilProps)
		{
			// Stays unassigned until the view is registered; the catch sets it to null, so callers
			// get either a view or null and never an exception.
			IView ret;
			try
			{
				if(document == null)
					throw new BaseArgumentNullException("document");
				
				if(viewFoilProps == null)
					throw new BaseArgumentNullException("viewFoilProps");

				// viewProps
                Plan.ViewPlanProperties viewProps = viewFoilProps.GetTypedObject(typeof(Plan.ViewPlanProperties)) as Plan.ViewPlanProperties;
				// The list must hold both a ViewPlanProperties (name and scale) and a
				// ViewPlanSheetProperties; a missing entry throws and ends in the catch below.
				if(viewProps == null)
					throw new BaseArgumentException("No 'ViewPlanProperties' found in list.","viewFoilProps");
						
				// check sheet-propertiy
				if( !(viewFoilProps.GetTypedObject(typeof(Plan.ViewPlanSheetProperties)) is Plan.ViewPlanSheetProperties) )
					throw new BaseArgumentException("No 'ViewPlanSheetProperties' found in list.", "viewFoilProps");

				// check Application
				if(Torvolio.CyCore.Application.MDIParent == null)
					throw new BaseNullReferenceException("Application.MDIParent");
				
				// view-man
				ViewManPlan viewMan = new ViewManPlan(document,Matrix4.identityMatrix);
				// The view manager starts with an identity transform and takes its scale from the
				// properties, e.g. a dialog scale of 50 becomes viewMan.Scale 50.
				viewMan.Scale = viewProps.Scale;
				// These callbacks connect the manager to CreateViewMapPlan and FrozenStateChanged
				// below; the view map is built through the creator callback, not in this method.
				viewMan.ViewMapCreator = new ViewManPlan.ViewMapCreationCallback(CreateViewMapPlan);
				viewMan.FrozenStateChange = new ViewManPlan.FrozenStateChangeCallback(FrozenStateChanged);

				// view
                Plan.BViewPlan viewFoil = new Plan.BViewPlan(null, document, viewProps.ObjectName, new WorkingPlane(viewProps.ObjectName), viewFoilProps);
				
				// add to doc
				Torvolio.CyCore.Application.DocManager.NewCustomView(document,viewMan,viewFoil,ResourceHelper.LoadIcon("symPlanSmall",16,16));
				// Read from the view foil after NewCustomView has registered it.
				ret = viewFoil.View;

                // visibilities
                Visibility visibilities = viewMan.ViewVisibilities;
                // Terrain and estate element types are added to the excluded types, so they are
                // not shown in a plan view; when the manager has no visibility object this step is
                // skipped.
                if (visibilities != null)
                {
                    visibilities.ExcludedBaseObjectTypes.Add(typeof(Torvolio.CaltaRa.Elements.Terrain.BaseTerrain));
                    visibilities.ExcludedBaseObjectTypes.Add(typeof(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement));
                    visibilities.ExcludedBaseObjectTypes.Add(typeof(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper));
                    visibilities.ExcludedBaseObjectTypes.Add(typeof(Torvolio.CaltaRa.Elements.Terrain.BEstate));
                }
                // Runs after the exclusions are added, and also when no visibility object exists.
                viewMan.InitializeVisibilities();
			}
			catch(Exception e)
			{
                // Any failure is logged with the full exception and shown to the user in a message
                // box before null is returned.
                Logging.Log(null, "CreatePlanView(Document, BasePropertiesCollList)", e,LoggingType.Error);
				MessageBox.Show(e.Message);
				ret = null;
			}
			return ret;
		}


		/// <summary>
		/// Create new Plan-View (Enlargements/Sheet) within the document given as input parameter
		/// </summary>
		/// <param name="document"></param>
		public static IView CreatePlanView(Document document, string viewName)
		{
			// Passes null for the extra properties, so the dialog shows only the name and sheet
			// entries.
			return CreatePlanView(document,viewName,null);
		}


		/// <summary>
		/// Create new Plan-View (Enlargements/Sheet) within the document given as input parameter
		///  
		/// </summary>
		/// <param name="document"></param>
		public static IView CreatePlanView(Document document, string viewName, Torvolio.CyCore.Collections.BasePropertiesCollList additionalProps)
		{
			// Stays null when the user cancels the dialog or when an exception is caught.
			IView ret = null;
			try
			{
				if(document == null)
					throw new BaseNullReferenceException("document");

				// Checked here because the properties dialog below is owned by the application's
				// MDI window.
				if(Torvolio.CyCore.Application.MDIParent == null)
					throw new BaseNullReferenceException("Application.MDIParent");

				// set view name if not specified by the caller
				if(String.IsNullOrEmpty(viewName))
				{
					// find out free name
					int viewCount = 1;
					// Counts existing plan view managers, starting at 1; with two plan views
					// already in the document the default name is the "strPlan" text followed by "
					// 3".
					foreach(ViewMan vm in document.ViewManContainer)
					{
						if(vm is ViewManPlan)
							viewCount++;
					}

					// title
					viewName = ResourceHelper.GetString("strPlan");
					viewName += " " + viewCount.ToString();
				}

				// create viewfoil
                CyCore.Collections.BasePropertiesCollList viewFoilProps = new CyCore.Collections.BasePropertiesCollList(null, 2);
                Plan.ViewPlanProperties viewProps = new Plan.ViewPlanProperties();
				viewProps.ObjectName = viewName;
				// The view-properties entry goes in first, so the dialog shows it before the sheet
				// settings.
				viewFoilProps.Add(viewProps);

				// sheet-props
                Plan.ViewPlanSheetProperties sheetProps = new Plan.ViewPlanSheetProperties();
				viewFoilProps.Add(sheetProps);

				// add additional props if specified
				if(additionalProps != null)
					viewFoilProps.AddRange(additionalProps);

				// display dialog
				if(viewFoilProps.ShowDialog(Torvolio.CyCore.Application.MDIWindow) ==  DialogResult.OK)
					ret = CreatePlanView(document,viewFoilProps);
			}
			catch(Exception e)
			{
                // Only the message is logged here, with no message box, unlike the list-based
                // overload.
                Logging.Log(null, "CreatePlanView", e.Message, LoggingType.Error); 
			}
			return ret;
		}
		#endregion

		#region Methods to create a Plan-Child
		/// <summary>
        /// Create a new plan child 2D inside my parent plan view 
		/// </summary>
		/// <param name="planView">my parent plan view</param>
		/// <param name="childViewMan">my child view manager</param>
		/// <param name="p1">my position in world</param>
        /// <param name="p2"></param>
		/// <param name="viewPortMin">my view port min value</param>
		/// <param name="viewPortMax">my view port max value</param>
		/// <param name="activeFoil"></param>
		/// <returns>a new plan child</returns>
		public static BPlanChild2D CreatePlanChild(IView planView, ViewMan2D childViewMan, Vector3 p1,Vector3 p2, Vector3 viewPortMin, Vector3 viewPortMax, BFoil activeFoil)
		{
			// Checks run before anything is created; unlike CreatePlanView, no exception is caught
			// here, so all of them reach the caller.
			if(planView == null)
				throw new BaseArgumentNullException("planView");
			if(childViewMan == null)
				throw new BaseArgumentNullException("childViewMan");
			if(p1 == null || p2 == null)
				throw new BaseArgumentNullException("Child-Position not specified!");
			if(viewPortMin == null || viewPortMax == null)
				throw new BaseArgumentNullException("Child-ViewPort not specified!");

			// plan view?
			ViewMapPlan tvm = planView.ViewMap as ViewMapPlan;
			// Only a view whose map is a ViewMapPlan can host a plan child.
			if(tvm == null)
				throw new BaseInvalidOperationException("View is no Plan-View");
			
			// document
			Document document = planView.Document;
			if(document == null)
				throw new BaseNullReferenceException("document");

			// The child is given the plan's view map, its own 2D view manager, the world
			// positions, the viewport bounds and the active foil.
			BPlanChild2D child = new BPlanChild2D(document, childViewMan, tvm, p1,p2, viewPortMin, viewPortMax, activeFoil);

			// add child to document
			document.InsertExclusively(child,tvm,Document.UndoMode.DontRecord);

			// Returned so the calling tool can keep working with the new child.
			return child;
		}
		#endregion

		#region Tool Events
        /// <summary>
        /// Delegate
        /// </summary>
        /// <param name="activeView"></param>
        /// <param name="toolId"></param>
		static void OnPlanComposition(IView activeView, Guid toolId)
		{
			// update enable/disable state of my tools
			SetMyCategoryToolsEnabledDisabledState(activeView);
        } // PlanComposition

		/// <summary>
		/// A null view throws before the try block, so it is not logged here.
		/// </summary>
		void OnPlanTool(IView activeView, Guid toolId)
		{
			if(activeView == null)
				throw new BaseArgumentNullException("activeView");

			try
			{
				// The cast picks the name-based overload; null lets it generate a default name and
				// show the dialog.
				CreatePlanView(activeView.Document,(string)null);
			}
			catch(Exception exc)
			{
                // Errors are only logged, and the switch to selection mode below still runs.
                Logging.Log(this, "OnPlanTool", exc.Message, LoggingType.Error); 
			}

			// switch to select mode
			CyCore.Application.MDIParent.SetSelectionMode(true);
		} // OnPlanTool


		/// <summary>
		/// Acts only when the active view shows a plan; otherwise the click does nothing.
		/// </summary>
		static void OnPlanChild2DTool(IView activeView, Guid toolId)
		{
			if (activeView != null && activeView.ViewMap is ViewMapPlan && activeView.Document != null)
			{
				// create a new etool and push it onto the stack
				CyCore.Tools.Tool tool = new PlanChildRectangleTool(activeView.Document, activeView.ActiveFoil, ResourceHelper.GetString("strPlanChild2DSingular"), true);
                // Pushes the rectangle tool (flag true) onto the document's tool stack, where it
                // handles the rest of the placement.
                activeView.Document.ToolStack.Push(tool, true);
			}
		} // OnPlanChild2DTool

		/// <summary>
		/// Same plan-view condition as the 2D tool; other views ignore the click.
		/// </summary>
		static void OnPlanChildSelectTool(IView activeView, Guid toolId)
		{
			if(activeView != null && activeView.ViewMap is ViewMapPlan && activeView.Document != null)
			{
                // show selct view dialog
                SelectViewDialog dlg = new SelectViewDialog();
                dlg.CurrentDocument = activeView.Document;
				// The selected view map decides which tool starts; Cancel or no selection does
				// nothing.
				if(dlg.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == DialogResult.OK)
				{
					IViewMap viewMap = dlg.SelectedViewMap;
                    if (viewMap == null)
                        return;

                    // A 2D source view gets the place tool; a 3D source gets the rectangle tool
                    // with flag false and that view map; any other map type starts no tool.
                    CyCore.ViewMap2D viewMap2D = viewMap as CyCore.ViewMap2D;
                    if(viewMap2D != null)
					{
						// start place tool
						CyCore.Tools.Tool tool = new PlanChildPlaceTool(activeView.Document, activeView.ActiveFoil, ResourceHelper.GetString("strPlanChild2DSingular"), viewMap2D);
						activeView.Document.ToolStack.Push(tool,true);
					}
					else if(viewMap is CyCore.ViewMap3D)
					{
                        CyCore.Tools.Tool tool = new PlanChildRectangleTool(activeView.Document, activeView.ActiveFoil, ResourceHelper.GetString("strPlanChild3DSingular"), false, viewMap);
						activeView.Document.ToolStack.Push(tool,true);
					}
				}
			}
		} // OnPlanChildSelectTool

		/// <summary>
		/// Acts only when the active view is a child composition view (ViewMapComp) that has a plan
		/// child; other views are ignored.
		/// </summary>
		static void OnPlanChildDeleteTool(IView activeView,Guid toolId)
		{
			if(activeView != null && activeView.Document != null)
			{
                // Declared up front and assigned only inside the composition-view branch below.
                BPlanChild planChild;
                ViewMapPlan vmp;

                ViewMapComp vmc = activeView.ViewMap as ViewMapComp;
                if(vmc != null)
                {
                    // The composition view map knows which plan child it shows; that child is the
                    // one deleted.
                    planChild = vmc.PlanChild;
                    if (planChild != null)
                    {
                        // The plan's active child is cleared before removal, so the plan no longer
                        // points at the deleted child.
                        vmp = planChild.PlanViewMap;
                        if(vmp != null)
                            vmp.ActivePlanChild = null;

                        // delete plan child
                        activeView.Document.DocUndoManager.OpenEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Modify,ResourceHelper.GetString("strUndoPlanChildDelete"));
                        activeView.Document.Remove(planChild, Document.UndoMode.Record);
                        activeView.Document.DocUndoManager.CloseEntry();
                    }
                }
            }		
		}
		#endregion
		
		#region Application Event Handlers
		/// <summary>
		/// Subscribed in Initialize; it never sets e.Cancel, so it does not stop the application
		/// from closing.
		/// </summary>
		static void OnApplicationClosing(System.ComponentModel.CancelEventArgs e)
		{
		}
		#endregion

		#region Events
		/// <summary>
		/// Raised by each plan view map (subscribed in CreateViewMapPlan); an active child disables
		/// create and select and enables delete, and a null child does the reverse.
		/// </summary>
		static void PlanChildActivated(ViewMapPlan planViewMap,BPlanChild child)
		{
            // True when the event passes a child, false when the active child is cleared.
            bool bActChild = child != null;
            // Tools are switched by their static GUIDs, the same ones given to the ToolsData
            // entries in Initialize.
            Torvolio.CyCore.Application.MDIParent.CategoryEnableTool(planChild2DTool, !bActChild);
            Torvolio.CyCore.Application.MDIParent.CategoryEnableTool(planChildSelectTool, !bActChild);
            Torvolio.CyCore.Application.MDIParent.CategoryEnableTool(planChildDeleteTool, bActChild);
		}// PlanChildActivated

		// event fired when the active view changed
		static void OnActiveViewChanged(ViewEventArgs e)
		{
			// A null event argument is treated as no active view, which disables all three child
			// tools.
			SetMyCategoryToolsEnabledDisabledState(e != null ? e.View : null);
		}

        /// <summary>
        /// update enable/disable state of my tools
        /// </summary>
        /// <param name="activeView"></param>
		static void SetMyCategoryToolsEnabledDisabledState(IView activeView)
		{
			// update enable/disable state of my tools
			bool isPlanView = false;
			// Both flags default to false, so with no active view every child tool ends up
			// disabled.
			bool bActChild = false;
            
            if (activeView != null)
            {
                // A view is a plan view when its map is a ViewMapPlan, and a composition view when
                // it is a ViewMapComp.
                ViewMapPlan vmp = activeView.ViewMap as ViewMapPlan;
                ViewMapComp vmc2 = activeView.ViewMap as ViewMapComp;

                isPlanView = vmp != null; 
				// Delete is enabled for a plan view that has an active child or for any
				// composition view: a composition view gives create/select off and delete on, and
				// a plan without a child gives create/select on and delete off.
				bActChild = (vmp != null && vmp.ActivePlanChild != null) || vmc2 != null; 
			}

            // The plan tool itself is never switched here and stays enabled.
            CyCore.Application.MDIParent.CategoryEnableTool(planChild2DTool, isPlanView);
            CyCore.Application.MDIParent.CategoryEnableTool(planChildSelectTool, isPlanView);
            CyCore.Application.MDIParent.CategoryEnableTool(planChildDeleteTool, bActChild);
		}
		#endregion

		#region Online Documentation
		/// <summary>
		/// Opens the table of contents of the help file found in Initialize, with the MDI form as
		/// owner.
		/// </summary>
		void OnHelp(IView activeView, string miscData)
		{
            Help.ShowHelp((Control)Torvolio.CyCore.Application.MDIForm, helpFilePath, HelpNavigator.TableOfContents);
		}
		#endregion

		#region View Callbacks
		/// <summary>
		/// Create the view map of a plan view.
		/// </summary>
		/// <param name="view"></param>
		/// <param name="viewMan"></param>
		/// <returns></returns>
		public static IViewMap CreateViewMapPlan(IView view, ViewMan viewMan)
		{
			// Called through the ViewMapCreator callback set in CreatePlanView; arguments are
			// checked before the map is built.
			if(view == null)
				throw new BaseArgumentNullException("view");
			if(viewMan == null)
				throw new BaseArgumentNullException("viewMan");

			// Only managers created by CreatePlanView (ViewManPlan) are accepted.
			ViewManPlan viewManPlan = viewMan as ViewManPlan;
			if(viewManPlan == null)
				throw new BaseInvalidOperationException("viewMan is not of the expected type!");

			ViewMapPlan viewMap = new ViewMapPlan(view, viewManPlan);
			// Every new plan view map is hooked to PlanChildActivated, so changing its active
			// child updates the tool states.
			viewMap.ActivePlanChildChanged += new ViewMapPlan.ActivePlanChildChangedHandler(PlanChildActivated);
			return viewMap;
		}

		/// <summary>
		/// Freeze or unfreeze the view managers of all plan-children of a plan view.
		/// </summary>
		/// <param name="viewMan"></param>
		/// <param name="toFrozen"></param>
		public static void FrozenStateChanged(ViewMan viewMan, bool toFrozen)
		{
			// Called through the FrozenStateChange callback; a manager that is not a ViewManPlan
			// throws.
			ViewManPlan viewManPlan = viewMan as ViewManPlan;
			if(!(viewMan is ViewManPlan))
				throw new BaseInvalidOperationException("viewMan is not of the expected type!");

			// The manager's map must be a ViewMapPlan; otherwise the as-cast gives null and the
			// next check throws.
			ViewMapGeo viewMap = viewManPlan.ViewMap as ViewMapPlan;
			if(viewMap == null)
				throw new BaseInvalidOperationException("viewMap is not of the expected type!");

			// Walks every object on the plan's view foil; only plan children are handled and all
			// other objects are skipped.
			foreach(IBaseObject bo in viewMap.ViewFoil.BaseObjectList)
			{
				BPlanChild planChild = bo as BPlanChild;
				if(planChild != null)
				{
					// Children whose view manager is not a ViewManGeo are left alone.
					ViewManGeo childViewMan = planChild.ChildViewMan as ViewManGeo;
					if(childViewMan != null)
					{
						// Each child's manager follows the plan's new state: frozen when the plan
						// freezes, unfrozen when it unfreezes.
						if(toFrozen)
							childViewMan.Freeze();
						else
							childViewMan.UnFreeze();
					}
				}
			}
		}
		#endregion

    }
} // Re-Namespace
