/*
 * Adds stair construction to a host application as a plug-in. The constructor loads six embedded
 * bitmaps into a static image list and remembers their indices. Initialize registers BaseStair as
 * a base object type and builds one ribbon category holding a single stair tool with three
 * drawing-mode sub tools. It then subscribes to the static BaseProperties.AddingDialogPages event.
 * Each sub tool's click handler stores the chosen mode in the static _StairMenuType field and
 * pushes a new drawing tool onto the document's tool stack. The dialog-page handler later reads
 * that field to title the property dialog and fills its page tree.
 */
#region CGS - C#/CyCore Usings

using System;
using System.Diagnostics;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;


using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Dialogs;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Tools;
using Torvolio.CyPlugIn;
using Torvolio.CyCore.PlugIn;

using Torvolio.CyMath;






using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;


using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Stair;


#endregion

namespace Torvolio.PlugIns.StairConstruction
{
    /// <summary>
    /// Plug-in entry class; its image indices, image list and menu mode are static, so every
    /// instance and the static click and dialog handlers share one copy of them.
    /// </summary>
    [Serializable]
    public class StairConstruction : IPlugIn
    {
        #region CGS - Konstruktoren

        /// <summary>
        /// Konstruktor des Stair Construction PlugIn's
        /// </summary>
        public StairConstruction()
        {
            // The list is static, so Clear keeps a second construction from appending duplicates;
            // after clearing, the six Adds below return indices 0 to 5 in order, and each passes
            // Magenta so those pixels become transparent.
            _ConstructionImageList.TransparentColor = System.Drawing.Color.Magenta;
            _ConstructionImageList.Images.Clear();


            // Bitmap(Type, string) loads an embedded resource whose name is combined with the
            // namespace of the given type; this first image gets index 0 and becomes the category
            // image in Initialize.
            var bmpImg1 = new Bitmap(typeof(StairConstruction), "Images.germassi.bmp");
            _ConstructionImageIndex = _ConstructionImageList.Images.Add(bmpImg1, _ConstructionImageList.TransparentColor);
            // The same resource is loaded again as separate entries, giving index 1 for the
            // top-level stair tool and index 2 for the two-point sub tool.
            bmpImg1 = new Bitmap(typeof(StairConstruction), "Images.germassi.bmp");
            StairConstructionImageIndex = _ConstructionImageList.Images.Add(bmpImg1, _ConstructionImageList.TransparentColor);
            bmpImg1 = new Bitmap(typeof(StairConstruction), "Images.germassi.bmp");
            StairConstructionIcoImageIndex = _ConstructionImageList.Images.Add(bmpImg1, _ConstructionImageList.TransparentColor);

            // Indices 3 and 4 go to the polygonal and landing sub tools in Initialize; index 5 is
            // stored in the last field.
            bmpImg1 = new Bitmap(typeof(StairConstruction), "Images.polyho.bmp");
            StairConstructionPolyhoIcoImageIndex = _ConstructionImageList.Images.Add(bmpImg1, _ConstructionImageList.TransparentColor);
            bmpImg1 = new Bitmap(typeof(StairConstruction), "Images.lpodmass.bmp");
            StairConstructionLPodmassIcoImageIndex = _ConstructionImageList.Images.Add(bmpImg1, _ConstructionImageList.TransparentColor);
            bmpImg1 = new Bitmap(typeof(StairConstruction), "Images.upodmass.bmp");
            StairConstructionUPodmassIcoImageIndex = _ConstructionImageList.Images.Add(bmpImg1, _ConstructionImageList.TransparentColor);

        }

        #endregion

        #region CGS - IPlugIn Member

        /// <summary>
        /// Field initializers run before the constructor body, so these texts are read from
        /// resources once per instance and returned unchanged by the properties below.
        /// </summary>
        private readonly string _PlugInName = ResourceHelper.GetString("PlugInName");
        private readonly string _PlugInDescription = ResourceHelper.GetString("PlugInDescription");
        private readonly string _PlugInAuthor = ResourceHelper.GetString("PlugInAuthor");
        /// <summary>
        /// Taken from the assembly that contains this class, so the version follows this plug-in's
        /// assembly rather than the host's.
        /// </summary>
        private readonly string _PlugInVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();



