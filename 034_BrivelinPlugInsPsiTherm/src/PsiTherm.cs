/*
 * Serves as the plug-in's entry class. Its constructor loads the plug-in's toolbar bitmaps into
 * one static image list and pairs each resulting index with a large image, while lazily built 32-
 * and 48-pixel lists supply the category and tool icons by the ICON_* indices. Menu, project-start
 * and tool-click handlers take the active view, find its thermal bridge detail through
 * PsiDetailElement.Find, return quietly when the view, map or detail is absent, and pass the work
 * to helper methods. Module files are picked in an OpenFileDialog whose filter comes from the
 * registered IO register, then inserted into the view. Display toggles flip one flag on the
 * detail's properties and redraw it. Much of the state is static, so every instance shares the
 * image lists, their indices and the settings.
 */
using System;
using System.Xml.Serialization;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.Remoting;
using System.Resources;
using System.Xml.Schema;
using Torvolio.CyCore;
using Torvolio.CyPlugIn;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Licensing;
using Torvolio.PrilaZo.IO;
using Brivelin.PlugIns.PsiTherm.Resources;
using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Global;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

namespace Brivelin.PlugIns.PsiTherm
{
	public partial class PsiTherm : IPlugIn, ILicenseComponent, ILicenseComponentDialog, IPsiTherm
	{
	    #region Variables
	    public static readonly Guid VIEMAN_PSIDETAIL_GUID = new Guid("aa4f686a-0df0-49cb-b4f8-59e88796b01e");
	    /// <summary>
	    /// Shared by every instance because it is static. The constructor clears and refills it,
	    /// and each Images.Add returns the position that is stored in the matching image_* field.
	    /// </summary>
	    static ImageList m_ld_images = new ImageList();
		/// <summary>
		/// Keyed by the same positions as m_ld_images, so a small toolbar image and its large
		/// counterpart are looked up with one index.
		/// </summary>
		static CategoryToolsData.LargeImageDic m_ld_bildersLarge = new CategoryToolsData.LargeImageDic();
		internal static long s_longStateA = -1L;
		internal static long s_longStateB = -1L;
		internal static string s_legacyDatabasePath = "";
		internal static string s_currentDatabasePath = "";
		internal static bool s_sessionUsesDatabase = false;
		internal static int s_intState = -1;
		internal const int ConstId27 = 27;
		internal const int ConstId28 = 28;
		internal const int ConstId29 = 29;
		internal const int ConstId20 = 20;
		internal const int ConstId21 = 21;
		internal const int s_sessionNotUsesDatabase = 5;
		private const string c_pluginName = "PsiTherm";
		string m_s_zielort;
		string m_s_name;
		string m_s_version;
		IPlugInHost _plugInHost;
		string m_s_path;
		string m_s_versionLang;
		CategoryToolsData _gArchitectCategoryTools;
		
		/// <summary>
		/// A single static slot, so PsiThermObject reports at most one instance even if several are
		/// constructed.
		/// </summary>
		private static PsiTherm s_psiTherm = null;
		private static PsiThermMainCrtl m_psiThermCtrl = null;
		private static Boundary4108Table s_boundary4108Table = null;
		private static ulong s_baseValue = 10000ul;
		private static ToolsData s_toolIfcPsiVersion = null;
		private static ToolsData s_toolPsiLib = null;
		private static ToolsData s_toolViPEws = null;
		private static PsiTherm.YM s_ym = null;
		private static int s_code = 14;
		static bool s_flagState = false;

		private static int image_neu;
		private static int image_psilogo;
		private static int image_Parameter;
		private static int image_EditPsiDetail_ExtendHow14;
		private static int image_EditPsiDetail_ExtendHow15;
		private static int image_EditPsiDetail_ExtendHow16;
		private static int image_EditPsiDetail_ExtendHow17;
		private static int image_get_from_Thermal;
		private static int image_EditPsiDetail_ExtendHowSurfaceType1;
		private static int image_EditPsiDetail_ExtendHowSurfaceType2;
		private static int image_EditPsiDetail_ExtendHowSurfaceType3;
		private static int image_EditPsiDetail_ExtendHowSurfaceType4;
		private static int image_EditPsiDetail_ExtendHow2d;
		private static int image_EditPsiDetail_ExtendHow3D;
		private static int image_2D_3D_Transform;
		private static int image_2D_3D_Transform2;
		private static int image_EditPsiDetail_ExtendHowSurfaceTypeHigh1;
		private static int image_EditPsiDetail_ExtendHowSurfaceTypeHigh2;
		private static int image_EditPsiDetail_ExtendHow20;
		private static int image_EditPsiDetail_ExtendHow21;
		private static int image_EditPsiDetail_ExtendHow22;
		private static int image_EditPsiDetail_ExtendHow23;
		private static int image_EditPsiDetail_ExtendHow24;
		private static int image_EditPsiDetail_ExtendHow30;
		private static int image_EditPsiDetail_ExtendHow31;
		private static int image_EditPsiDetail_ExtendHow34;
		private static int image_GermanFlag;
		private static int image_EditPsiDetail_ExtendHow_3D_add;
		private static int image_EditPsiDetail_ExtendHow_3D_addReverse;
		private static int image_EditPsiDetail_ExtendHow_IFC_to_3D;
		private static int image_EditPsiDetail_ExtendHow_RevitKonversationIcon;
		private static int image_EditPsiDetail_ExtendHow20_18;
		private static int image_EditPsiDetail_ExtendHow_InternalGap;
		private static int image_EditPsiDetail_ExtendHow16_38;

