/*
 * Registers a stair object type with the host, builds a ribbon category for it and adds pages to
 * its properties dialog. The constructor fills a static image list and records the index of each
 * bitmap in static fields, which Initialize later assigns to the category and tool buttons.
 * Initialize registers BaseStair, adds one menu tool with three submenu tools and subscribes to
 * the static BaseProperties.AddingDialogPages event. Each submenu handler stores the chosen menu
 * in the static currStairMenu and pushes a drawing tool onto the document's tool stack. When a
 * stair properties dialog is built, NewDialogCategoriaBaseObject reads currStairMenu to pick the
 * dialog title, then adds the property pages in a fixed order.
 */
using System;
using System.Reflection;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Principal;
using Torvolio.CyCore.Persistence;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Transforms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Collections;
using Torvolio.CaltaRa.Elements.Sections;
using Torvolio.CaltaRa.Elements.Styles;
using Torvolio.CaltaRa.Elements.Managers;
using Torvolio.CaltaRa.Elements.Constructors;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CyPlugIn;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CyGUI.GridControlClasses;



namespace Torvolio.PlugIns.StairConstruction
{
    /// <summary>
    /// Initialize reads the image indices that the constructor sets, so an instance must be
    /// constructed before its Initialize is called.
    /// </summary>
    [Serializable()]
    public class StairConstruction : IPlugIn
    {
        // Kategorie-Icon und Tools-Icons sind jetzt in einer gemeinsamen Image-Liste untergebracht
        private static ImageList CategoryAndToolsImageList = new ImageList();

        // Indizies für Bilder holen
        private static int NormalBildindex = 0;
        /// <summary>
        /// Each index stays 0 until the constructor adds its bitmap. Because the fields are static,
        /// every instance shares them and the last constructor to run sets them.
        /// </summary>
        private static int StairBildindex = 0;
        private static int S2pBildindex = 0;
        private static int EpBildindex = 0;
        private static int LpBildindex = 0;
        private static int PlusLandingBildindex = 0;

        // Typ der Treppe festlegen
        private static eStairMenuType currStairMenu = eStairMenuType.s2Points;

        /// <summary>
        /// The resource strings are read once, when the instance is created, and the properties
        /// below return these cached values.
        /// </summary>
        private readonly string _name = ResourceHelper.GetString("PlugInName");
        private readonly string _description = ResourceHelper.GetString("PlugInDescription");
        private readonly string _author = ResourceHelper.GetString("PlugInAuthor");
        /// <summary>
        /// Taken from the version in the executing assembly's metadata, so it changes whenever the
        /// assembly version changes.
        /// </summary>
        private readonly string _version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Images.Add returns the position of the new image. On an emptied list the six indices
        /// become 0 to 5 in the order the bitmaps are added: Normal 0, Stair 1, S2p 2, Ep 3, Lp 4,
        /// PlusLanding 5.
        /// </summary>
        public StairConstruction()
        {
            #region "Icons für Menü"

            // Magenta pixels are drawn as transparent. The same colour is passed to every Add call
            // below.
            CategoryAndToolsImageList.TransparentColor = Color.Magenta;
            // The list is static. Without Clear, a second instance would append six more images
            // and the indices would start at 6.
            CategoryAndToolsImageList.Images.Clear();
            // Bitmap(Type, string) loads a manifest resource from the assembly of the given type,
            // with the name scoped by that type's namespace. A missing resource throws, and the
            // plug-in is then not constructed.
            Bitmap newBmp = new Bitmap(typeof(StairConstruction), "Images.germassi.bmp");
            NormalBildindex = CategoryAndToolsImageList.Images.Add(newBmp, CategoryAndToolsImageList.TransparentColor);

            // zusätzliche Bilder holen
            newBmp = new Bitmap(typeof(StairConstruction), "Images.germassi.bmp");
            // The same bitmap is loaded again, so the category, the stair menu and the two-point
            // submenu show one picture under three separate indices.
            StairBildindex = CategoryAndToolsImageList.Images.Add(newBmp, CategoryAndToolsImageList.TransparentColor);
            newBmp = new Bitmap(typeof(StairConstruction), "Images.germassi.bmp");
            S2pBildindex = CategoryAndToolsImageList.Images.Add(newBmp, CategoryAndToolsImageList.TransparentColor);

            // Icon for the polygonal-stair submenu (EpBildindex).
            newBmp = new Bitmap(typeof(StairConstruction), "Images.polyho.bmp");
            EpBildindex = CategoryAndToolsImageList.Images.Add(newBmp, CategoryAndToolsImageList.TransparentColor);

            // Icon for the landing-stair submenu (LpBildindex).
            newBmp = new Bitmap(typeof(StairConstruction), "Images.lpodmass.bmp");
            LpBildindex = CategoryAndToolsImageList.Images.Add(newBmp, CategoryAndToolsImageList.TransparentColor);

            // PlusLandingBildindex receives index 5, but Initialize does not assign it to any
            // tool.
            newBmp = new Bitmap(typeof(StairConstruction), "Images.upodmass.bmp");
            PlusLandingBildindex = CategoryAndToolsImageList.Images.Add(newBmp, CategoryAndToolsImageList.TransparentColor);

            #endregion
        }