        /// <summary>
        /// Initialisiert das Add-In.
        /// </summary>
        /// <param name="plugInHost">
        /// Innerhalb der Initialize-Methode fügen Sie alle Kategen und Tools Ihres 
        /// Add-In's in der Programmoberfläche ein.
        /// </param>
        public void Initialize(IPlugInHost plugInHost)
        {
            // Register Base Objects to Organizer
            var catName = ResourceHelper.GetString( "strCategory" );
            // The same type is later attached to the stair tool, which ties the tool to the object
            // type registered here.
            var ctype = typeof( BaseStair );
            var stype = ResourceHelper.GetString( "strStairs" );
            plugInHost.RegisterBaseObjectType( catName, ctype, stype, true );
            // A BaseStairProperties instance is the sender that the dialog-page handler below
            // waits for.
            plugInHost.RegisterBasePropertiesObject( new BaseStairProperties(typeof(BaseStair),0) );

            // If no subtraction-element category matches this name, the lookup gives null and the
            // type is only registered with the host, not added to such a category.
            var cat = AECManager.SubtractionElements.FindCategoryByName( catName, false );
            if ( cat != null ) cat.BaseObjectTypes.Add( ctype, stype );

            // Container for the ribbon category; it receives the static image list, so every
            // ImageIndex set below refers to the indices filled in by the constructor.
            var groupPlugInContainer = new CategoryToolsData( ResourceHelper.GetGuid( "StairConstruction" ) );
            groupPlugInContainer.CategoryPlugIn = this;
            groupPlugInContainer.CategoryAndToolsImageList = _ConstructionImageList;
            groupPlugInContainer.CategoryImageIndex = _ConstructionImageIndex;
            groupPlugInContainer.CategoryName = ResourceHelper.GetString( "CategoryName" );
            groupPlugInContainer.CategoryToolTipText = groupPlugInContainer.CategoryName;
            groupPlugInContainer.CategoryTools = new ToolsDataList();

            // The single top-level stair tool; it gets no click handler here, only its three
            // children do.
            var noteToolData = new ToolsData( ResourceHelper.GetGuid( "StairConObject" ) );
            noteToolData.ToolName = ResourceHelper.GetString( "StairConObject" );
            noteToolData.ToolType = ToolsData.TypeOfTool.SubAndHowTools;
            noteToolData.ToolImageIndex = StairConstructionImageIndex;
            noteToolData.ToolTipText = noteToolData.ToolName;
            noteToolData.AttachToBaseObjectType( typeof(BaseStair), 0 );

            // The child list is created here, before the three sub tools below are added to it.
            noteToolData.SubOrHowTools = new ToolsDataList();
            groupPlugInContainer.CategoryTools.Add( noteToolData );

            // First create
            var firstSubOrHowElementData = new ToolsData( ResourceHelper.GetGuid( "StairConObjectHow1" ) );
            // The resource key How1 is used for this tool's name and again as the dialog title for
            // the two-point mode, so both texts stay the same.
            firstSubOrHowElementData.ToolType = ToolsData.TypeOfTool.SubAndHowTools;
            firstSubOrHowElementData.ToolName = ResourceHelper.GetString( "StairConObjectHow1" );
            firstSubOrHowElementData.ToolTipText = firstSubOrHowElementData.ToolName;
            firstSubOrHowElementData.ToolImageIndex = StairConstructionIcoImageIndex;
            firstSubOrHowElementData.ToolClickHandler += StairTool_ClickHandler1;
            noteToolData.SubOrHowTools.Add( firstSubOrHowElementData );

            // Second create
            var StairConstructionTool2HowElementData = new ToolsData( ResourceHelper.GetGuid( "StairConObjectHow2" ) );
            // Second mode, polygonal drawing: image index 3, handler 2, and the How2 key that also
            // titles the dialog for this mode.
            StairConstructionTool2HowElementData.ToolType = ToolsData.TypeOfTool.SubAndHowTools;
            StairConstructionTool2HowElementData.ToolName = ResourceHelper.GetString( "StairConObjectHow2" );
            StairConstructionTool2HowElementData.ToolTipText = StairConstructionTool2HowElementData.ToolName;
            StairConstructionTool2HowElementData.ToolImageIndex = StairConstructionPolyhoIcoImageIndex;
            StairConstructionTool2HowElementData.ToolClickHandler += StairTool_ClickHandler2;
            noteToolData.SubOrHowTools.Add( StairConstructionTool2HowElementData );

            // Third create
            var StairConstructionTool3HowElementData = new ToolsData( ResourceHelper.GetGuid( "StairConObjectHow3" ) );
            // Third mode, landing stairs: image index 4, handler 3, and the How3 key that also
            // titles the dialog for landing stairs.
            StairConstructionTool3HowElementData.ToolType = ToolsData.TypeOfTool.SubAndHowTools;
            StairConstructionTool3HowElementData.ToolName = ResourceHelper.GetString( "StairConObjectHow3" );
            StairConstructionTool3HowElementData.ToolTipText = StairConstructionTool3HowElementData.ToolName;
            StairConstructionTool3HowElementData.ToolImageIndex = StairConstructionLPodmassIcoImageIndex;
            StairConstructionTool3HowElementData.ToolClickHandler += StairTool_ClickHandler3;
            noteToolData.SubOrHowTools.Add( StairConstructionTool3HowElementData );

            // Called only after the whole category tree is built; the group is named by the enum
            // member's ToString text.
            plugInHost.CategoryAddTools( groupPlugInContainer, ApplicationRibbonTabs.Build,
                                         BuildingRibbonGroups.Stairs.ToString() );

            // Register AddingDialogPages-Event for AEC-StairProperties
            BaseProperties.AddingDialogPages += AECManager_AddingStairConstructionPages;
        }

