/*
 * Acts as the roof construction plug-in. The constructor loads toolbar bitmaps into one shared
 * image list and keeps their indices. Initialize takes the host and registers the roof, dormer,
 * roof window and solar panel object types. It also builds the tool tree, whose how-tools push
 * drawing tools onto the active document's tool stack, registers property objects and adds two
 * menu entries. Static event handlers hooked during construction and initialization handle roof
 * conversion, cursors and property dialog pages. The two menu handlers import a roof from XML
 * inside one undo entry and write a timber list report from the document's roofs.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Elements.Layer;
using Brivelin.CyAEC.Elements.Openings;
using Brivelin.CyAEC.Elements.Roof;
using Brivelin.CyAEC.Elements.RoofPanels;
using Brivelin.CyAEC.Elements.Wall;
using Brivelin.CyAEC.Model;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Export;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.UndoRedo;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using Brivelin.PlugIns.RoofConstruction.Dormers;
using Brivelin.PlugIns.RoofConstruction.Openings;
using Brivelin.PlugIns.RoofConstruction.RoofPanels;

namespace Brivelin.PlugIns.RoofConstruction
{
    /// <summary>
    /// Implements IPlugIn. All registration happens in Initialize, which reads the static image
    /// indices the constructor has already filled in.
    /// </summary>
    public class RoofConstruction : IPlugIn
    {
        #region Fields

        // for Plug-In:
        private readonly string m_strPluginName = ResourceHelper.GetString("PlugInName");
        /// <summary>
        /// The display strings are read from the plug-in's resources each time an instance is
        /// built. The version string is the executing assembly's AssemblyName.Version, so it
        /// changes only when that assembly's version does.
        /// </summary>
        private readonly string m_strPluginDescription = ResourceHelper.GetString("PlugInDescription");
        private readonly string m_strPluginAuthor = ResourceHelper.GetString("PlugInAuthor");
        private readonly string m_strPluginVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// One image list is shared by all instances and is passed to the category in Initialize as
        /// CategoryAndToolsImageList. Every static index field below is a position in this list and
        /// is valid only after the constructor has filled it.
        /// </summary>
        private static readonly ImageList _images = new ImageList();

        // images for roofs:
        private static int m_iImageCathegory;

        /// <summary>
        /// These hold the indices that ImageCollection.Add returns, in the order the constructor
        /// adds the images. The tools copy them into ToolImageIndex, so they must be assigned
        /// before Initialize runs.
        /// </summary>
        private static int m_iImageInsert;
        private static int imgHow1;
        private static int imgHow2;
        private static int m_iImageHow3;
        private static int imgDormerShed;
        private static int imgDormerGable;
        private static int imgDormerTriangle;
        private static int imgDormerHip;
        private static int imgDormerTrapezoidal;
        private static int imgDormerArc;
        private static int imgDormerEyebrow;
        private static int imgDormerHow1;

        // images for windows:
        private static int imgRoofWindow;

        // images for solarpanels
        private static int imgSolarPanel;

        // for toolbar button images:
        private static int imgDefaultHowFree;
        /// <summary>
        /// imgDefaultHowFree is shared by the roof window how-tool and the free solar panel
        /// how-tool; imgDefaultHowMatrix is used only by the solar panel matrix how-tool.
        /// </summary>
        private static int imgDefaultHowMatrix;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Main constructor, loads the tool images.
        /// </summary>
        public RoofConstruction()
        {
            // Magenta pixels are treated as transparent. Every Add below passes this color except
            // the last, which passes Color.Transparent instead.
            _images.TransparentColor = Color.Magenta;
            // The list is static, so clearing it first makes a second construction restart at
            // index 0 and assign the same indices again, rather than appending a second set after
            // the first.
            _images.Images.Clear();
            // The Bitmap(Type, string) constructor loads an embedded resource named relative to
            // the RoofConstruction type's namespace. The category icon and the insert icon load
            // the same file but get separate indices.
            m_iImageCathegory = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.insertRoofShape.bmp"), _images.TransparentColor);
            m_iImageInsert = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.insertRoofShape.bmp"), _images.TransparentColor);
            imgHow1 = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.howRoofRect.bmp"), _images.TransparentColor);
            imgHow2 = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.howRoofPoly.bmp"), _images.TransparentColor);
            m_iImageHow3 = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.howRoofAuto.bmp"), _images.TransparentColor);
            imgDormerShed = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerShed.bmp"), _images.TransparentColor);
            imgDormerGable = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerGable.bmp"), _images.TransparentColor);
            imgDormerTriangle = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerTriangle.bmp"), _images.TransparentColor);
            imgDormerHip = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerHip.bmp"), _images.TransparentColor);
            imgDormerTrapezoidal = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerTrapezoidal.bmp"), _images.TransparentColor);
            imgDormerArc = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerArc.bmp"), _images.TransparentColor);
            imgDormerEyebrow = _images.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerEyebrow.bmp"), _images.TransparentColor);
            // From here on the bitmaps are fetched by key through ResourceHelper.LoadBitmap
            // instead of from embedded files named by path.
            imgDormerHow1 = _images.Images.Add(ResourceHelper.LoadBitmap("imgDormerHow1"), _images.TransparentColor);
            imgRoofWindow = _images.Images.Add(ResourceHelper.LoadBitmap("btnRoofWindow"), _images.TransparentColor);
            imgSolarPanel = _images.Images.Add(ResourceHelper.LoadBitmap("btnSolarPanel"), _images.TransparentColor);
            imgDefaultHowFree = _images.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowFree"), _images.TransparentColor);
            imgDefaultHowMatrix = _images.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowMatrix"), Color.Transparent);

            // Subscribes OnConvertRoof to the static BaseRoof.OnConvertRoof event. Because the
            // event is static, each construction adds one more subscription.
            BaseRoof.OnConvertRoof += OnConvertRoof;
        }

        #endregion Constructors

        #region IPlugIn Members

        /// <summary>
        /// The four metadata properties only return values fixed when the instance was built.
        /// </summary>
        public string Description
        {
            get { return m_strPluginDescription; }
        }

        public string Author
        {
            get { return m_strPluginAuthor; }
        }

        public string Name
        {
            get { return m_strPluginName; }
        }

        public string Version
        {
            get { return m_strPluginVersion; }
        }

        /// <summary>
        /// Initializerer.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            System.Type aType;

            // register plug-in category

            string strRoofConstruction = ResourceHelper.GetString("strCategoryRoofConstruction");
            // Looks up the category by its localized name and builds a new one only when the
            // lookup returns null, so the roof types join any existing category with that name.
            var bofCatRoofConstruction = Brivelin.CyCore.Application.Categories.FindCategoryByName(strRoofConstruction, false);
            if (bofCatRoofConstruction == null)
            {
                bofCatRoofConstruction = new BaseObjectCategory(null, strRoofConstruction, true, true, true);
            }

            // register at BaseObjectCategory the RoofShape
            aType = typeof(BaseRoofShape);
            // Registers BaseRoofShape and BaseDormerShape under this category with their display
            // names. The tools below attach to these types by a subtype number.
            plugInHost.RegisterBaseObjectType(bofCatRoofConstruction, aType, ResourceHelper.GetString("strRoof"));
            // register Dormer at BaseObjectCategory
            plugInHost.RegisterBaseObjectType(bofCatRoofConstruction, typeof(BaseDormerShape), ResourceHelper.GetString("strDormerDetails"));

            // add subtypes for roof
            Dictionary<Type, string[]> subtypes = bofCatRoofConstruction.BaseObjectSubTypes;
            // Dictionary.Add throws ArgumentException if BaseRoofShape already has an entry, for
            // example on a category found above with subtypes already listed, so the entry must
            // not exist yet. The three names become the roof's subtypes in order 0, 1 and 2.
            Type type = aType;
            subtypes.Add(type, new[] {
                  ResourceHelper.GetString("strRoofCladding"),
                  ResourceHelper.GetString("strRoofStructure"),
                  ResourceHelper.GetString("strRoofDetails")
            });

            // register category tools data
            CategoryToolsData category = new CategoryToolsData(ResourceHelper.GetGuid("RoofConstruction"));
            // The category keeps a reference back to this plug-in and uses the static image list,
            // so CategoryImageIndex and every ToolImageIndex index into _images.
            category.CategoryPlugIn = this;
            category.CategoryAndToolsImageList = _images;
            category.CategoryImageIndex = m_iImageCathegory;
            category.CategoryName = ResourceHelper.GetString("CategoryName");
            category.CategoryToolTipText = category.CategoryName;
            // CategoryTools gets four top-level entries in this order: the roof insert menu, the
            // dormer menu, the roof window sub-tool and the solar panel sub-tool.
            category.CategoryTools = new ToolsDataList();

            // The roof menu holds a single sub-tool, Regeldach, and the three roof drawing
            // how-tools hang under that sub-tool.
            ToolsData roofs = new ToolsData(ResourceHelper.GetGuid("mt_RoofInsert"));
            roofs.ToolName = ResourceHelper.GetString("strRoofInsert");
            roofs.ToolType = ToolsData.TypeOfTool.Menu;
            roofs.ToolImageIndex = m_iImageInsert;
            roofs.ToolTipText = roofs.ToolName;
            roofs.SubOrHowTools = new ToolsDataList();
            category.CategoryTools.Add(roofs);

            // add first subtool data under above tools data
            ToolsData Regeldach = new ToolsData(ResourceHelper.GetGuid("st_insertRoof"));
            // Regeldach has no click handler of its own; only its how-tools carry handlers.
            Regeldach.ToolType = ToolsData.TypeOfTool.Sub;
            Regeldach.ToolName = ResourceHelper.GetString("insertRoofShape");
            Regeldach.ToolTipText = Regeldach.ToolName;
            Regeldach.ToolImageIndex = m_iImageInsert;
            // Attaching to BaseRoofShape with subtype 0 ties this sub-tool to the roof object type
            // registered above.
            Regeldach.AttachToBaseObjectType(typeof(BaseRoofShape), 0);
            roofs.SubOrHowTools.Add(Regeldach);
            ToolsData testDorm = new ToolsData(ResourceHelper.GetGuid("ht_howRoofRect"));
            testDorm.ToolType = ToolsData.TypeOfTool.Sub;
            testDorm.ToolName = ResourceHelper.GetString("howRoofRect");
            testDorm.ToolTipText = testDorm.ToolName;
            testDorm.ToolImageIndex = imgHow1;
            // Acts only for a graphic view that has a document; any other view is ignored without
            // notice. It builds a RoofToolRect on the view's active foil, using the roof undo
            // text, and pushes it onto that document's tool stack.
            testDorm.ToolClickHandler = (view, guid) =>
            {
                if (view != null && view.IsGraphicView &&
                    view.Document != null)
                {
                    Document doc = view.Document;
                    BFoil foil = view.ActiveFoil;
                    Tool newTool = new RoofToolRect(doc, foil,
                                                    ResourceHelper.GetString("strRoofUndoText"), null, Tool.ExclusiveMode.Undefined);
                    doc.ToolStack.Push(newTool, true);
                }
            };
            // A null check guards the list before each Add. The three how-tools go into the same
            // Regeldach list in the order rectangle, polygon, one-point.
            if (Regeldach.SubOrHowTools == null)
            {
                Regeldach.SubOrHowTools = new ToolsDataList();
            }
            Regeldach.SubOrHowTools.Add(testDorm);
            ToolsData testDormPoly = new ToolsData(ResourceHelper.GetGuid("ht_howRoofPoly"));
            testDormPoly.ToolType = ToolsData.TypeOfTool.Sub;
            testDormPoly.ToolName = ResourceHelper.GetString("howRoofPoly");
            testDormPoly.ToolTipText = testDormPoly.ToolName;
            testDormPoly.ToolImageIndex = imgHow2;
            // Same pattern as the rectangle handler, but it builds a RoofToolPoly.
            testDormPoly.ToolClickHandler =
                (view, guid) =>
                {
                    if (view != null && view.IsGraphicView &&
                        view.Document != null)
                    {
                        Document doc = view.Document;
                        BFoil foil = view.ActiveFoil;
                        Tool newTool = new RoofToolPoly(doc, foil,
                                                    ResourceHelper.GetString("strRoofUndoText"), null, Tool.ExclusiveMode.Undefined);
                        doc.ToolStack.Push(newTool, true);
                    }
                };
            if (Regeldach.SubOrHowTools == null)
            {
                Regeldach.SubOrHowTools = new ToolsDataList();
            }
            Regeldach.SubOrHowTools.Add(testDormPoly);
            ToolsData testDormAuto = new ToolsData(ResourceHelper.GetGuid("ht_howRoofAuto"));
            testDormAuto.ToolType = ToolsData.TypeOfTool.Sub;
            testDormAuto.ToolName = ResourceHelper.GetString("howRoofAuto");
            testDormAuto.ToolTipText = testDormAuto.ToolName;
            testDormAuto.ToolImageIndex = m_iImageHow3;
            // RoofToolOnePoint gets only the document, the foil and the undo text. The other two
            // roof tools also receive null and Tool.ExclusiveMode.Undefined.
            testDormAuto.ToolClickHandler =
                (view, guid) =>
                {
                    if (view != null && view.IsGraphicView &&
                        view.Document != null)
                    {
                        Document doc = view.Document;
                        BFoil foil = view.ActiveFoil;
                        Tool newTool = new RoofToolOnePoint(doc, foil,
                                                    ResourceHelper.GetString("strRoofUndoText"));
                        doc.ToolStack.Push(newTool, true);
                    }
                };
            if (Regeldach.SubOrHowTools == null)
            {
                Regeldach.SubOrHowTools = new ToolsDataList();
            }
            Regeldach.SubOrHowTools.Add(testDormAuto);


            // DORMERS
            // Zusaetzliches Unterzeug fuer Dormer anlegen
            ToolsData Dormers = new ToolsData(ResourceHelper.GetGuid("Dormers"));
            // The dormer menu uses the gable image as its own icon and collects one sub-tool per
            // dormer shape.
            Dormers.ToolName = ResourceHelper.GetString("Dormers");
            Dormers.ToolType = ToolsData.TypeOfTool.Menu;
            Dormers.ToolImageIndex = imgDormerGable;
            Dormers.ToolTipText = Dormers.ToolName;
            Dormers.SubOrHowTools = new ToolsDataList();
            category.CategoryTools.Add(Dormers);

            // add Subtools for sub. ex. Dormers
            ToolsData subRoofDormerGable = new ToolsData(ResourceHelper.GetGuid("DormerGable"));
            // Each dormer sub-tool attaches to BaseDormerShape with its eDormerTypes value cast to
            // int as the subtype, so one registered type carries seven shapes. They are added in
            // the order gable, shed, hip, triangle, trapezoidal, arc, eyebrow.
            subRoofDormerGable.ToolType = ToolsData.TypeOfTool.Sub;
            subRoofDormerGable.ToolName = ResourceHelper.GetString("DormerGable");
            subRoofDormerGable.ToolTipText = subRoofDormerGable.ToolName;
            subRoofDormerGable.ToolImageIndex = imgDormerGable;
            subRoofDormerGable.AttachToBaseObjectType(typeof(BaseDormerShape), (int)eDormerTypes.eGable);
            Dormers.SubOrHowTools.Add(subRoofDormerGable);
            ToolsData subRoofDormerShed = new ToolsData(ResourceHelper.GetGuid("DormerShed"));
            subRoofDormerShed.ToolType = ToolsData.TypeOfTool.Sub;
            subRoofDormerShed.ToolName = ResourceHelper.GetString("DormerShed");
            subRoofDormerShed.ToolTipText = subRoofDormerShed.ToolName;
            subRoofDormerShed.ToolImageIndex = imgDormerShed;
            subRoofDormerShed.AttachToBaseObjectType(typeof(BaseDormerShape), (int)eDormerTypes.eShed);
            Dormers.SubOrHowTools.Add(subRoofDormerShed);
            ToolsData subRoofDormerHip = new ToolsData(ResourceHelper.GetGuid("DormerHip"));
            subRoofDormerHip.ToolType = ToolsData.TypeOfTool.Sub;
            subRoofDormerHip.ToolName = ResourceHelper.GetString("DormerHip");
            subRoofDormerHip.ToolTipText = subRoofDormerHip.ToolName;
            subRoofDormerHip.ToolImageIndex = imgDormerHip;
            subRoofDormerHip.AttachToBaseObjectType(typeof(BaseDormerShape), (int)eDormerTypes.eHip);
            Dormers.SubOrHowTools.Add(subRoofDormerHip);
            ToolsData subRoofDormerTriangle = new ToolsData(ResourceHelper.GetGuid("DormerTriangle"));
            subRoofDormerTriangle.ToolType = ToolsData.TypeOfTool.Sub;
            subRoofDormerTriangle.ToolName = ResourceHelper.GetString("DormerTriangle");
            subRoofDormerTriangle.ToolTipText = subRoofDormerTriangle.ToolName;
            subRoofDormerTriangle.ToolImageIndex = imgDormerTriangle;
            subRoofDormerTriangle.AttachToBaseObjectType(typeof(BaseDormerShape), (int)eDormerTypes.eTriangle);
            Dormers.SubOrHowTools.Add(subRoofDormerTriangle);
            ToolsData subRoofDormerTrapexoidal = new ToolsData(ResourceHelper.GetGuid("DormerTrapezoidal"));
            subRoofDormerTrapexoidal.ToolType = ToolsData.TypeOfTool.Sub;
            // The trapezoidal tool's name key is DormerTrapez, while its GUID key is
            // DormerTrapezoidal. The dormer how-tool handler matches on the GUID key.
            subRoofDormerTrapexoidal.ToolName = ResourceHelper.GetString("DormerTrapez");
            subRoofDormerTrapexoidal.ToolTipText = subRoofDormerTrapexoidal.ToolName;
            subRoofDormerTrapexoidal.ToolImageIndex = imgDormerTrapezoidal;
            subRoofDormerTrapexoidal.AttachToBaseObjectType(typeof(BaseDormerShape), (int)eDormerTypes.eTrapezoidal);
            Dormers.SubOrHowTools.Add(subRoofDormerTrapexoidal);
            ToolsData subRoofDormerArc = new ToolsData(ResourceHelper.GetGuid("DormerArc"));
            subRoofDormerArc.ToolType = ToolsData.TypeOfTool.Sub;
            subRoofDormerArc.ToolName = ResourceHelper.GetString("DormerArc");
            subRoofDormerArc.ToolTipText = subRoofDormerArc.ToolName;
            subRoofDormerArc.ToolImageIndex = imgDormerArc;
            subRoofDormerArc.AttachToBaseObjectType(typeof(BaseDormerShape), (int)eDormerTypes.eSegmentalArc);
            Dormers.SubOrHowTools.Add(subRoofDormerArc);
            ToolsData subRoofDormerEyebrow = new ToolsData(ResourceHelper.GetGuid("DormerEyebrow"));
            subRoofDormerEyebrow.ToolType = ToolsData.TypeOfTool.Sub;
            subRoofDormerEyebrow.ToolName = ResourceHelper.GetString("DormerEyebrow");
            subRoofDormerEyebrow.ToolTipText = subRoofDormerEyebrow.ToolName;
            subRoofDormerEyebrow.ToolImageIndex = imgDormerEyebrow;
            subRoofDormerEyebrow.AttachToBaseObjectType(typeof(BaseDormerShape), (int)eDormerTypes.eEyebrow);
            Dormers.SubOrHowTools.Add(subRoofDormerEyebrow);

            // A single how-tool instance is created here and shared by all seven dormer sub-tools
            // in the loop below, so any change to it shows under each of them.
            ToolsData testDormHow1 = new ToolsData(ResourceHelper.GetGuid("DormerHow1"));
            testDormHow1.ToolType = ToolsData.TypeOfTool.Sub;
            testDormHow1.ToolName = ResourceHelper.GetString("DormerHow1");
            testDormHow1.ToolTipText = testDormHow1.ToolName;
            testDormHow1.ToolImageIndex = imgDormerHow1;
            // The dormer type is chosen from the guid passed to the click: it is compared with
            // each dormer sub-tool's GUID, and eGable is kept when nothing matches. The checks are
            // separate ifs, so if two keys gave the same GUID the later one would win. Example:
            // the DormerHip GUID fails the shed, gable and triangle checks, then sets eHip.
            testDormHow1.ToolClickHandler = (view, guid) =>
            {
                if (view != null && view.IsGraphicView &&
                    view.Document != null)
                {
                    Document doc = view.Document;
                    BFoil foil = view.ActiveFoil;
                    eDormerTypes dType = eDormerTypes.eGable;
                    if (guid == ResourceHelper.GetGuid("DormerShed"))
                        dType = eDormerTypes.eShed;
                    if (guid == ResourceHelper.GetGuid("DormerGable"))
                        dType = eDormerTypes.eGable;
                    if (guid == ResourceHelper.GetGuid("DormerTriangle"))
                        dType = eDormerTypes.eTriangle;
                    if (guid == ResourceHelper.GetGuid("DormerHip"))
                        dType = eDormerTypes.eHip;
                    if (guid == ResourceHelper.GetGuid("DormerTrapezoidal"))
                        dType = eDormerTypes.eTrapezoidal;
                    if (guid == ResourceHelper.GetGuid("DormerArc"))
                        dType = eDormerTypes.eSegmentalArc;
                    if (guid == ResourceHelper.GetGuid("DormerEyebrow"))
                        dType = eDormerTypes.eEyebrow;

                    // ToolDormerShapeOnePoint receives the how-tool's name string as its undo
                    // text, together with the dormer type chosen above.
                    Tool newTool = new ToolDormerShapeOnePoint(doc, foil,
                                                    ResourceHelper.GetString("DormerHow1"), null, Tool.ExclusiveMode.Undefined, dType);
                    doc.ToolStack.Push(newTool, true);
                }
            };
            // Runs after all seven sub-tools are in Dormers.SubOrHowTools, so each one receives
            // the shared how-tool. A sub-tool added after this loop would not get it.
            foreach (ToolsData tdat in Dormers.SubOrHowTools)
            {
                if (tdat.SubOrHowTools == null)
                {
                    tdat.SubOrHowTools = new ToolsDataList();
                }
                tdat.SubOrHowTools.Add(testDormHow1);
            }

            // The roof window tool sits at the top level as a sub-tool, not a menu. It is attached
            // to BaseRoofWindow subtype 0 and has one how-tool for free placement.
            ToolsData RoofWindowTool = new ToolsData(ResourceHelper.GetGuid("RoofWindowTool"));
            RoofWindowTool.ToolName = ResourceHelper.GetString("strRoofWindowToolName");
            RoofWindowTool.ToolType = ToolsData.TypeOfTool.Sub;
            RoofWindowTool.ToolImageIndex = imgRoofWindow;
            RoofWindowTool.ToolTipText = RoofWindowTool.ToolName;
            RoofWindowTool.AttachToBaseObjectType(typeof(BaseRoofWindow), 0);
            RoofWindowTool.SubOrHowTools = new ToolsDataList();
            category.CategoryTools.Add(RoofWindowTool);

            ToolsData RoofWindowHow1 = new ToolsData(ResourceHelper.GetGuid("RoofWindowHowFree"));
            RoofWindowHow1.ToolType = ToolsData.TypeOfTool.Sub;
            RoofWindowHow1.ToolName = ResourceHelper.GetString("strHowPlaceFree");
            RoofWindowHow1.ToolTipText = RoofWindowHow1.ToolName;
            RoofWindowHow1.ToolImageIndex = imgDefaultHowFree;
            // OnRoofWindowHow1Clicked acts only when the click's guid equals the RoofWindowTool
            // GUID, which ties the handler to this parent tool.
            RoofWindowHow1.ToolClickHandler = OnRoofWindowHow1Clicked;
            RoofWindowTool.SubOrHowTools.Add(RoofWindowHow1);

            // register properties objects
            plugInHost.RegisterBasePropertiesObject(new BaseRoofWindowProperties());
            // Registers the roof window's own properties, the opening properties for
            // BaseRoofWindow subtype 0, and the representation properties. _AddingDialogPages has
            // branches for the first and the third of these.
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseRoofWindow), 0));
            plugInHost.RegisterBasePropertiesObject(new RoofWindowRepresentationProperties());

            // CursorRequest is a static event. OnCursorRequest sets a cursor only for roof windows
            // and leaves every other request as it was.
            BaseObject.CursorRequest += OnCursorRequest;

            ToolsData SolarPanelTool = new ToolsData(ResourceHelper.GetGuid("SolarPanelTool"));
            SolarPanelTool.ToolName = ResourceHelper.GetString("strSolarPanelToolName");
            SolarPanelTool.ToolType = ToolsData.TypeOfTool.Sub;
            SolarPanelTool.ToolImageIndex = imgSolarPanel;
            SolarPanelTool.ToolTipText = SolarPanelTool.ToolName;
            SolarPanelTool.AttachToBaseObjectType(typeof(BaseSolarPanel), 0);
            // The solar panel tool gets two how-tools: the matrix one, hidden by default, and the
            // free one.
            SolarPanelTool.SubOrHowTools = new ToolsDataList(2);
            category.CategoryTools.Add(SolarPanelTool);

            ToolsData SolarPanelHow1 = new ToolsData(ResourceHelper.GetGuid("SolarPanelHowMatrix"));
            SolarPanelHow1.ToolType = ToolsData.TypeOfTool.Sub;
            SolarPanelHow1.ToolName = ResourceHelper.GetString("strHowPlaceMatrix");
            SolarPanelHow1.ToolTipText = SolarPanelHow1.ToolName;
            SolarPanelHow1.ToolImageIndex = imgDefaultHowMatrix;
            // IsHiddenByDefault is set only on the matrix how-tool; the free placement how-tool
            // keeps its default.
            SolarPanelHow1.IsHiddenByDefault = true;
            // Both solar panel handlers act only when the click's guid is the SolarPanelTool GUID,
            // as the roof window handler does with its own GUID.
            SolarPanelHow1.ToolClickHandler = OnSolarPanelMatrixClicked;
            SolarPanelTool.SubOrHowTools.Add(SolarPanelHow1);

            ToolsData SolarPanelHow2 = new ToolsData(ResourceHelper.GetGuid("SolarPanelHowFree"));
            SolarPanelHow2.ToolType = ToolsData.TypeOfTool.Sub;
            SolarPanelHow2.ToolName = ResourceHelper.GetString("strHowPlaceFree");
            SolarPanelHow2.ToolTipText = SolarPanelHow2.ToolName;
            SolarPanelHow2.ToolImageIndex = imgDefaultHowFree;
            SolarPanelHow2.ToolClickHandler = OnSolarPanelFreeClicked;
            SolarPanelTool.SubOrHowTools.Add(SolarPanelHow2);

            // register properties objects
            plugInHost.RegisterBasePropertiesObject(new BaseSolarPanelProperties());
            // This RoofPanelRepresentationProperties object, registered for BaseSolarPanel subtype
            // 0, is what the last branch of _AddingDialogPages matches.
            plugInHost.RegisterBasePropertiesObject(
                new RoofPanelRepresentationProperties(typeof(BaseSolarPanel), 0));

            // A second static cursor hook, separate from the roof window one, that sets a
            // SolarPanelCursor for BaseSolarPanel objects only. All tools are attached before the
            // category is handed to CategoryAddTools right after this line.
            BaseObject.CursorRequest += OnSolarPanelCursorRequest;

            // register category at Application
            plugInHost.CategoryAddTools(category);

            // dialog pages construction
            // RoofShape
            RoofShapeProperties propertiesRoof = new RoofShapeProperties();
            // register roof shape properties
            plugInHost.RegisterBasePropertiesObject(propertiesRoof);

            // Register all the different dormer types
            plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.eShed));
            // With the eShed entry just above, each of the seven eDormerTypes used by the tools
            // gets its own DormerShapeProperties.
            plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.eSegmentalArc));
            plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.eEyebrow));
            plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.eGable));
            plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.eHip));
            plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.eTrapezoidal));
            plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.eTriangle));

            // register wall and layout properties of the dormer walls
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.eFront), false));
            // Wall and layout properties are registered for each dormer wall.
            // BaseDormer.WallSubType turns each WallLocation into the subtype number used under
            // BaseDormerShape, giving three walls times two kinds of properties.
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.eLeft), false));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.eRight), false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.eFront), false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.eLeft), false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.eRight), false));

            // _AddingDialogPages handles every raise of this static event and decides from the
            // runtime type of the data whether to add pages.
            BaseProperties.AddingDialogPages += _AddingDialogPages;

            // Insert Timber List menu entry
            PlugInMenuEntry timberListMenu = new PlugInMenuEntry(this,
                                                                 ResourceHelper.GetString("menuTimberList"),
                                                                 MenuCategories.MENU_START,
                                                                 SubMenuCategories.MENU_START_REFERENCE,
                                                                 OnTimberListClick);
            // ByDocument activation is used because OnTimberListClick reads view.Document
            // directly.
            timberListMenu.Activate = MenuEntryActivation.ByDocument;
            plugInHost.MenuAddEntry(timberListMenu);

            // Bind tools with their IOCategories
            IFileTypeCategory ioCatRoofWindows =
                IOManager.IOCategories[AECCategoryType.eRoofWindowFile];
            // An IO category missing from IOManager.IOCategories is skipped. When it exists, roof
            // window files are mapped to Openings.RoofWindowTool in
            // ToolPlaceObject.SpecializedToolTypes.
            if (ioCatRoofWindows != null)
            {
                ToolPlaceObject.SpecializedToolTypes[ioCatRoofWindows] =
                    typeof(Openings.RoofWindowTool);
            }

            IFileTypeCategory ioCatSolarPanels =
                IOManager.IOCategories[AECCategoryType.eSolarPanelFile];
            // The same mapping for solar panel files, to RoofPanels.SolarPanelTool.
            if (ioCatSolarPanels != null)
            {
                ToolPlaceObject.SpecializedToolTypes[ioCatSolarPanels] =
                    typeof(RoofPanels.SolarPanelTool);
            }

            // Insert XML import menu entry under the 'Import' submenu
            PlugInMenuEntry subMenuImport = new PlugInMenuEntry(this,
                                                                ResourceHelper.GetString("strXML_Import_SDS"),
                                                                MenuCategories.MENU_FILE,
                                                                SubMenuCategories.MENU_FILE_IO_IMPORT,
                                                                OnXML_Import_Click_SDS);
            // The XML import entry goes under the File menu's import submenu. It is also activated
            // by document, because its handler works on view.Document and the view's active foil.
            subMenuImport.Activate = MenuEntryActivation.ByDocument;
            plugInHost.MenuAddEntry(subMenuImport);
        }

        public void Dispose()
        {
        }

        #endregion IPlugIn Members


        #region Private methods

        /// <summary>
        /// Passes the object raised by BaseRoof.OnConvertRoof on to
        /// BaseRoofShape.Add_DocumentLoaded_ToConvert unchanged, without checking its type.
        /// </summary>
        private static void OnConvertRoof(object aRoof)
        {
            BaseRoofShape.Add_DocumentLoaded_ToConvert(aRoof);
        }

        /// <summary>
        /// Builds the roof window placement tool for the view's document and active foil, calls
        /// Initialize(null) on it, and pushes it onto the tool stack. A view that is not a graphic
        /// view with a document, or any guid other than the RoofWindowTool GUID, leads to no
        /// action.
        /// </summary>
        private static void OnRoofWindowHow1Clicked(IView view, Guid guid)
        {
            if (view != null && view.IsGraphicView && view.Document != null &&
                guid == ResourceHelper.GetGuid("RoofWindowTool"))
            {
                Openings.RoofWindowTool newTool = new Openings.RoofWindowTool(view.Document, view.ActiveFoil);
                newTool.Initialize(null);
                view.Document.ToolStack.Push(newTool, true);
            }
        }

        /// <summary>
        /// Same pattern for free solar panel placement with SolarPanelTool; Initialize(null) is
        /// called before the push.
        /// </summary>
        private static void OnSolarPanelFreeClicked(IView view, Guid guid)
        {
            if (view != null && view.IsGraphicView && view.Document != null &&
                guid == ResourceHelper.GetGuid("SolarPanelTool"))
            {
                SolarPanelTool newTool = new SolarPanelTool(view.Document, view.ActiveFoil);
                newTool.Initialize(null);
                view.Document.ToolStack.Push(newTool, true);
            }
        }

        /// <summary>
        /// Matrix placement builds a PanelMatrixTool instead. It also checks for the SolarPanelTool
        /// GUID, the parent of both solar panel how-tools.
        /// </summary>
        private static void OnSolarPanelMatrixClicked(IView view, Guid guid)
        {
            if (view != null && view.IsGraphicView && view.Document != null &&
                guid == ResourceHelper.GetGuid("SolarPanelTool"))
            {
                PanelMatrixTool newTool = new PanelMatrixTool(view.Document, view.ActiveFoil);
                newTool.Initialize(null);
                view.Document.ToolStack.Push(newTool, true);
            }
        }

        /// <summary>
        /// Adds property dialog pages chosen by the runtime type of data: roof style, dormer, roof
        /// window, roof window representation, solar panel, solar panel representation. The first
        /// matching branch builds its pages and the rest are skipped. Any exception is logged and
        /// swallowed, so a failure keeps whatever pages were already attached.
        /// </summary>
        private static void _AddingDialogPages(object data, AddDialogPagesEventArgs e)
        {
            // Without event args or a page dialog nothing can be attached, and the later branches
            // use e.PageDialog without checking it, so the method stops here.
            if (e == null || e.PageDialog == null)
            {
                return;
            }
            try
            {
                var roofStyleProperties = data as RoofStyleProperties;
                if (roofStyleProperties != null)
                {
                    var style = roofStyleProperties;

                    // The common roof page hangs under the parent node when one is given,
                    // otherwise at the top of e.PageContainer.
                    var mainPage = new CommonPage();
                    mainPage.SetDataReference(style);

                    if (e.ParentPageNode != null)
                    {
                        e.ParentPageNode.PageNodes.Add(mainPage);
                    }
                    else if (e.PageContainer != null)
                    {
                        e.PageContainer.PageNodes.Add(mainPage);
                    }

                    // Materials
                    RoofMaterialsPropertiesPage materialsPage = new RoofMaterialsPropertiesPage(true);
                    // Seven detail pages (materials, cladding, wood construction, wood dimensions,
                    // rafters, eaves, verge) become children of the common page, and all of them
                    // point at the same style data.
                    materialsPage.SetDataReference(style);
                    mainPage.PageNodes.Add(materialsPage);


                    // Cladding
                    RoofCladdingPropertiesPage roofCladdingPage = new RoofCladdingPropertiesPage(true);
                    roofCladdingPage.SetDataReference(style);
                    mainPage.PageNodes.Add(roofCladdingPage);

                    // Wood and Dimensions
                    WoodConstructionPage woodConstructionPage = new WoodConstructionPage(true);
                    woodConstructionPage.SetDataReference(style);
                    mainPage.PageNodes.Add(woodConstructionPage);

                    WoodDimensionsPage woodDimensionsPage = new WoodDimensionsPage(true);
                    woodDimensionsPage.SetDataReference(style);
                    mainPage.PageNodes.Add(woodDimensionsPage);

                    RafterPage rafterPage = new RafterPage(true);
                    rafterPage.SetDataReference(style);
                    mainPage.PageNodes.Add(rafterPage);

                    EavesDetails eavesDetailsPage = new EavesDetails(true);
                    eavesDetailsPage.SetDataReference(style);
                    mainPage.PageNodes.Add(eavesDetailsPage);

                    VergeDetailsPropertiesPage vergeDetailsPropertiesPage = new VergeDetailsPropertiesPage(true);
                    vergeDetailsPropertiesPage.SetDataReference(style);
                    mainPage.PageNodes.Add(vergeDetailsPropertiesPage);

                    // The construction page goes straight into the dialog's page container, not
                    // under the common page, and it becomes the parent of the per-section pages
                    // below.
                    RoofConstructionPage roofConstructionPage = new RoofConstructionPage(true);
                    roofConstructionPage.SetDataReference(style);
                    e.PageDialog.PageContainer.PageNodes.Add(roofConstructionPage);

                    // Section pages are built only when style.Parent is set; without a parent the
                    // construction page gets no children.
                    if (style.Parent != null)
                    {
                        // RoofSections
                        RoofSectionList roofSections = style.RoofSections;
                        // One RoofSectionPage is built per section and numbered by position i. The
                        // page is also stored in that section's DialogPage.
                        for (int i = 0; i < roofSections.Count; i++)
                        {
                            RoofSection roofSection = roofSections[i];
                            RoofSectionPage roofSectionPage = new RoofSectionPage(i, true);
                            roofSectionPage.SetDataReference(style);
                            roofSections[i].DialogPage = roofSectionPage;
                            roofConstructionPage.PageNodes.Add(roofSectionPage);

                            // if Roof section is not horizontal add JampSill-Informations
                            if (Util.Abs(Util.Cos(roofSection.RoofCreases[0].Pitch)) > 0.0017)
                            {
                                // Reached only when the absolute cosine of the first crease's
                                // pitch is above 0.0017: a cosine of 0.5 adds these pages, a
                                // cosine of 0.001 skips them. A section with no creases makes the
                                // indexing throw, and the outer catch logs it.
                                JampSillPropertiesPage jampSillPropertiesPage =
                                    new JampSillPropertiesPage(style, i, true);
                                jampSillPropertiesPage.SetDataReference(style);
                                roofSectionPage.PageNodes.Add(jampSillPropertiesPage);

                                // The purlin page also receives the section's JampPurlProps and
                                // its index. Both jamb-sill pages nest under that section's page.
                                JampSillInfPurlinPropertiesPage jampSillInfPurlinPropertiesPage =
                                    new JampSillInfPurlinPropertiesPage(roofSection.JampPurlProps, style, i, true);
                                jampSillInfPurlinPropertiesPage.SetDataReference(style);
                                roofSectionPage.PageNodes.Add(jampSillInfPurlinPropertiesPage);
                            }
                        }
                    }
                }
                else
                {
                    DormerBaseProperties dormerData = data as DormerBaseProperties;

                    if (dormerData != null)
                    {
                        // The dialog title is two resource strings joined together. The second key
                        // is built from the enum name through string.Format, so eGable gives the
                        // key DormereGable and eShed gives DormereShed.
                        string title1 = ResourceHelper.GetString("DormerDefaultDlg");
                        string title3 = ResourceHelper.GetString(string.Format("Dormer{0}", dormerData.Typ));
                        e.PageDialog.Text = title1 + title3;

                        // Page building for dormers is done by _DormerAddedToPage, and the return
                        // stops the later type checks from running.
                        _DormerAddedToPage(dormerData, e);
                        return;
                    }

                    var roofWindowData = data as BaseRoofWindowProperties;
                    if (roofWindowData != null)
                    {
                        // The roof window page gets separate list and tree images. When no parent
                        // node is given it is added to e.PageContainer, which this branch requires
                        // to be non-null.
                        RoofWindowPropertiesPage mainPage = new RoofWindowPropertiesPage();
                        mainPage.SetDataReference(data as BaseData);
                        mainPage.ListImage = ResourceHelper.LoadBitmap("imgBaseRoofWindow32");
                        mainPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseRoofWindow16");
                        if (e.ParentPageNode != null)
                        {
                            e.ParentPageNode.PageNodes.Add(mainPage);
                        }
                        else
                        {
                            e.PageContainer.PageNodes.Add(mainPage);
                        }
                        return;
                    }

                    var roofWindowRepData = data as RoofWindowRepresentationProperties;
                    if (roofWindowRepData != null)
                    {
                        // The representation page for roof windows, attached the same way as the
                        // roof window page.
                        RoofWindowRepTopViewPage repTopViewPage = new RoofWindowRepTopViewPage();
                        repTopViewPage.SetDataReference(data as BaseData);
                        repTopViewPage.ListImage =
                            ResourceHelper.LoadBitmap("imgRoofWindowRepTopView32");
                        repTopViewPage.TreeImage =
                            ResourceHelper.LoadBitmap("imgRoofWindowRepTopView16");
                        if (e.ParentPageNode != null)
                        {
                            e.ParentPageNode.PageNodes.Add(repTopViewPage);
                        }
                        else
                        {
                            e.PageContainer.PageNodes.Add(repTopViewPage);
                        }
                        return;
                    }

                    var solarPanelPropertiesData = data as BaseSolarPanelProperties;
                    if (solarPanelPropertiesData != null)
                    {
                        SolarPanelPropertiesPage mainPage = new SolarPanelPropertiesPage();
                        mainPage.SetDataReference(data as BaseData);
                        mainPage.ListImage = ResourceHelper.LoadBitmap("imgBaseSolarPanel32");
                        mainPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseSolarPanel16");
                        BaseSolarPanelProperties properties =
                            data as BaseSolarPanelProperties;
                        // When the data's BaseObjectType is BaseSolarPlant, the page title is
                        // replaced by a singular string taken from CyAEC.ResourceHelper, not from
                        // this plug-in's own helper.
                        if (properties.BaseObjectType.Equals(typeof(BaseSolarPlant)))
                        {
                            mainPage.Text = CyAEC.ResourceHelper.GetString("strSolarPanelSingular");
                        }

                        if (e.ParentPageNode != null)
                        {
                            e.ParentPageNode.PageNodes.Add(mainPage);
                        }
                        else
                        {
                            e.PageContainer.PageNodes.Add(mainPage);
                        }
                        return;
                    }

                    var solarPanelRepData = data as RoofPanelRepresentationProperties;
                    if (solarPanelRepData != null)
                    {
                        // Last branch: any RoofPanelRepresentationProperties data gets a top-view
                        // page, attached under the parent node or the container as the other
                        // branches do.
                        SolarPanelRepTopViewPage repTopViewPage =
                        new SolarPanelRepTopViewPage();
                        repTopViewPage.SetDataReference(data as BaseData);
                        repTopViewPage.ListImage =
                            ResourceHelper.LoadBitmap("imgRoofWindowRepTopView32");
                        repTopViewPage.TreeImage =
                            ResourceHelper.LoadBitmap("imgRoofWindowRepTopView16");
                        if (e.ParentPageNode != null)
                        {
                            e.ParentPageNode.PageNodes.Add(repTopViewPage);
                        }
                        else
                        {
                            e.PageContainer.PageNodes.Add(repTopViewPage);
                        }
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with a null source object; the exception does not reach whoever raised
                // the event.
                Logging.Log(null, "RoofConstruction_AddingDialogPages", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Imports a roof from an XML file into the view's document and active foil. View managers
        /// are turned off during the import. Everything inserted goes into one undo entry, which is
        /// opened only after the file was read successfully. The finally block closes the entry and
        /// turns view managers back on only if each was actually started, so an exception at any
        /// step still restores both.
        /// </summary>
        private void OnXML_Import_Click_SDS(IView view, string identifier)
        {
            bool bModify = false;
            bool documentTransaction = false;
            Document doc = view.Document;
            BFoil foil = view.ActiveFoil;

            try
            {
                // The returned flag decides whether finally calls EnableAllViewMans.
                bModify = doc.DisableAllViewMans(ViewManEnableToggleFlags.ProgressShow);

                // read file and create roof obect
                XMLRoofImport xmlImport = new XMLRoofImport(view.Document, view.ActiveFoil);
                // When OpenAndCreate returns false, nothing is inserted and no undo entry is
                // opened.
                if (xmlImport.OpenAndCreate())
                {
                    string text = ResourceHelper.GetString("strXML_Import_SDS");
                    // documentTransaction keeps OpenEntry's result, so CloseEntry runs only for an
                    // entry that was actually opened.
                    documentTransaction = doc.DocUndoManager.OpenEntry(UndoManager.UndoType.ActionPerformed, text);

                    var walls = xmlImport.WallList;
                    if (walls != null && walls.Count > 0)
                    {
                        // Each wall is first recorded in the open undo entry and then inserted
                        // with NoUndo, so the insert adds no separate undo step. Null entries in
                        // the list are skipped.
                        foreach (BaseWall element in walls)
                        {
                            if (element != null)
                            {
                                doc.DocUndoManager.AddElement(element);
                                doc.Insert(element, foil,
                                                         Document.UndoMode.NoUndo);
                            }
                        }
                    }

                    // Insert RoofShape as Object
                    BaseRoofShape basicRoof = xmlImport.RoofObject as BaseRoofShape;
                    // RoofObject is tested against BaseRoofShape and BaseRoofMergeGroup
                    // separately. A value of neither type is not inserted, and the walls stay
                    // inserted either way.
                    if (basicRoof != null)
                    {
                        // The order is: rebuild surfaces, fire the insert event, build the solid
                        // geometry, add the roof to the undo entry, then insert it into the
                        // document.
                        basicRoof.RebuildSurfaces(true);
                        AECEvents.FireOnInsertBaseObject(basicRoof, new AECEventArgs(null, eAECEventArgsDescription.eInsert));
                        basicRoof.ConstructSolidGeometryEx(true, true);

                        doc.DocUndoManager.AddElement(basicRoof);
                        view.Document.Insert(basicRoof, view.ActiveFoil, Document.UndoMode.NoUndo);
                    }

                    BaseRoofMergeGroup mergeGroup = xmlImport.RoofObject as BaseRoofMergeGroup;
                    if (mergeGroup != null)
                    {
                        // The merge group goes through the same steps, passing two flags to
                        // RebuildSurfaces and one to ConstructSolidGeometryEx.
                        mergeGroup.RebuildSurfaces(true, true);
                        AECEvents.FireOnInsertBaseObject(mergeGroup, new AECEventArgs(null, eAECEventArgsDescription.eInsert));
                        mergeGroup.ConstructSolidGeometryEx(true);

                        doc.DocUndoManager.AddElement(mergeGroup);
                        view.Document.Insert(mergeGroup, view.ActiveFoil, Document.UndoMode.NoUndo);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "OnXML_Import_Click_SDS", ex, LoggingType.Error);
            }
            finally
            {
                if (documentTransaction)
                {
                    doc.DocUndoManager.CloseEntry();
                }
                if (bModify)
                {
                    doc.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Collects every BaseRoofShape in the document's environment. If there is at least one, it
        /// lets the user edit the timber list settings and writes the report.
        /// </summary>
        private void OnTimberListClick(IView view, string identifier)
        {
            try
            {
                BEnvironment env = AECManager.GetEnvironment(view.Document);
                BaseObjectCollList RoofObjects = env.GetObjects(ObjectSearchScope.SearchAllObjects, null, typeof(BaseRoofShape));
                if (RoofObjects.Count > 0)
                {
                    // Timber list settings already stored in the document's data objects are
                    // reused. When none exist, a new TimberListData is made for this run, and it
                    // is not added to DataObjects here.
                    TimberListData _data = view.Document.DataObjects.GetTypedObject(typeof(TimberListData)) as TimberListData;
                    if (_data == null)
                    {
                        _data = new TimberListData();
                    }
                    // The roofs found are appended to RoofCollection, after whatever it already
                    // held.
                    _data.RoofCollection.AddRange(RoofObjects);
                    // The writer is built from the data object before the dialog opens. Write runs
                    // only when ShowDialog returns DialogResult.OK, so cancelling writes nothing.
                    TimberListReportWriter reportWriter = new TimberListReportWriter(_data);
                    // Show the property dialog for edit
                    if (_data.ShowDialog() == DialogResult.OK)
                    {
                        reportWriter.Write();
                    }                        
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "OnTimberListClick", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Builds the dormer page tree: a main page with eight detail children, then section pages,
        /// plus a wings page for four of the shapes, chosen by data.Typ.
        /// </summary>
        private static void _DormerAddedToPage(DormerBaseProperties data,
                                               AddDialogPagesEventArgs e)
        {
            // DormerMain => Dimensions
            DormerMainPage mainPage = new DormerMainPage();
            mainPage.SetDataReference(data);
            if (e.ParentPageNode != null)
            {
                e.ParentPageNode.PageNodes.Add(mainPage);
            }
            else if (e.PageContainer != null)
            {
                e.PageContainer.PageNodes.Add(mainPage);
            }

            // DormerMain => Materials
            RoofMaterialsPropertiesPage materialPage = new RoofMaterialsPropertiesPage(true);
            materialPage.SetDataReference(data);
            mainPage.PageNodes.Add(materialPage);

            // DormerMain => Cladding
            RoofCladdingPropertiesPage cladding = new RoofCladdingPropertiesPage(true);
            cladding.SetDataReference(data);
            mainPage.PageNodes.Add(cladding);

            // DormerMain => Wood and Dimensions
            WoodConstructionPage woodDim = new WoodConstructionPage(true);
            woodDim.SetDataReference(data);
            mainPage.PageNodes.Add(woodDim);

            WoodDimensionsPage woodDimensions = new WoodDimensionsPage(true);
            woodDimensions.SetDataReference(data);
            mainPage.PageNodes.Add(woodDimensions);

            // Rafter and eaves pages are built with false here, while the roof style pages pass
            // true. The other detail pages pass true in both places.
            RafterPage rafterPage = new RafterPage(false);
            rafterPage.SetDataReference(data);
            mainPage.PageNodes.Add(rafterPage);

            EavesDetails eavesDetailsPage = new EavesDetails(false);
            eavesDetailsPage.SetDataReference(data);
            mainPage.PageNodes.Add(eavesDetailsPage);

            VergeDetailsPropertiesPage vergeDetailsPage = new VergeDetailsPropertiesPage(true);
            vergeDetailsPage.SetDataReference(data);
            mainPage.PageNodes.Add(vergeDetailsPage);

            DormerWallPage wallPage = new DormerWallPage();
            wallPage.SetDataReference(data);
            mainPage.PageNodes.Add(wallPage);

            try
            {
                // Triangle, trapezoidal, segmental arc and eyebrow dormers each get one section
                // page at index 0 with a single allowed section type, plus a wings page at the top
                // level. Only these four set mainPage.Text. Shed, gable and hip match no case
                // here.
                switch (data.Typ)
                {
                    case eDormerTypes.eTriangle:
                        {
                            mainPage.Text = ResourceHelper.GetString("DormerTriangle");
                            RoofSectionType[] roofTypes = new RoofSectionType[1] { RoofSectionType.eFront };
                            _AddDormerSectionPage(data, e, roofTypes, null, 0);

                            DormerTrianglePage trianglePage = new DormerTrianglePage();
                            trianglePage.SetDataReference(data);
                            trianglePage.Text = ResourceHelper.GetString("DormerWings");
                            e.PageDialog.PageContainer.PageNodes.Add(trianglePage);

                        }
                        break;
                    case eDormerTypes.eTrapezoidal:
                        {
                            mainPage.Text = ResourceHelper.GetString("DormerTrapez");
                            RoofSectionType[] roofTypes = new RoofSectionType[1] { RoofSectionType.eCircumscribed };
                            _AddDormerSectionPage(data, e, roofTypes, null, 0);

                            DormerTrapezPage trapezPage = new DormerTrapezPage();
                            trapezPage.SetDataReference(data);
                            trapezPage.Text = ResourceHelper.GetString("DormerWings");
                            e.PageDialog.PageContainer.PageNodes.Add(trapezPage);
                        }
                        break;
                    case eDormerTypes.eSegmentalArc:
                        {
                            mainPage.Text = ResourceHelper.GetString("DormerArc");
                            RoofSectionType[] roofTypes = new RoofSectionType[1] { RoofSectionType.eFront };
                            _AddDormerSectionPage(data, e, roofTypes, null, 0);

                            DormerArcPage arcPage = new DormerArcPage();
                            arcPage.SetDataReference(data);
                            arcPage.Text = ResourceHelper.GetString("DormerWings");
                            e.PageDialog.PageContainer.PageNodes.Add(arcPage);
                        }
                        break;
                    case eDormerTypes.eEyebrow:
                        {
                            mainPage.Text = ResourceHelper.GetString("DormerEyebrow");
                            RoofSectionType[] roofTypes = new RoofSectionType[1] { RoofSectionType.eCircumscribed };
                            _AddDormerSectionPage(data, e, roofTypes, null, 0);

                            DormerEyebrowPage eyebrowPage = new DormerEyebrowPage();
                            eyebrowPage.SetDataReference(data);
                            eyebrowPage.Text = ResourceHelper.GetString("DormerWings");
                            e.PageDialog.PageContainer.PageNodes.Add(eyebrowPage);
                        }
                        break;

                }

                // DormerMain => Roof Sections
                int counter = data.RoofSections.Count;
                // Walks every section, but only shed, gable and hip add pages. Triangle has no
                // case, and the other three break because their index 0 page was added above.
                // Example for a gable with three sections: index 0 gets a front page allowing
                // eFront and eCircumscribed, and indices 1 and 2 get left and right pages allowing
                // eCircumscribed and ePlain.
                for (int index = 0; index < counter; index++)
                {
                    switch (data.Typ)
                    {
                        case eDormerTypes.eTrapezoidal:
                            break;
                        case eDormerTypes.eSegmentalArc:
                            break;
                        case eDormerTypes.eEyebrow:
                            break;
                        case eDormerTypes.eShed:
                            {
                                RoofSectionType[] roofTypes1 = new RoofSectionType[1] { RoofSectionType.eCircumscribed };
                                RoofSectionType[] roofTypes2 = new RoofSectionType[1] { RoofSectionType.eFront };
                                _AddDormerSectionPage(data, e, roofTypes1, roofTypes2, index);
                                break;
                            }
                        case eDormerTypes.eGable:
                            {
                                RoofSectionType[] roofTypes1 = new RoofSectionType[2]
		                                {RoofSectionType.eFront,RoofSectionType.eCircumscribed};
                                RoofSectionType[] roofTypes2 =
                                    new RoofSectionType[2] { RoofSectionType.eCircumscribed, RoofSectionType.ePlain };
                                _AddDormerSectionPage(data, e, roofTypes1, roofTypes2, index);
                                break;
                            }
                        case eDormerTypes.eHip:
                            {
                                // Hip front sections allow all four types (front, circumscribed,
                                // side, plain), while hip side sections allow the same two types
                                // as gable.
                                RoofSectionType[] roofTypes1 = new RoofSectionType[4] { RoofSectionType.eFront, RoofSectionType.eCircumscribed, RoofSectionType.eSide, RoofSectionType.ePlain }
                                ;
                                RoofSectionType[] roofTypes2 = new RoofSectionType[2]
		                                {RoofSectionType.eCircumscribed, RoofSectionType.ePlain};
                                _AddDormerSectionPage(data, e, roofTypes1, roofTypes2, index);
                                break;
                            }
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors while adding section or wings pages are logged; the main page and its
                // detail children were attached earlier and stay in place.
                Logging.Log(null, "Dormer_Add", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Adds one page for data.RoofSections[index]. Index 0 uses roofTypesFB with the front
        /// title, and 1 and 2 use roofTypesSID with the left and right titles. Any other index
        /// returns without a page, so at most three sections per dormer get pages.
        /// </summary>
        private static void _AddDormerSectionPage(DormerBaseProperties data,
                                                  AddDialogPagesEventArgs e,
                                                  RoofSectionType[] roofTypesFB,
                                                  RoofSectionType[] roofTypesSID,
                                                  int index)
        {
            string title = "";
            // The index must lie inside data.RoofSections, because it is used before the switch.
            // The fixed index 0 used for the four single-section shapes therefore needs at least
            // one section.
            RoofSection section = data.RoofSections[index];

            RoofSectionPage roofSectionPage = null;

            switch (index)
            {
                case 0:
                    roofSectionPage = new RoofSectionPage(index, roofTypesFB);
                    title = ResourceHelper.GetString("DormerFront");
                    break;
                case 1:
                    // The single-section shapes pass null for roofTypesSID; that array is never
                    // read for them, because they only call with index 0.
                    roofSectionPage = new RoofSectionPage(index, roofTypesSID);
                    title = ResourceHelper.GetString("DormerLeft");
                    break;
                case 2:
                    roofSectionPage = new RoofSectionPage(index, roofTypesSID);
                    title = ResourceHelper.GetString("DormerRight");
                    break;
            }

            if (roofSectionPage == null)
            {
                return;
            }

            // The page is stored back on the section and added at the top of the dialog's page
            // container, not under the dormer main page.
            roofSectionPage.SetDataReference(data);
            roofSectionPage.Text = title;
            data.RoofSections[index].DialogPage = roofSectionPage;
            e.PageDialog.PageContainer.PageNodes.Add(roofSectionPage);
        }

        /// <summary>
        /// Sets a RoofWindowCursor built from the requesting tool when the object is a roof window.
        /// For any other object e.Cursor is left as it was, so a cursor set by another handler is
        /// kept.
        /// </summary>
        private static void OnCursorRequest(BaseObject baseObject, CursorRequestEventArgs e)
        {
            if (baseObject is BaseRoofWindow)
            {
                e.Cursor = new RoofWindowCursor(e.Tool);
            }
        }

        /// <summary>
        /// The solar panel counterpart of OnCursorRequest. Both handlers listen to the same static
        /// CursorRequest event, and each one touches only its own object type.
        /// </summary>
        private static void OnSolarPanelCursorRequest(BaseObject baseObject, CursorRequestEventArgs e)
        {
            if (baseObject is BaseSolarPanel)
            {
                e.Cursor = new SolarPanelCursor(e.Tool);
            }
        }

        #endregion Private methods
    }
}