        #region IPlugIn Members

        /// <summary>
        /// Registers the object type first, then the ribbon category and tools, and finally the
        /// dialog-page handler.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            #region "..."

            // Definition und statische Registrierung der BaseObjects
            string subCategory = ResourceHelper.GetString("strCategory");
            // The localized subcategory name links three things: the registration, the palette
            // category lookup, and the objectType/objectName pair added to that category.
            Type objectType = typeof(BaseStair);
            String objectName = ResourceHelper.GetString("strStairs");            
            // Registers BaseStair with the host under the localized subcategory and display name.
            plugInHost.RegisterBaseObjectType(subCategory, objectType, objectName, true);

            // Default-Instanz zum öffnen der Eigenschaftendialoge
            plugInHost.RegisterBasePropertiesObject(new BaseStairProperties(typeof(BaseStair), 0));
            // Zuweisen des Strukturtyps an die übergeordnete Kategorie (für das Palettefenster)
            BaseObjectCategory category = AECManager.SubtractionElements.FindCategoryByName(subCategory, false);
            // If no subtraction-element category has this name, the type is still registered with
            // the host but is not added to that palette category.
            if (category != null)
            {
                // Adds the same type and display name that were registered with the host.
                category.BaseObjectTypes.Add(objectType, objectName);
            }
            #endregion

            #region "Meune-Buttons erzeugen "

            //1. Die Konstruktionshauptgruppe wird nach Laden des PlugIns in die Masterliste eingefügt
            CategoryToolsData ct = new CategoryToolsData(ResourceHelper.GetGuid("StairConstruction"));
            // Links the category back to this plug-in instance.
            ct.CategoryPlugIn = this;

            // The category and every tool below index into this one shared static list.
            ct.CategoryAndToolsImageList = CategoryAndToolsImageList;
            ct.CategoryImageIndex = NormalBildindex;
            ct.CategoryName = ResourceHelper.GetString("CategoryName");
            ct.CategoryToolTipText = ct.CategoryName;
            // The list must exist before myToolsData is added to it further down.
            ct.CategoryTools = new ToolsDataList();

            //2. Die Tool-Gruppe des PlugIns wird geladen, die Icons, BaseType, 
            //   Menutexte und Tippstellen definiert
            // Submenüs der Tool-Gruppe
            // in eine Liste der Master-Tool-Gruppe einfügen
            ToolsData myToolsData = new ToolsData(ResourceHelper.GetGuid("StairConObject"));
            // The tool name and the tooltip come from the same resource string.
            myToolsData.ToolName = ResourceHelper.GetString("StairConObject");
			myToolsData.ToolType = ToolsData.TypeOfTool.Menu;
            myToolsData.ToolImageIndex = StairBildindex;
            myToolsData.ToolTipText = myToolsData.ToolName;
			// Binds the menu tool to BaseStair with index 0, the same 0 passed to the default
			// BaseStairProperties instance above.
			myToolsData.AttachToBaseObjectType(typeof(BaseStair),0);
            myToolsData.SubOrHowTools = new ToolsDataList(); // sonst sind subtools null
            // Only the menu tool goes into the category. The three submenus are added to its
            // SubOrHowTools list.
            ct.CategoryTools.Add(myToolsData);