        /// <summary>
        /// Gibt die Aufgaben für die Methode 'Dispose' frei.
        /// </summary>
        public void Dispose()
        {
            // Nothing to do
        }


        /// <summary>
        /// Gibt die Beschreibung des Add-In's zurück.
        /// </summary>
        public string Description
        {
            // Each getter returns a value fixed when the instance was created.
            get { return _PlugInDescription; }
        }

        /// <summary>
        /// Gibt den Author des Add-In's zurück.
        /// </summary>
        public string Author
        {
            get { return _PlugInAuthor; }
        }

        /// <summary>
        /// Gibt den Namen des Add-In's zurück.
        /// </summary>
        public string Name
        {
            get { return _PlugInName; }
        }

        /// <summary>
        /// Gibt die Versionsangabe des Add-In's zurück.
        /// </summary>
        public string Version
        {
            get { return _PlugInVersion; }
        }


        /// <summary>
        /// Called for every BaseProperties dialog; it acts only when the sender is a
        /// BaseStairProperties. It adds pages in a fixed order: base, structure, landing (landing
        /// types only), top handrail, bottom handrail and aperture. Every page is bound to the same
        /// properties object.
        /// </summary>
        private static void AECManager_AddingStairConstructionPages(object sender, AddDialogPagesEventArgs e)
        {

            if (sender is BaseStairProperties)
            {
                var properties = sender as BaseStairProperties;
                bool IsStairTypeLanding = false;
                // Sorts stair types into landing and non-landing. Straight and Lhandr are set to
                // false explicitly, and any value not listed keeps the initial false.
                switch (properties.StairType)
                {
                    case eStairType.Landing:
                    case eStairType.LandingLeft:
                    case eStairType.stStraight: case eStairType.stWinder: case eStairType.WinderStraight: // landing tool, structure page
                        IsStairTypeLanding = true;
                        break;
                    case eStairType.Straight:
                    case eStairType.Lhandr:
                        IsStairTypeLanding = false;
                        break;
                }

                // Landing stairs always get the landing title. For other stairs the title comes
                // from the tool clicked most recently, not from the edited stair. Editing an
                // existing stair shows whichever drawing mode was last chosen, or the two-points
                // title if no tool was clicked yet.
                switch (IsStairTypeLanding ? eStairMenuType.StairMenuLanding : _StairMenuType)
                {
                    // _StairMenuType only ever holds these three values here, so one case always
                    // sets the title. Example: a Straight stair edited after the polygonal tool
                    // was clicked gives false, so Polyward picks How2; a WinderStraight stair
                    // gives How3 whatever was clicked.
                    case eStairMenuType.StairMenu2Points:
                        e.PageDialog.Text = ResourceHelper.GetString("StairConObjectHow1");
                        break;
                    case eStairMenuType.StairMenuPolyward:
                        e.PageDialog.Text = ResourceHelper.GetString("StairConObjectHow2");
                        break;
                    case eStairMenuType.StairMenuLanding:
                        e.PageDialog.Text = ResourceHelper.GetString("StairConObjectHow3");
                        break;
                }
                // BaseProperties
                var BASE_DialogPage = new BaseStairPropertiesPage();
                // Each page below is added under ParentPageNode when the event supplies one,
                // otherwise at the root of the page container.
                BASE_DialogPage.SetDataReference(properties);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(BASE_DialogPage);
                else
                    e.PageContainer.PageNodes.Add(BASE_DialogPage);

                // Structure
                var STRUCTURE_DialogPage = new StairStructurePage(IsStairTypeLanding);
                STRUCTURE_DialogPage.SetDataReference(properties);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(STRUCTURE_DialogPage);
                else
                    e.PageContainer.PageNodes.Add(STRUCTURE_DialogPage);

                // Landing
                if (IsStairTypeLanding)
                {
                    // Only landing-type stairs get this page, and unlike the other pages its
                    // caption is set here from the strLandings resource.
                    var LANDING_DialogPage = new StairLandingPage();
                    LANDING_DialogPage.SetDataReference(properties);
                    LANDING_DialogPage.Text = ResourceHelper.GetString("strLandings");
                    if (e.ParentPageNode != null)
                        e.ParentPageNode.PageNodes.Add(LANDING_DialogPage);
                    else
                        e.PageContainer.PageNodes.Add(LANDING_DialogPage);
                }

                //Top Handrail
                var HANDRAIL_TOP_DialogPage = new StairHandrailPage(true);
                HANDRAIL_TOP_DialogPage.SetDataReference(properties);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(HANDRAIL_TOP_DialogPage);
                else
                    e.PageContainer.PageNodes.Add(HANDRAIL_TOP_DialogPage);

                //Bottom Handrail
                var HANDRAIL_BOTTOM_DialogPage = new StairHandrailPage(false);
                HANDRAIL_BOTTOM_DialogPage.SetDataReference(properties);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(HANDRAIL_BOTTOM_DialogPage);
                else
                    e.PageContainer.PageNodes.Add(HANDRAIL_BOTTOM_DialogPage);

                // Aperture
                var APERTURE_DialogPage = new StairAperturePage();
                // The aperture page is added last, so it follows the handrail pages in the tree.
                APERTURE_DialogPage.SetDataReference(properties);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(APERTURE_DialogPage);
                else
                    e.PageContainer.PageNodes.Add(APERTURE_DialogPage);
            }
        }
        #endregion