	    #endregion Variables

		/// <summary>
		/// This returns the static instance field. It is null until Initialize assigns s_psiTherm;
		/// the constructor does not assign it.
		/// </summary>
		public static IPsiTherm PsiThermObject => s_psiTherm;

		/// <summary>
		/// Per-instance holder for the two material image indices. Unlike the static image_*
		/// fields, each new PsiTherm gets its own copy, filled at the end of the constructor.
		/// </summary>
		private PsiTherm.MaterialImageIndices materialImages = new MaterialImageIndices();
		private bool toolbarStatus_LockVisibilities = true;

		#region Constructor
		/// <summary>
		/// The constructor leaves the host and install path null. Anything that reads _plugInHost or
		/// m_s_path before they are set elsewhere must handle null.
		/// </summary>
		public PsiTherm()
		{
			m_s_path = null;
			// The display name is read through ResourceHelper, not taken from the c_pluginName
			// constant.
			m_s_name = ResourceHelper.GetString("PsiTherm.Name");
			m_s_zielort = GlobalTexts.PsiTherm_PluginStringRessource_FolderClconpsi;
			// Windows Forms Application.ProductVersion reports the product version of the running
			// application's entry assembly, not of this plug-in's own assembly.
			m_s_version = System.Windows.Forms.Application.ProductVersion;
			_plugInHost = null;

			DateTime dt;
			dt = System.DateTime.Now;
			// Built from the current date at construction as day, month and year joined by single
			// spaces with no zero padding, so day 5 of month 3 yields "5 3 " followed by the year.
			m_s_versionLang = dt.Day.ToString()+" "+
				dt.Month.ToString()+" "+
				dt.Year.ToString();

			// Magenta pixels become transparent because every Add below passes this
			// TransparentColor as the mask colour.
			m_ld_images.TransparentColor = Color.Magenta;
			// Clearing first makes the returned indices start at 0 on each construction. Without
			// it, a second instance would append 36 more images and every image_* field would
			// shift by 36.
			m_ld_images.Images.Clear();
			// The Bitmap(Type, string) constructor loads a manifest resource from the PsiTherm
			// assembly, scoped by the type's namespace. An unknown resource name throws
			// ArgumentException and aborts construction.
			Bitmap bmp = new Bitmap(typeof(PsiTherm),"PsiTherm.bmp");
			// Images.Add returns the new image's index. With the list just cleared, this first
			// image gets 0, and the Adds below count up from there to 34 and 35 for the two
			// material images.
			image_neu = m_ld_images.Images.Add (bmp, m_ld_images.TransparentColor);
			// The large-image entry must use the index just returned so that a lookup by image_neu
			// finds the large picture.
			m_ld_bildersLarge.Add(PsiTherm.image_neu, Properties.Resources.Image_P_000);

			image_psilogo = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"image_psilogo.bmp"), m_ld_images.TransparentColor);
			image_Parameter = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"ico_Dump.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow14 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow14.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow15 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow15.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow16 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow16.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow17 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow17.bmp"), m_ld_images.TransparentColor);
			image_get_from_Thermal = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"icon_get_from_Thermal_32x32.bmp"), m_ld_images.TransparentColor);
			// SurfaceType1 draws from EditPsiDetail_ExtendHow5.bmp, the same bitmap later reused
			// for both SurfaceTypeHigh fields. Each Add still creates a separate index, here 8.
			image_EditPsiDetail_ExtendHowSurfaceType1 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow5.bmp"), m_ld_images.TransparentColor);

			// Pairing happens after the group of Adds, and the keys are the indices 1 to 8 just
			// stored in the static fields.
			m_ld_bildersLarge.Add(PsiTherm.image_psilogo, Properties.Resources.Image_P_001);
			m_ld_bildersLarge.Add(PsiTherm.image_Parameter, Properties.Resources.Image_P_011);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow14, Properties.Resources.Image_P_010);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow15, Properties.Resources.Image_P_014);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow16, Properties.Resources.Image_P_015);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow17, Properties.Resources.Image_P_016);
			m_ld_bildersLarge.Add(PsiTherm.image_get_from_Thermal, Properties.Resources.Image_P_017);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceType1, Properties.Resources.Image_P_013);
			
			// These continue the index sequence, taking 9 through 15.
			image_EditPsiDetail_ExtendHowSurfaceType2 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow6.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHowSurfaceType3 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow7.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHowSurfaceType4 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow8.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow2d = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow2d.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow3D = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow3D.bmp"), m_ld_images.TransparentColor);
			image_2D_3D_Transform = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"2D_3D_Transform.bmp"), m_ld_images.TransparentColor);
			// Loads the same 2D_3D_Transform.bmp as the line above but receives its own index, 15.
			// The two indices are given different large images, Image_P_004 and Image_P_027.
			image_2D_3D_Transform2 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"2D_3D_Transform.bmp"), m_ld_images.TransparentColor);
			
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceType3, Properties.Resources.Image_P_002);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceType4, Properties.Resources.Image_P_025);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow2d, Properties.Resources.Image_P_003);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow3D, Properties.Resources.Image_P_026);
			m_ld_bildersLarge.Add(PsiTherm.image_2D_3D_Transform, Properties.Resources.Image_P_004);
			m_ld_bildersLarge.Add(PsiTherm.image_2D_3D_Transform2, Properties.Resources.Image_P_027);
			
			// Both High fields load EditPsiDetail_ExtendHow5.bmp and get indices 16 and 17. Both
			// are paired below with the same large image, Image_P_005.
			image_EditPsiDetail_ExtendHowSurfaceTypeHigh1 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow5.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHowSurfaceTypeHigh2 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow5.bmp"), m_ld_images.TransparentColor);
			
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceTypeHigh1, Properties.Resources.Image_P_005);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceTypeHigh2, Properties.Resources.Image_P_005);
			
			// Indices 18 to 22 go to the five ExtendHow20 to ExtendHow24 bitmaps.
			image_EditPsiDetail_ExtendHow20 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow20.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow21 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow21.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow22 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow22.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow23 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow23.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow24 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow24.bmp"), m_ld_images.TransparentColor);
			
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow20, Properties.Resources.Image_P_006);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow21, Properties.Resources.Image_P_007);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow22, Properties.Resources.Image_P_008);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow23, Properties.Resources.Image_P_028);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow24, Properties.Resources.Image_P_029);
			
			// These two bitmaps take indices 23 and 24.
			image_EditPsiDetail_ExtendHow30 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow30.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow31 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow31.bmp"), m_ld_images.TransparentColor);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow30, Properties.Resources.Image_P_009);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow31, Properties.Resources.Image_P_030);
			
			// ExtendHow34 is loaded from EditPsiDetail_ExtendHow4.bmp and gets index 25. The flag
			// image follows at 26, and both share large image Image_P_012.
			image_EditPsiDetail_ExtendHow34 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow4.bmp"), m_ld_images.TransparentColor);
			image_GermanFlag = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_GermanFlag.bmp"), m_ld_images.TransparentColor);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow34, Properties.Resources.Image_P_012);
			m_ld_bildersLarge.Add(PsiTherm.image_GermanFlag, Properties.Resources.Image_P_012);
			
			// From here the bitmaps come from the strongly typed Properties.Resources members
			// instead of named manifest resources, continuing at indices 27 to 33.
			image_EditPsiDetail_ExtendHow_3D_add = m_ld_images.Images.Add (Properties.Resources.EditPsiDetail_ExtendHow3_D_add, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_3D_addReverse = m_ld_images.Images.Add (Properties.Resources.EditPsiDetail_ExtendHow3_D_add_Reverse, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_IFC_to_3D = m_ld_images.Images.Add (Properties.Resources.EditPsiDetail_ExtendHow_IFC_to3D_20, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_RevitKonversationIcon = m_ld_images.Images.Add (Properties.Resources.AddRVTConv20, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow20_18 = m_ld_images.Images.Add (Properties.Resources.createtransition_20x18, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_InternalGap = m_ld_images.Images.Add (Properties.Resources.EditPsiDetailExtendHow6, m_ld_images.TransparentColor);
			// The resource property is cast to Image to match the Add(Image, Color) overload.
			image_EditPsiDetail_ExtendHow16_38 = m_ld_images.Images.Add ((Image)Properties.Resources.adddim_16x38, m_ld_images.TransparentColor);
			// The two material image indices are stored in materialImages, not in static fields. They still
			// live in the shared static image list, so their values depend on every Add made
			// before them.
			materialImages.image_MaterialPic_16x16 = m_ld_images.Images.Add (Properties.Resources.MaterialPic16, m_ld_images.TransparentColor);
			materialImages.image_MaterialSet_16x16 = m_ld_images.Images.Add (Properties.Resources.MaterialSet16, m_ld_images.TransparentColor);

			// Large images for indices 27 to 35. Both material indices, 34 and 35, map to
			// Image_P_024.
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_3D_add, Properties.Resources.Image_P_032);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_3D_addReverse, Properties.Resources.Image_P_018);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_IFC_to_3D, Properties.Resources.Image_P_019);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_RevitKonversationIcon, Properties.Resources.Image_P_020);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow20_18, Properties.Resources.Image_P_021);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_InternalGap, Properties.Resources.Image_P_023);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow16_38, Properties.Resources.Image_P_022);
			m_ld_bildersLarge.Add(materialImages.image_MaterialPic_16x16, Properties.Resources.Image_P_024);
			m_ld_bildersLarge.Add(materialImages.image_MaterialSet_16x16, Properties.Resources.Image_P_024);
		}
		#endregion Constructor

		#region Category, tools and images
		/// <summary>
		/// Edition of the program the tools are laid out for: 2 the viewer, 0 and 5 the full
		/// program; negative until Initialize sets it.
		/// </summary>
		private static int _iTypeOfProgram = -1;
		/// <summary>
		/// Maximum number of nodes of the FE mesh the edition allows (Initialize sets it).
		/// </summary>
		private static int _maxBB2Size = 25000;
		/// <summary>
		/// Tools kept after setup: the colour bar, material legend and boundary legend.
		/// </summary>
		private ToolsData _colorBarTool;
		private ToolsData _materialLegendTool;
		private ToolsData _boundaryLegendTool;
		/// <summary>
		/// File type ID of the registered thermal bridge module files.
		/// </summary>
		private int m_oModuleBB2IORegister = -1;

		/// <summary>
		/// Maximum number of nodes of the FE mesh.
		/// </summary>
		internal static ulong MaxCountNodes
		{
			// Converts _maxBB2Size on every read, so a value Initialize sets is seen here at once.
			// With the default, the result is 25000.
			get { return (ulong)_maxBB2Size; }
		}

		// Indices of the category's and tools' images in ImageList32 and ImageList48; the order
		// is the order of s_iconNames.
		internal const int ICON_INDEX_PSIThermV2D = 0;
		internal const int ICON_INDEX_PsiNew = 1;
		internal const int ICON_INDEX_PsiNew3 = 2;
		internal const int ICON_INDEX_PsiNewFromXML = 3;
		internal const int ICON_INDEX_PsiNet = 4;
		internal const int ICON_INDEX_PsiNetRect = 5;
		internal const int ICON_INDEX_PsiNetPoly = 6;
		internal const int ICON_INDEX_PsiNetPolyTool = 7;
		internal const int ICON_INDEX_PsiNetCross = 8;
		internal const int ICON_INDEX_GlaceableHeatSource = 9;
		internal const int ICON_INDEX_HeatSourceTool = 10;
		internal const int ICON_Boundary = 11;
		internal const int ICON_BoundaryType = 12;
		internal const int ICON_BoundaryFree = 13;
		internal const int ICON_InsideBoundaryCondition = 14;
		internal const int ICON_OutsideBoundaryCondition = 15;
		internal const int ICON_UValueSection = 16;
		internal const int ICON_UValueSectionTool = 17;
		internal const int ICON_INDEX_Temperatur = 18;
		internal const int ICON_INDEX_TemperaturLabel = 19;
		internal const int ICON_INDEX_EvaluationColor = 20;
		internal const int ICON_INDEX_PrintBox = 21;
		internal const int ICON_INDEX_ColorBar = 22;
		internal const int ICON_INDEX_MatLegend = 23;
		internal const int ICON_INDEX_BoundLegend = 24;
		internal const int ICON_INDEX_Grid = 25;
		internal const int ICON_INDEX_GridTool = 26;
		internal const int ICON_INDEX_Mesh = 27;
		internal const int ICON_INDEX_ColorNet = 28;
		internal const int ICON_INDEX_IsoColor = 29;
		internal const int ICON_INDEX_Iso = 30;
		internal const int ICON_INDEX_HeatFlowArrow = 31;

		/// <summary>
		/// Names of the images in Resources/Images.resx, in the order of the ICON_* indices.
		/// </summary>
		private static readonly string[] s_iconNames = new string[]
		{
			"iconPSIThermV2D", "iconPsiNew", "iconPsiNew3", "iconPsiNewFromXML", "iconPsiNet", "iconPsiNetRect",
			"iconPsiNetPoly", "iconPsiNetPolyTool", "iconPsiNetCross", "iconGlaceableHeatSource", "iconHeatSourceTool",
			"iconBoundary", "iconBoundaryType", "iconBoundaryFree", "iconInsideBoundaryCondition",
			"iconOutsideBoundaryCondition", "iconUValueSection", "iconUValueSectionTool", "iconTemperatur",
			"iconTemperaturLabel", "iconEvaluationColor", "iconPrintBox", "iconColorBar", "iconMatLegend",
			"iconBoundLegend", "iconGrid", "iconGridTool", "iconMesh", "iconColorNet", "iconIsoColor", "iconIso",
			"iconHeatFlowArrow"
		};
		/// <summary>
		/// Cached 32-pixel list, null until ImageList32 is first read.
		/// </summary>
		private static ImageList s_imageList32;
		/// <summary>
		/// Cached 48-pixel map, null until ImageList48 is first read.
		/// </summary>
		private static CategoryToolsData.LargeImageDic s_imageList48;

		/// <summary>
		/// The category's and tools' images, 32 x 32 pixels (built on first use).
		/// </summary>
		internal static ImageList ImageList32
		{
			get
			{
				// Built once. Later reads return the cached list, so a resource change after first
				// use is not picked up.
				if (s_imageList32 == null)
				{
					ImageList list = new ImageList();
					// A 32-bit depth keeps the alpha channel of the loaded bitmaps instead of
					// reducing them to a palette.
					list.ColorDepth = ColorDepth.Depth32Bit;
					// ImageList scales every added image to this size, so a bitmap of another size
					// is stretched to 32 x 32.
					list.ImageSize = new Size(32, 32);
					// Adding in array order makes each list index equal the array position, which
					// the ICON_* constants rely on. For example, ICON_INDEX_Grid (25) selects
					// "iconGrid", the 26th name. The array holds 32 names for indices 0 to 31.
					foreach (string name in s_iconNames)
					{
						list.Images.Add(ResourceHelper.LoadBitmap(name, 32));
					}
					// The field is assigned only after every bitmap has loaded. If a load throws,
					// the cache stays null and the next read tries again.
					s_imageList32 = list;
				}
				return s_imageList32;
			}
		}

		/// <summary>
		/// The category's and tools' large images, 48 x 48 pixels, under the same indices as in
		/// ImageList32.
		/// </summary>
		internal static CategoryToolsData.LargeImageDic ImageList48
		{
			get
			{
				if (s_imageList48 == null)
				{
					CategoryToolsData.LargeImageDic images = new CategoryToolsData.LargeImageDic();
					for (int i = 0; i < s_iconNames.Length; i++)
					{
						// The loop counter is the key, so key 22 is "iconColorBar", exactly as
						// ICON_INDEX_ColorBar expects and as at index 22 in ImageList32.
						images.Add(i, ResourceHelper.LoadBitmap(s_iconNames[i], 48));
					}
					// As in ImageList32, the cache is assigned only once the map is complete.
					s_imageList48 = images;
				}
				return s_imageList48;
			}
		}

		/// <summary>
		/// Enables the category's tools while a thermal bridge detail is shown in the active view
		/// and disables them otherwise.
		/// </summary>
		private void UpdateCategoryTools()
		{
			IView view = Torvolio.CyCore.Application.ActiveView;
			// No active view or no view map makes detailShown false. A foil that is not a BFoil
			// becomes null through the as cast before Find is asked.
			bool detailShown = view != null && view.ViewMap != null && PsiDetailElement.Find(view.ViewMap.ViewFoil as BFoil) != null;
			// Passes true only when a detail was found, so the tools follow whichever view is
			// active when this runs.
			EnablePsiThermTools(detailShown);
		}
		#endregion Category, tools and images

		#region Menu and project start handlers
		/// <summary>
		/// Tools menu: creates a thermal bridge detail from the active view.
		/// </summary>
		private void OnInsertCategory(IView activeView, string key)
		{
			// Makes the same call as the tool clicks OnInsertCommandClick and
			// OnInsertCommandClickDetailV3, so the menu entry and both tools behave identically.
			Dot5Foil(activeView);
		}

		/// <summary>
		/// Settings menu: shows the plug-in's control for the detail of the active view.
		/// </summary>
		private void OnSettingsCategory(IView activeView, string key)
		{
			// The order is registration if bq is still null, then OnChangedView for the active
			// view, then the dialog. This way the dialog opens after the view change has been
			// handled, the same order UpdateViews keeps before redrawing.
			if (bq == null)
			{
				RegisterToolBox();
			}
			OnChangedView(activeView, EventArgs.Empty);
			ShowPsiThermDialog();
		}

		/// <summary>
		/// File menu: inserts a module file into the active detail; the module must be of the
		/// detail's calculation type.
		/// </summary>
		private void OnOpenPSIModuleFile(IView activeView, string key)
		{
			// Without a view or map there is no foil to search, so the command does nothing.
			if (activeView == null || activeView.ViewMap == null)
			{
				return;
			}
			PsiDetailElement detail = PsiDetailElement.Find(activeView.ViewMap.ViewFoil as BFoil);
			if (detail == null)
			{
				return;
			}
			// The detail's ModuleCalcType picks both the dialog's starting folder and the type
			// handed to InsertModule, so a module is inserted under the type of the detail it goes
			// into.
			string fileName = AskModuleFile(detail.PsiProps.ModuleCalcType);
			// Null means the dialog was cancelled, and then nothing is inserted.
			if (fileName != null)
			{
				InsertModule(activeView, fileName, detail.PsiProps.ModuleCalcType);
			}
		}

		/// <summary>
		/// File menu: inserts a BB2 (reference) module file into the active view.
		/// </summary>
		private void OnOpenBB2Model(IView activeView, string key)
		{
			// Unlike OnOpenPSIModuleFile, this needs no existing detail, because the calculation
			// type is fixed to reference.
			string fileName = AskModuleFile(ePsiThermModuleCalcType.reference);
			if (fileName != null)
			{
				InsertModule(activeView, fileName, ePsiThermModuleCalcType.reference);
			}
		}

		/// <summary>
		/// File and view menu: starts a new module detail (reference calculation) in the active
		/// document, or in a new document when none is open.
		/// </summary>
		private void OnOpenPsiBBReportFactory(IView activeView, string key)
		{
			// With no view or no document, a new document is created with a project start category
			// whose event handler is OnNewProjectStartBB2Model, instead of calling that method
			// directly.
			if (activeView == null || activeView.Document == null)
			{
				ProjectStartCategorie categorie = new ProjectStartCategorie(Strings.strModuleTypBB2, 20, true);
				categorie.projectStartCategorieEventHandler += new ProjectStartCategorieEventHandler(this.OnNewProjectStartBB2Model);
				Torvolio.CyCore.Application.DocManager.NewDocument(true, categorie);
				return;
			}
			ViewMan2D viewMan = activeView.ViewMap.ViewMan as ViewMan2D;
			// Otherwise the handler is called straight away with the active foil. A view manager
			// that is not a ViewMan2D supplies no scale, so 20.0 is used.
			OnNewProjectStartBB2Model(activeView.Document, activeView.ActiveFoil, viewMan != null ? viewMan.Scale : 20.0);
		}

		/// <summary>
		/// The module file the user picks from the module folder of the calculation type; null
		/// when the dialog is cancelled.
		/// </summary>
		private string AskModuleFile(ePsiThermModuleCalcType calcType)
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				// m_oModuleBB2IORegister starts at -1. If the registry yields no register, or the
				// register has no loadable types, the dialog keeps its default filter.
				IORegister register = IOManager.IORegistry[m_oModuleBB2IORegister];
				if (register != null && register.LoadableFileTypes.Count > 0)
				{
					string filter = "";
					foreach (IFileTypeDescription fileType in register.LoadableFileTypes)
					{
						// Entries are joined with "|", the separator OpenFileDialog.Filter uses
						// between entries. Two file types give "first|second", each part being
						// that type's own composed filter text. There is no leading separator
						// because the first entry is added while the filter is still empty.
						filter += (filter.Length > 0 ? "|" : "") + fileType.ComposeFileDialogFilterText();
					}
					dialog.Filter = filter;
				}
				dialog.InitialDirectory = PsiModuleSymbol.GetPath(calcType);
				// The file name is read before the using block disposes the dialog. Any result
				// other than OK, such as Cancel, returns null.
				return dialog.ShowDialog() == DialogResult.OK ? dialog.FileName : null;
			}
		}

		/// <summary>
		/// Project start: the detail view of a new BB2 module (reference calculation).
		/// </summary>
		private IView OnNewProjectStartBB2Model(Document document, BFoil activeFoil, double scale)
		{
			// The start method reports its view through e.returnedData. The as cast yields null
			// when nothing was stored there or when the stored value is not an IView.
			ProjectStartCategorieEventArgs e = new ProjectStartCategorieEventArgs(document, activeFoil, scale);
			pSAS_PsiModule_Start(e);
			return e.returnedData as IView;
		}

		/// <summary>
		/// Project start: the detail view of a new own module (calculated with its real geometry).
		/// </summary>
		private IView OnNewProjectStartOwnModel(Document document, BFoil activeFoil, double scale)
		{
			ProjectStartCategorieEventArgs e = new ProjectStartCategorieEventArgs(document, activeFoil, scale);
			// Same pattern as OnNewProjectStartBB2Model, except that pSAS_PsiModule_Start_2 is
			// called.
			pSAS_PsiModule_Start_2(e);
			return e.returnedData as IView;
		}
		#endregion Menu and project start handlers

		#region Tool click handlers
		/// <summary>
		/// Tool-click counterpart of OnInsertCategory; it calls the same Dot5Foil.
		/// </summary>
		private void OnInsertCommandClick(IView activeView, Guid toolId)
		{
			Dot5Foil(activeView);
		}

		/// <summary>
		/// A new detail from an XML geometry file: no reader of such a file is part of this program, so the function
		/// is reported as not available, as the plug-in does for its other missing functions.
		/// </summary>
		private void OnInsertCommandClickDetailFromXML(IView activeView, Guid toolId)
		{
			Torvolio.CyCore.Document.ShowFunctionNotAvailable();
		}

		private void OnInsertCommandClickDetailV3(IView activeView, Guid toolId)
		{
			Dot5Foil(activeView);
		}

		/// <summary>
		/// The tool handlers from here on only forward the view and the unchanged tool id to the
		/// matching OnTool* method.
		/// </summary>
		private void OnInsertCommandClickRect(IView activeView, Guid toolId)
		{
			OnToolSuperElementRect(activeView, toolId);
		}

		private void OnInsertCommandClickPoly(IView activeView, Guid toolId)
		{
			OnToolSuperElementPoly(activeView, toolId);
		}

		private void OnInsertCommandClickCross(IView activeView, Guid toolId)
		{
			OnToolCrossSection(activeView, toolId);
		}

		private void OnInsertCommandClickHS(IView activeView, Guid toolId)
		{
			OnToolHeatSource(activeView, toolId);
		}

		/// <summary>
		/// The boundary clicks split by geometry. The plain inside and outside tools start polyline
		/// tools, the Type tools start line tools, and the Free pair starts a free line (Inside)
		/// and a free polyline (Outside).
		/// </summary>
		private void OnInsertCommandClickBoundaryInside(IView activeView, Guid toolId)
		{
			OnToolBoundaryInsidePolyline(activeView, toolId);
		}

		private void OnInsertCommandClickBoundaryOutside(IView activeView, Guid toolId)
		{
			OnToolBoundaryOutsidePolyline(activeView, toolId);
		}

		private void OnInsertCommandClickBoundaryTypeInside(IView activeView, Guid toolId)
		{
			OnToolBoundaryInsideLine(activeView, toolId);
		}

		private void OnInsertCommandClickBoundaryTypeOutside(IView activeView, Guid toolId)
		{
			OnToolBoundaryOutsideLine(activeView, toolId);
		}

		private void OnInsertCommandClickBoundaryFreeInside(IView activeView, Guid toolId)
		{
			OnToolBoundaryFreeLine(activeView, toolId);
		}

		private void OnInsertCommandClickBoundaryFreeOutside(IView activeView, Guid toolId)
		{
			OnToolBoundaryFreePolyline(activeView, toolId);
		}

		private void OnInsertCommandClickUValueSection(IView activeView, Guid toolId)
		{
			// The U-value section tool forwards to OnToolEvenCreateU.
			OnToolEvenCreateU(activeView, toolId);
		}

		private void OnInsertCommandClickTemperatur(IView activeView, Guid toolId)
		{
			OnToolTemperatureLabel(activeView, toolId);
		}

		private void OnInsertCommandClickEval(IView activeView, Guid toolId)
		{
			OnToolEvaluationLine(activeView, toolId);
		}

		private void OnInsertCommandClickExtraEvaluation(IView activeView, Guid toolId)
		{
			// The extra evaluation click forwards to OnToolTrialEvaluationLine, not to the
			// evaluation line tool used by OnInsertCommandClickEval.
			OnToolTrialEvaluationLine(activeView, toolId);
		}

		private void OnInsertCommandClickPrintBox(IView activeView, Guid toolId)
		{
			OnToolPrintBox(activeView, toolId);
		}

		private void OnInsertCommandClickTemperatureColorBar(IView activeView, Guid toolId)
		{
			OnToolColorBar(activeView, toolId);
		}

		private void OnInsertCommandClickMaterialLegend(IView activeView, Guid toolId)
		{
			OnToolMaterialLegend(activeView, toolId);
		}

		private void OnInsertCommandClickBoundaryLegend(IView activeView, Guid toolId)
		{
			OnToolBoundaryLegend(activeView, toolId);
		}

		/// <summary>
		/// Meshes and calculates the detail of the active view and shows the results.
		/// </summary>
		private void OnInsertCommandClickGrid(IView activeView, Guid toolId)
		{
			Calculate(activeView, true);
		}

		private void OnInsertCommandClickGridToolViewMesh(IView activeView, Guid toolId)
		{
			// Each lambda inverts one boolean of PsiDetailProperties, so a second click restores
			// the previous state.
			ToggleDrawing(activeView, p => p.DrawFEMElements = !p.DrawFEMElements);
		}

		private void OnInsertCommandClickGridToolViewColorNet(IView activeView, Guid toolId)
		{
			ToggleDrawing(activeView, p => p.DrawFillColor = !p.DrawFillColor);
		}

		private void OnInsertCommandClickGridToolViewLines(IView activeView, Guid toolId)
		{
			// The Lines tool toggles DrawIsotherms, while the IsoLines tool toggles
			// DrawIsoWithLettering.
			ToggleDrawing(activeView, p => p.DrawIsotherms = !p.DrawIsotherms);
		}

		private void OnInsertCommandClickGridToolViewIsoLines(IView activeView, Guid toolId)
		{
			ToggleDrawing(activeView, p => p.DrawIsoWithLettering = !p.DrawIsoWithLettering);
		}

		private void OnInsertCommandClickHeatFlowArrow(IView activeView, Guid toolId)
		{
			ToggleDrawing(activeView, p => p.DrawHeatFlowArrows = !p.DrawHeatFlowArrows);
		}

		/// <summary>
		/// Switches a display setting of the active view's detail and draws the detail again.
		/// </summary>
		private static void ToggleDrawing(IView activeView, Action<PsiDetailProperties> toggle)
		{
			// Nothing is toggled when there is no view, no map, no detail, or a detail without
			// properties.
			if (activeView == null || activeView.ViewMap == null)
			{
				return;
			}
			PsiDetailElement detail = PsiDetailElement.Find(activeView.ViewMap.ViewFoil as BFoil);
			if (detail == null || detail.PsiProps == null)
			{
				return;
			}
			// The flag changes on the detail's own properties object, so the new value stays with
			// the detail. UpdateDrawing then receives that same object.
			toggle(detail.PsiProps);
			PsiDetailElement.UpdateDrawing(activeView, detail.PsiProps);
		}

		/// <summary>
		/// After a detail's settings changed: binds the plug-in's control to the detail of the
		/// active view again and draws that detail anew.
		/// </summary>
		internal static void UpdateViews()
		{
			// Uses the application's active view rather than a passed one, so it acts on whichever
			// view is active at the time of the call.
			IView view = Torvolio.CyCore.Application.ActiveView;
			if (view == null || view.ViewMap == null)
			{
				return;
			}
			PsiDetailElement detail = PsiDetailElement.Find(view.ViewMap.ViewFoil as BFoil);
			if (detail == null || detail.PsiProps == null)
			{
				return;
			}
			// OnChangedView runs before the redraw, the same order OnSettingsCategory keeps before
			// showing the dialog.
			OnChangedView(view, EventArgs.Empty);
			PsiDetailElement.UpdateDrawing(view, detail.PsiProps);
		}
		#endregion Tool click handlers
	}
}