            //3. Die Submenüs der Tool-Gruppe des PlugIns werden geladen, die Icons,
            //   Menutexte und Tippstellen definiert
            // OnClick-Handler der einzelnen Submenu-Tools 
            // in die Submenü-Liste einfügen
            ToolsData submenu1 = new ToolsData(ResourceHelper.GetGuid("StairConObjectHow1"));
			// Each submenu has its own resource GUID and its own static click handler. The handler
			// records the menu choice in currStairMenu, which later sets the dialog title.
			submenu1.ToolType = ToolsData.TypeOfTool.Menu;
            submenu1.ToolName = ResourceHelper.GetString("StairConObjectHow1");
            submenu1.ToolTipText = submenu1.ToolName;
            submenu1.ToolImageIndex = S2pBildindex;
            // Two-point stair: sets currStairMenu to s2Points.
            submenu1.ToolClickHandler = new ToolClickEventHandler(on2Pointsstair);
            myToolsData.SubOrHowTools.Add(submenu1);

            ToolsData submenu2 = new ToolsData(ResourceHelper.GetGuid("StairConObjectHow2"));
			submenu2.ToolType = ToolsData.TypeOfTool.Menu;
            submenu2.ToolName = ResourceHelper.GetString("StairConObjectHow2");
            submenu2.ToolTipText = submenu2.ToolName;
            submenu2.ToolImageIndex = EpBildindex;
            // Polygonal stair: sets currStairMenu to sEinpunkt.
            submenu2.ToolClickHandler = new ToolClickEventHandler(onPolygonalStair);
            myToolsData.SubOrHowTools.Add(submenu2);

            ToolsData submenu3 = new ToolsData(ResourceHelper.GetGuid("StairConObjectHow3"));
			submenu3.ToolType = ToolsData.TypeOfTool.Menu;
            submenu3.ToolName = ResourceHelper.GetString("StairConObjectHow3");
            submenu3.ToolTipText = submenu3.ToolName;
            submenu3.ToolImageIndex = LpBildindex;
            // Landing stair: sets currStairMenu to sVier and uses StairLandingTool.
            submenu3.ToolClickHandler = new ToolClickEventHandler(onLandingStair);
            myToolsData.SubOrHowTools.Add(submenu3);

            // Register the Data added to the category
            plugInHost.CategoryAddTools(ct, ApplicationRibbonTabs.Plugins, BuildingRibbonGroups.Construction.ToString());
            #endregion
                             
			#region "Handler für Ereignis in den Eigenschaften einer Treppenstruktur (BaseStair)"
            
			// The event is static and the handler is added with +=. Each Initialize call adds one
			// more subscription, and each subscription adds its own set of pages to every stair
			// dialog.
			BaseProperties.AddingDialogPages += new AddDialogPagesEventHandler(NewDialogCategoriaBaseObject);
			#endregion
        }

        /// <summary>
        /// Releases nothing. The static image list, the static state and the event subscription
        /// remain after Dispose.
        /// </summary>
        public void Dispose()
        {
        }

        /// <summary>
        /// The four IPlugIn properties below return the values fixed at construction.
        /// </summary>
        public string Description
        {
            get { return _description; }
        }

        public string Author
        {
            get { return _author; }
        }

        public string Name
        {
            get { return _name; }
        }

        public string Version
        {
            get { return _version; }
        }

        #endregion

// -------------------------------------------------------------

