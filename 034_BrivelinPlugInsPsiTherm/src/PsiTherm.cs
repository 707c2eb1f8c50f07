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
using Brivelin.PlugIns.PsiTherm.Files;
using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Global;
using Brivelin.PlugIns.PsiTherm.Source.Color_Editor;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Source.Functions;
using Brivelin.PlugIns.PsiTherm.Forms.Modul_4115_DynamicModeling_Step_1_4_m_dZ;
using Brivelin.PlugIns.PsiTherm.Forms.Modul_4115_DynamicModeling_Step_2_Control_Loop;

namespace Brivelin.PlugIns.PsiTherm
{
	public partial class PsiTherm : IPlugIn, ILicenseComponent, ILicenseComponentDialog, IPsiTherm
	{
	    #region Variables
	    /// <summary>
	    /// This is a fixed identifier. Changing it breaks any stored reference to it.
	    /// </summary>
	    public static readonly Guid VIEMAN_PSIDETAIL_GUID = new Guid("aa4f686a-0df0-49cb-b4f8-59e88796b01e");
	    static ImageList m_ld_images = new ImageList();
		static CategoryToolsData.LargeImageDic m_ld_bildersLarge = new CategoryToolsData.LargeImageDic();
		/// <summary>
		/// These state fields start at -1 and the paths start empty. They are static, so every
		/// PsiTherm instance shares them.
		/// </summary>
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
		IPlugInHost m_host;
		string m_s_path;
		string m_s_versionLang;
		CategoryToolsData m_ctd;
		
		private static PsiTherm s_psiTherm = null;
		private static PsiThermMainCrtl m_psiThermCtrl = null;
		private static Boundary4108Table s_boundary4108Table = null;
		/// <summary>
		/// These are static defaults shared by all instances.
		/// </summary>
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
		/// This returns the static instance field. It is null until something assigns s_psiTherm;
		/// the constructor shown here does not assign it.
		/// </summary>
		public static IPsiTherm PsiThermObject => s_psiTherm;

		private PsiTherm.FM fm = new FM();
		/// <summary>
		/// Visibility locking is on by default for each new instance.
		/// </summary>
		private bool toolbarStatus_LockVisibilities = true;