        #region Private Felder

        /// <summary>
        /// Indices into _ConstructionImageList, set by the constructor and read by Initialize to
        /// assign tool images.
        /// </summary>
        private static int _ConstructionImageIndex;
        private static int StairConstructionImageIndex;
        private static int StairConstructionIcoImageIndex;
        
        /// <summary>
        /// Indices 3, 4 and 5 of the image list, in the order the constructor adds them.
        /// </summary>
        private static int StairConstructionPolyhoIcoImageIndex;
        private static int StairConstructionLPodmassIcoImageIndex;
        private static int StairConstructionUPodmassIcoImageIndex;

        /// <summary>
        /// Written by the three click handlers and read by the dialog-page handler to choose the
        /// dialog title.
        /// </summary>
        private static eStairMenuType _StairMenuType = eStairMenuType.StairMenu2Points;
        /// <summary>
        /// Created once for the type and handed to the host in Initialize as the image list of the
        /// whole category.
        /// </summary>
        private static ImageList _ConstructionImageList = new ImageList();

        #endregion Private Felder

        /// <summary>
        /// Handler for Tool Click Event 
        /// </summary>
        /// <param name="view">view in which the tool was clicked</param>
        /// <param name="clickedToolId">Id of the clicked tool</param>
        private static void StairTool_ClickHandler1(IView view, Guid clickedToolId)
        {
            // Clicks outside a graphic view, or in a view without a document, are ignored and
            // leave the menu mode unchanged.
            if (view != null && view.IsGraphicView && view.Document != null)
            {
                Trace.WriteLine(" > Menuklick: Stair 2 Points");
                // The mode is stored before the tool is pushed, so the dialog handler sees the
                // matching mode when it builds pages later.
                _StairMenuType = eStairMenuType.StairMenu2Points;
                // A two-point stair tool working on the view's active foil, with its undo text
                // taken from the resources.
                Tool newTool = new StairTool(view.Document,
                                                view.ActiveFoil,
                                                ResourceHelper.GetString("strUndoTextStair2Points"),
                                                null,
                                                Tool.ExclusiveMode.ToolCapsulesAllOtherTools,
                                                StairTool.CursorType.TwoPoints
                                                );
                Trace.WriteLine(" > New Tool : Tool polygonal Stair");
                // The new tool goes onto the document's own tool stack, so it is tied to this
                // view's document.
                view.Document.ToolStack.Push(newTool, true);
            }
        }
        