        private static void NewDialogCategoriaBaseObject(object sender, AddDialogPagesEventArgs e)
        {
            // Runs for every BaseProperties dialog that raises AddingDialogPages, but only acts on
            // BaseStairProperties. Any other sender leaves the dialog unchanged.
            if (sender is BaseStairProperties)
            {
                // The is-check above ensures this cast is not null.
                BaseStairProperties cpo = sender as BaseStairProperties;

                // True only for Stahltreppe and Holztreppe. Gewendelt, Abbiegend and any other
                // stair type leave it false.
                bool isHelixOrMount = false;
               if(cpo.StairType == eStairType.Stahltreppe || cpo.StairType == eStairType.Holztreppe)
                {
                    isHelixOrMount = true;
                }
                else if (cpo.StairType == eStairType.Gewendelt || cpo.StairType == eStairType.Abbiegend)
               {
                    isHelixOrMount = false;
                }

                #region "Titel je Struktur und Menu"
                 

                // The title follows the last submenu clicked in any view, not the way this stair
                // was created. Before any click it is s2Points, the initial value. There is no
                // default case, so any other value keeps the existing title.
                switch (currStairMenu)
                {
                    case eStairMenuType.s2Points:
                        e.PageDialog.Text = ResourceHelper.GetString("StairConObjectHow1");
                        break;
                    case eStairMenuType.sEinpunkt:
                        e.PageDialog.Text = ResourceHelper.GetString("StairConObjectHow2");
                        break;
                    case eStairMenuType.sVier:
                        e.PageDialog.Text = ResourceHelper.GetString("StairConObjectHow3");
                        break;

                }
                #endregion


                #region "Stilseite"

                // Style Page 
                BaseStairPropertiesPage streifenDialogCategoriaStyle = new BaseStairPropertiesPage();
                // Binds the page to this properties object. Each page below is bound to the same
                // cpo.
                streifenDialogCategoriaStyle.SetDataReference(cpo);
                // Each page goes under the parent node when there is one, otherwise into the
                // container. The order of the Add calls gives the page order: style, material,
                // optional landings, handrail 1, handrail 2, aperture.
                if (e.ParentPageNode != null)
                    //Hier wird die Stilseite eingefügt
                    e.ParentPageNode.PageNodes.Add(streifenDialogCategoriaStyle);
                else // this is when we do not know who will be the parent
                    e.PageContainer.PageNodes.Add(streifenDialogCategoriaStyle);

                #endregion



                #region "Materieseite für die Treppe"

                // Material Page 
                StairStructurePage streifenDialogCategoriaMaterial = new StairStructurePage(isHelixOrMount);
                // The material page receives the stair-type flag computed above.
                streifenDialogCategoriaMaterial.SetDataReference(cpo);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(streifenDialogCategoriaMaterial);
                else 
                    e.PageContainer.PageNodes.Add(streifenDialogCategoriaMaterial);

                #endregion

                #region "Seite für Lauf und Abbiegeteile"
                // Lauf und Abbiegeteile Page (nur für M und H Treppen)
                if (isHelixOrMount)
                {
                    // Added only for Stahltreppe and Holztreppe. For every other type the dialog
                    // has five pages.
                    StairLandingPage streifenDialogCategoriaStairLanding = new StairLandingPage();
                    streifenDialogCategoriaStairLanding.SetDataReference(cpo);
                    // Only this page has its title set here, from a resource string.
                    streifenDialogCategoriaStairLanding.Text = ResourceHelper.GetString("strLandings");
                    if (e.ParentPageNode != null)
                        e.ParentPageNode.PageNodes.Add(streifenDialogCategoriaStairLanding);
                    else
                        e.PageContainer.PageNodes.Add(streifenDialogCategoriaStairLanding);
                }

                #endregion

                #region "Geländerdialog"

                // Handrail 1 Page 
                StairHandrailPage streifenDialogCategoriaHandrail = new StairHandrailPage(true);
                // Both handrail pages are built from the same class and differ only in the
                // constructor flag, true for the first and false for the second.
                streifenDialogCategoriaHandrail.SetDataReference(cpo);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(streifenDialogCategoriaHandrail);
                else // this is when we do not know who will be the parent
                    e.PageContainer.PageNodes.Add(streifenDialogCategoriaHandrail);

                // Handrail 2 Page 
                StairHandrailPage streifenDialogCategoriaHandrail2 = new StairHandrailPage(false);
                streifenDialogCategoriaHandrail2.SetDataReference(cpo);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(streifenDialogCategoriaHandrail2);
                else // this is when we do not know who will be the parent
                    e.PageContainer.PageNodes.Add(streifenDialogCategoriaHandrail2);

                #endregion

                #region "Öffnungsseite"

                // Aperture Page 
                StairAperturePage streifenDialogCategoriaAperture = new StairAperturePage();
                // The aperture page is always the last page added.
                streifenDialogCategoriaAperture.SetDataReference(cpo);
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(streifenDialogCategoriaAperture);
                else // this is when we do not know who will be the parent
                    e.PageContainer.PageNodes.Add(streifenDialogCategoriaAperture);

                #endregion
            }
        }