		#region Constructor
		/// <summary>
		/// The constructor leaves the host and install path null. Anything that reads m_host or
		/// m_s_path before they are set elsewhere must handle null.
		/// </summary>
		public PsiTherm()
		{
			m_s_path = null;
			m_s_name = ResourceHelper.GetString("PsiTherm.Name");
			// The target folder name is taken from a localized text resource rather than
			// hard-coded.
			m_s_zielort = GlobalTexts.PsiTherm_PluginStringRessource_FolderClconpsi;
			// The version is the running application's ProductVersion, which is the host
			// executable's, not necessarily this assembly's.
			m_s_version = System.Windows.Forms.Application.ProductVersion;
			m_host = null;

			DateTime dt;
			dt = System.DateTime.Now;
			// Day, month and year are joined without zero padding; for example, 5 March 2024 gives
			// "5 3 2024". The text comes from the clock at construction time, not from the
			// assembly.
			m_s_versionLang = dt.Day.ToString()+" "+
				dt.Month.ToString()+" "+
				dt.Year.ToString();

			// Magenta pixels in every bitmap added below become transparent. Each Add passes this
			// colour explicitly, so changing it here changes the mask for all images.
			m_ld_images.TransparentColor = Color.Magenta;
			// Clearing first means the image list holds only this constructor's images, so the
			// first Add returns index 0. Every index stored below depends on that order; a second
			// instance rebuilds the shared static list the same way.
			m_ld_images.Images.Clear();
			// The bitmap is read from a manifest resource next to the PsiTherm type. If the
			// resource name is not found, the Bitmap constructor throws and the plug-in instance
			// is not created.
			Bitmap bmp = new Bitmap(typeof(PsiTherm),"PsiTherm.bmp");
			// ImageList.Images.Add returns the new image's index in the list. That index is the
			// key for the small image and for its large partner in m_ld_bildersLarge, so moving,
			// inserting or removing an Add shifts every later index.
			image_neu = m_ld_images.Images.Add (bmp, m_ld_images.TransparentColor);
			// Each large image must be registered under the same index as its small image. The
			// large dictionary is keyed only by that integer, so a wrong key shows the wrong large
			// picture without raising an error.
			m_ld_bildersLarge.Add(PsiTherm.image_neu, Properties.Resources.Image_P_000);

			image_psilogo = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"image_psilogo.bmp"), m_ld_images.TransparentColor);
			image_Parameter = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"ico_Dump.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow14 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow14.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow15 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow15.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow16 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow16.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow17 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow17.bmp"), m_ld_images.TransparentColor);
			image_get_from_Thermal = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"icon_get_from_Thermal_32x32.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHowSurfaceType1 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow5.bmp"), m_ld_images.TransparentColor);

			m_ld_bildersLarge.Add(PsiTherm.image_psilogo, Properties.Resources.Image_P_001);
			m_ld_bildersLarge.Add(PsiTherm.image_Parameter, Properties.Resources.Image_P_011);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow14, Properties.Resources.Image_P_010);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow15, Properties.Resources.Image_P_014);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow16, Properties.Resources.Image_P_015);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow17, Properties.Resources.Image_P_016);
			m_ld_bildersLarge.Add(PsiTherm.image_get_from_Thermal, Properties.Resources.Image_P_017);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceType1, Properties.Resources.Image_P_013);
			
			// SurfaceType2 gets a small image only. No large image is registered for its index in
			// this constructor.
			image_EditPsiDetail_ExtendHowSurfaceType2 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow6.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHowSurfaceType3 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow7.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHowSurfaceType4 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow8.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow2d = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow2d.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow3D = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow3D.bmp"), m_ld_images.TransparentColor);
			image_2D_3D_Transform = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"2D_3D_Transform.bmp"), m_ld_images.TransparentColor);
			// This adds the same bitmap a second time so it gets its own index. That lets the two
			// entries carry different large images (004 and 027) in m_ld_bildersLarge.
			image_2D_3D_Transform2 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"2D_3D_Transform.bmp"), m_ld_images.TransparentColor);
			
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceType3, Properties.Resources.Image_P_002);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceType4, Properties.Resources.Image_P_025);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow2d, Properties.Resources.Image_P_003);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow3D, Properties.Resources.Image_P_026);
			m_ld_bildersLarge.Add(PsiTherm.image_2D_3D_Transform, Properties.Resources.Image_P_004);
			m_ld_bildersLarge.Add(PsiTherm.image_2D_3D_Transform2, Properties.Resources.Image_P_027);
			
			// These two entries add the same small bitmap as SurfaceType1 but get separate
			// indices. Both are given the same large image, 005.
			image_EditPsiDetail_ExtendHowSurfaceTypeHigh1 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow5.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHowSurfaceTypeHigh2 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow5.bmp"), m_ld_images.TransparentColor);
			
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceTypeHigh1, Properties.Resources.Image_P_005);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHowSurfaceTypeHigh2, Properties.Resources.Image_P_005);
			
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
			
			image_EditPsiDetail_ExtendHow30 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow30.bmp"), m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow31 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow31.bmp"), m_ld_images.TransparentColor);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow30, Properties.Resources.Image_P_009);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow31, Properties.Resources.Image_P_030);
			
			image_EditPsiDetail_ExtendHow34 = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_ExtendHow4.bmp"), m_ld_images.TransparentColor);
			image_GermanFlag = m_ld_images.Images.Add (new Bitmap(typeof(PsiTherm),"EditPsiDetail_GermanFlag.bmp"), m_ld_images.TransparentColor);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow34, Properties.Resources.Image_P_012);
			// The flag image is registered with the same large image as ExtendHow34 (012). Only
			// the indices differ, so the two keys stay distinct.
			m_ld_bildersLarge.Add(PsiTherm.image_GermanFlag, Properties.Resources.Image_P_012);
			
			// From here on, small images come from strongly typed resources instead of manifest
			// bitmaps. The index rules are unchanged.
			image_EditPsiDetail_ExtendHow_3D_add = m_ld_images.Images.Add (Properties.Resources.EditPsiDetail_ExtendHow3_D_add, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_3D_addReverse = m_ld_images.Images.Add (Properties.Resources.EditPsiDetail_ExtendHow3_D_add_Reverse, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_IFC_to_3D = m_ld_images.Images.Add (Properties.Resources.EditPsiDetail_ExtendHow_IFC_to3D_20, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_RevitKonversationIcon = m_ld_images.Images.Add (Properties.Resources.AddRVTConv20, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow20_18 = m_ld_images.Images.Add (Properties.Resources.createtransition_20x18, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow_InternalGap = m_ld_images.Images.Add (Properties.Resources.EditPsiDetailExtendHow6, m_ld_images.TransparentColor);
			image_EditPsiDetail_ExtendHow16_38 = m_ld_images.Images.Add ((Image)Properties.Resources.adddim_16x38, m_ld_images.TransparentColor);
			// The two material image indices are stored in fm, not in static fields. They still
			// live in the shared static image list, so their values depend on every Add made
			// before them.
			fm.image_MaterialPic_16x16 = m_ld_images.Images.Add (Properties.Resources.MaterialPic16, m_ld_images.TransparentColor);
			fm.image_MaterialSet_16x16 = m_ld_images.Images.Add (Properties.Resources.MaterialSet16, m_ld_images.TransparentColor);

			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_3D_add, Properties.Resources.Image_P_032);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_3D_addReverse, Properties.Resources.Image_P_018);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_IFC_to_3D, Properties.Resources.Image_P_019);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_RevitKonversationIcon, Properties.Resources.Image_P_020);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow20_18, Properties.Resources.Image_P_021);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow_InternalGap, Properties.Resources.Image_P_023);
			m_ld_bildersLarge.Add(PsiTherm.image_EditPsiDetail_ExtendHow16_38, Properties.Resources.Image_P_022);
			m_ld_bildersLarge.Add(fm.image_MaterialPic_16x16, Properties.Resources.Image_P_024);
			// MaterialPic and MaterialSet share large image 024 under different keys.
			m_ld_bildersLarge.Add(fm.image_MaterialSet_16x16, Properties.Resources.Image_P_024);
		}
		#endregion Constructor
	}
}