        /// <summary>
        /// Same guard and sequence as handler 1, but it stores the polygonal mode and uses the
        /// TapeWorm cursor for drawing.
        /// </summary>
        private static void StairTool_ClickHandler2(IView view, Guid clickedToolId)
        {
            if (view != null && view.IsGraphicView && view.Document != null)
            {
                Trace.WriteLine(" > Menuklick: polygonal Stair");
                _StairMenuType = eStairMenuType.StairMenuPolyward;
                Tool newTool = new StairTool(view.Document,
                                                view.ActiveFoil,
                                                ResourceHelper.GetString("strUndoTextPolygonalStairs"),
                                                null,
                                                Tool.ExclusiveMode.ToolCapsulesAllOtherTools,
                                                StairTool.CursorType.TapeWorm
                                                );
                Trace.WriteLine(" > New Tool : Tool polygonal Stair");
                view.Document.ToolStack.Push(newTool, true);
            }
        }

        /// <summary>
        /// Uses StairLandingTool instead of StairTool, still with the TapeWorm cursor type. The
        /// stored landing mode matches the title that landing-type stairs get in any case.
        /// </summary>
        private static void StairTool_ClickHandler3(IView view, Guid clickedToolId)
        {
            if (view != null && view.IsGraphicView && view.Document != null)
            {
                Trace.WriteLine(" > Menuklick: landing Stair");
                _StairMenuType = eStairMenuType.StairMenuLanding;
                Tool newTool = new StairLandingTool(view.Document,
                                                view.ActiveFoil,
                                                ResourceHelper.GetString("strUndoTextLandingStairs"),
                                                null,
                                                Tool.ExclusiveMode.ToolCapsulesAllOtherTools,
                                                StairTool.CursorType.TapeWorm
                                                );
                Trace.WriteLine(" > New Tool : Tool landing Stair");
                view.Document.ToolStack.Push(newTool, true);
            }
        }
    }
}