            #region " Methoden für die einzelnen Submenüs"

        /// <summary>
        /// Does nothing, and leaves currStairMenu unchanged, when the view is null, is not a
        /// graphic view, or has no document.
        /// </summary>
        private static void on2Pointsstair(IView view, Guid toolGuid)
        {
            // Grafische Ansicht?
            if (view != null && view.IsGraphicView)
            {
                // Document verarbeiten - Treppe einfügen
                // Neues Tool auf den ToolStack legen
                if (view.Document != null)
                {
                    System.Diagnostics.Trace.WriteLine(" > Menuklick: Stair 2 Points");
                    // Set before the tool is pushed, so any properties dialog built afterwards is
                    // titled for the two-point menu.
                    currStairMenu = eStairMenuType.s2Points;
                    // Starts the stair tool on the view's active foil with the TwoPoints cursor
                    // and a localized undo text. The fourth argument is null.
                    Tool newTool = new StairTool(view.Document,
												 view.ActiveFoil,
                                                 ResourceHelper.GetString("strUndoTextStair2Points"),
                                                 null,
												 Tool.ExclusiveMode.Normal,
                                                 StairTool.CursorType.TwoPoints);

                    System.Diagnostics.Trace.WriteLine(" > New Tool : Tool polygonal Stair");
                    // Pushes the new tool onto the document's tool stack.
                    view.Document.ToolStack.Push(newTool, true);
                }
            }
        }

        /// <summary>
        /// Uses the same guards as the two-point handler. It differs only in the menu value, the
        /// undo text and the TapeWorm cursor.
        /// </summary>
        private static void onPolygonalStair(IView view, Guid toolGuid)
        {
            if (view != null && view.IsGraphicView)
            {
                if (view.Document != null)
                {
                    System.Diagnostics.Trace.WriteLine(" > Menuklick: polygonal Stair");
                    // sEinpunkt selects the StairConObjectHow2 dialog title.
                    currStairMenu = eStairMenuType.sEinpunkt;
                    Tool newTool = new StairTool(view.Document,
												 view.ActiveFoil, 
                                                 ResourceHelper.GetString("strUndoTextPolygonalStairs"), 
                                                 null, 
												 Tool.ExclusiveMode.Normal, 
                                                 StairTool.CursorType.TapeWorm);

                    System.Diagnostics.Trace.WriteLine(" > New Tool : Tool polygonal Stair");
                    view.Document.ToolStack.Push(newTool, true);
                }
            }
        }
        /// <summary>
        /// Creates a StairLandingTool but passes a cursor value from StairTool.CursorType, here
        /// TapeWorm.
        /// </summary>
        private static void onLandingStair(IView view, Guid toolGuid)
        {
            if (view != null && view.IsGraphicView)
            {
                if (view.Document != null)
                {
                    System.Diagnostics.Trace.WriteLine(" > Menuklick: landing Stair");
                    // sVier selects the StairConObjectHow3 dialog title.
                    currStairMenu =  eStairMenuType.sVier;
                    Tool newTool = new StairLandingTool(view.Document,
														view.ActiveFoil,
                                                        ResourceHelper.GetString("strUndoTextLandingStairs"), 
                                                        null, 
														Tool.ExclusiveMode.Normal, 
                                                        StairTool.CursorType.TapeWorm);

                    System.Diagnostics.Trace.WriteLine(" > New Tool : Tool landing Stair");
                    view.Document.ToolStack.Push(newTool, true);
                }
            }
        }
    #endregion
    }
}
