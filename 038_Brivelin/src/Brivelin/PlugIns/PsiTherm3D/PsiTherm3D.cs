using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Settings;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Boundarys;

namespace Brivelin.PlugIns.PsiTherm3D
{
    public partial class PsiTherm3D : IPlugIn, ILicenseComponent, ILicenseComponentDialog
    {
        #region Fields
        /// <summary>
        /// Identity values filled by the constructor. The plug-in id is kept as text here, while
        /// the view ids further down are parsed into Guid values.
        /// </summary>
        private string m_strPlugInGUID;
        private string m_strCopyrightText;
        private string m_strVersion;
        /// <summary>
        /// Set to null by the constructor, since no host is known yet, so any reader that runs
        /// before it is assigned must handle null.
        /// </summary>
        private IPlugInHost m_PlugInHost;
        private string m_strPlugInName;
        /// <summary>
        /// Date text in day, month, year order, built by the constructor from the local clock.
        /// </summary>
        private string m_strDate;
        private CategoryToolsData m_cCategoryToolsData;

        /// <summary>
        /// Tool button edge length and the spacing around it, visible across the assembly through
        /// internal access. As const values they are compiled into each caller in the assembly.
        /// </summary>
        internal const int c_nToolButtonSize = 30;
        internal const int c_nToolButtonMargin = 5;

        /// <summary>
        /// Each of these static fields holds the position a bitmap got when it was added to the
        /// shared small ImageList, and the same number is the key of its large picture in the
        /// large-image dictionary. A few fields have no bitmap of their own and copy another
        /// field's position: the default-values dialog icon, the four level-group fields and the
        /// details field.
        /// </summary>
        private static int m_nPsiTherm3DImageIdx;
        private static int m_nTemperatureSumImageIdx;
        private static int m_nMouldCriteriaImageIdx;
        private static int m_nHydrothermalFilterImageIdx;
        private static int m_nNewIfc4ImageIdx;
        private static int m_nNewIfcImageIdx;
        private static int m_nApDetailsImageIdx;
        private static int m_nGroundLimitsImageIdx;
        private static int m_nKneeLimitsImageIdx;
        private static int m_nBelFloorLimitsImageIdx;
        private static int m_nJointpointImageIdx;
        private static int m_nDefaultValuesDialogIconIndex;
        private static int m_nConstructImageIdx;
        private static int m_nConstructSelImageIdx;
        private static int m_nBoundaryS1ImageIdx;
        private static int m_nDefaultBoundaryImageIdx;
        private static int m_nBoundaryS1SelImageIdx;
        private static int m_nBoundaryS2ImageIdx;
        private static int m_nBoundaryS2SelImageIdx;
        private static int m_nImageP034Idx;
        private static int m_nImageP044Idx;
        private static int m_nImageP045Idx;
        private static int m_nAboutDialogIconIndex;
        private static int m_nOptionsDialogIconIndex;
        private static int m_nPsiTherm3DConstructImageIdx;
        private static int m_nDefaultValuesImageIdx;
        private static int m_nDeletingTypeImageIdx;
        private static int m_nGroundImageIdx;
        private static int m_nKneeImageIdx;
        private static int m_nBelFloorImageIdx;
        private static int m_nUndBelFloorImageIdx;
        private static int m_nBoundaryWImageIdx;
        private static int m_nBoundaryUWWImageIdx;
        private static int m_nMassivDachImageIdx;
        private static int m_nGroundLevelGroupIdx;
        private static int m_nKneeLevelGroupIdx;
        private static int m_nBelFloorGroupIdx;
        private static int m_nUndBelFloorGroupIdx;
        private static int m_nUndMassivDachImageIdx;
        private static int m_nBoundaryUWLgImageIdx;
        private static int m_nBoundaryUWLSelImageIdx;
        private static int m_nUBeldWallImageIdx;
        private static int m_nUndBelFloorAdvWallImageIdx;
        private static int m_nSeparatorImageIdx;
        private static int m_nCalculationImageIdx;
        private static int m_nBlueprintImageIdx;
        private static int m_nPresentationImageIdx;
        private static int m_nPsdImageIdx;
        private static int m_nPrintTipsImageIdx;
        private static int m_nUserDocumentationImageIdx;
        private static int m_nLogoImageIdx;
        private static int m_nVideosImageIdx;
        private static int m_nTemperatureSheetsImageIdx;
        private static int m_nSupportImageIdx;
        private static int m_nComparisonImageIdx;
        private static int m_nComparison2ImageIdx;

        private const string c_strPlugInKey = "PsiTherm3D";
        /// <summary>
        /// Per-instance state: a first-start flag that begins true, and two separate tool lists,
        /// one plain and one for 3D, each created empty at construction.
        /// </summary>
        private bool m_bFirstStart = true;
        private ToolsDataList m_lstToolsData = new ToolsDataList();
        private ToolsDataList m_lstToolsData3D = new ToolsDataList();
        #endregion Fields

        /// <summary>
        /// Fills the identity strings and the shared icon list. The order matters: the ImageList is
        /// cleared before any Add, so the first bitmap gets position 0 and each later one the next
        /// position. Each dictionary entry is keyed with the position just returned. A Bitmap built
        /// from a type and a resource name throws if that resource is missing, and this aborts
        /// construction part way.
        /// </summary>
        public PsiTherm3D()
        {
            m_strPlugInName = A.HXL.L(13347);
            m_strCopyrightText = ResourceHelper.GetString(A.HXL.L(13370));
            m_strPlugInGUID = A.HXL.L(13417);
            // Application.ProductVersion reads the version of the running application from its
            // entry assembly.
            m_strVersion = Application.ProductVersion;
            m_PlugInHost = null;
            DateTime dtNow = DateTime.Now;
            // Joins day, month and year with the same separator text, in that order. The numbers
            // are not zero-padded, so day 5 gives "5" rather than "05", and the values come from
            // local time, not UTC.
            m_strDate = dtNow.Day.ToString() + A.HXL.L(13448) + dtNow.Month.ToString() + A.HXL.L(13448) + dtNow.Year.ToString();

            // Magenta pixels become transparent. The same color is passed to every Add below, so
            // bitmaps drawn on a magenta background lose that background when shown.
            psitherm3dIconsListSmall.TransparentColor = Color.Magenta;
            // The list is static and shared by all instances. Clearing it first makes the
            // positions returned by Add restart at 0 for this construction.
            psitherm3dIconsListSmall.Images.Clear();
            // IntPtr is 4 bytes in a 32-bit process and 8 in a 64-bit one, so this replaces the
            // static default of true with the real process width.
            m_bIs32Bit = (IntPtr.Size == 4);

            // Local alias to the static dictionary, so entries added through it land in the shared
            // instance. Dictionary Add throws ArgumentException for a key already present, so each
            // index may be added only once.
            Dictionary<int, Bitmap> dicLargeImages = gcategoryLargeImagesDic;

            m_nPsiTherm3DImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13006)), psitherm3dIconsListSmall.TransparentColor);
            // Each small icon is paired with its large picture right after its Add. For example,
            // this first Add after Clear returns 0, so key 0 maps to the large image given here.
            dicLargeImages.Add(m_nPsiTherm3DImageIdx, A.ABL.Image_P_032);

            m_nImageP034Idx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13451)), psitherm3dIconsListSmall.TransparentColor);
            m_nImageP044Idx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13532)), psitherm3dIconsListSmall.TransparentColor);
            m_nImageP045Idx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13601)), psitherm3dIconsListSmall.TransparentColor);
            m_nAboutDialogIconIndex = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13680)), psitherm3dIconsListSmall.TransparentColor);
            m_nOptionsDialogIconIndex = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13763)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nImageP034Idx, A.ABL.Image_P_034);
            dicLargeImages.Add(m_nImageP044Idx, A.ABL.Image_P_044);
            dicLargeImages.Add(m_nImageP045Idx, A.ABL.Image_P_045);
            // A null value stores the key with no large picture, so readers of the dictionary must
            // expect null for these two dialog icons.
            dicLargeImages.Add(m_nAboutDialogIconIndex, null);
            dicLargeImages.Add(m_nOptionsDialogIconIndex, null);

            m_nPsiTherm3DConstructImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13838)), psitherm3dIconsListSmall.TransparentColor);
            m_nDefaultValuesImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13923)), psitherm3dIconsListSmall.TransparentColor);
            // An alias, not a new image: the dialog icon shares the default-values position, so
            // replacing that bitmap changes both.
            m_nDefaultValuesDialogIconIndex = m_nDefaultValuesImageIdx;
            m_nGroundImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(13994)), psitherm3dIconsListSmall.TransparentColor);
            m_nBelFloorImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14075)), psitherm3dIconsListSmall.TransparentColor);
            m_nDeletingTypeImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14160)), psitherm3dIconsListSmall.TransparentColor);
            m_nKneeImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14231)), psitherm3dIconsListSmall.TransparentColor);
            m_nUndBelFloorImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14312)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nPsiTherm3DConstructImageIdx, A.ABL.Image_P_033);
            dicLargeImages.Add(m_nDefaultValuesImageIdx, A.ABL.Image_P_025);
            dicLargeImages.Add(m_nGroundImageIdx, A.ABL.Image_P_042);
            dicLargeImages.Add(m_nBelFloorImageIdx, A.ABL.Image_P_049);
            dicLargeImages.Add(m_nDeletingTypeImageIdx, A.ABL.Image_P_026);
            dicLargeImages.Add(m_nKneeImageIdx, A.ABL.Image_P_043);
            dicLargeImages.Add(m_nUndBelFloorImageIdx, A.ABL.Image_P_050);

            m_nConstructImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14397)), psitherm3dIconsListSmall.TransparentColor);
            m_nConstructSelImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14482)), psitherm3dIconsListSmall.TransparentColor);
            m_nBoundaryS1ImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14549)), psitherm3dIconsListSmall.TransparentColor);
            // Unlike their neighbours, these three indices get null large pictures.
            dicLargeImages.Add(m_nConstructImageIdx, null);
            dicLargeImages.Add(m_nConstructSelImageIdx, null);
            dicLargeImages.Add(m_nBoundaryS1ImageIdx, null);

            m_nDefaultBoundaryImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14620)), psitherm3dIconsListSmall.TransparentColor);
            m_nBoundaryS1SelImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14699)), psitherm3dIconsListSmall.TransparentColor);
            m_nBoundaryS2ImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14774)), psitherm3dIconsListSmall.TransparentColor);
            m_nBoundaryS2SelImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14855)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nDefaultBoundaryImageIdx, A.ABL.Image_P_035);
            dicLargeImages.Add(m_nBoundaryS1SelImageIdx, A.ABL.Image_P_046);
            dicLargeImages.Add(m_nBoundaryS2ImageIdx, A.ABL.Image_P_047);
            dicLargeImages.Add(m_nBoundaryS2SelImageIdx, A.ABL.Image_P_048);

            m_nBoundaryWImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(14942)), psitherm3dIconsListSmall.TransparentColor);
            m_nBoundaryUWWImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15013)), psitherm3dIconsListSmall.TransparentColor);
            m_nMassivDachImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15086)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nBoundaryWImageIdx, A.ABL.Image_P_006);
            dicLargeImages.Add(m_nBoundaryUWWImageIdx, A.ABL.Image_P_007);
            dicLargeImages.Add(m_nMassivDachImageIdx, A.ABL.Image_P_008);

            // The four level-group indices reuse the icons of their levels. No bitmaps are added
            // here, so group and level show the same picture, and these copies get no dictionary
            // entries of their own.
            m_nGroundLevelGroupIdx = m_nGroundImageIdx;
            m_nKneeLevelGroupIdx = m_nKneeImageIdx;
            m_nBelFloorGroupIdx = m_nBelFloorImageIdx;
            m_nUndBelFloorGroupIdx = m_nUndBelFloorImageIdx;

            m_nUndMassivDachImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15153)), psitherm3dIconsListSmall.TransparentColor);
            m_nBoundaryUWLgImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15210)), psitherm3dIconsListSmall.TransparentColor);
            m_nBoundaryUWLSelImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15281)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nUndMassivDachImageIdx, A.ABL.Image_P_009);
            // This large picture is also mapped to the ground icon, and the next one to the knee
            // icon, so two keys point at each.
            dicLargeImages.Add(m_nBoundaryUWLgImageIdx, A.ABL.Image_P_042);
            dicLargeImages.Add(m_nBoundaryUWLSelImageIdx, A.ABL.Image_P_043);

            m_nUBeldWallImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15352)), psitherm3dIconsListSmall.TransparentColor);
            m_nUndBelFloorAdvWallImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15417)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nUBeldWallImageIdx, A.ABL.Image_P_012);
            dicLargeImages.Add(m_nUndBelFloorAdvWallImageIdx, A.ABL.Image_P_028);

            m_nGroundLimitsImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15490)), psitherm3dIconsListSmall.TransparentColor);
            m_nKneeLimitsImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15547)), psitherm3dIconsListSmall.TransparentColor);
            m_nBelFloorLimitsImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15616)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nGroundLimitsImageIdx, A.ABL.Image_P_015);
            dicLargeImages.Add(m_nKneeLimitsImageIdx, A.ABL.Image_P_016);
            dicLargeImages.Add(m_nBelFloorLimitsImageIdx, A.ABL.Image_P_017);

            m_nJointpointImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15689)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nJointpointImageIdx, A.ABL.Image_P_014);

            m_nSeparatorImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15752)), psitherm3dIconsListSmall.TransparentColor);
            m_nCalculationImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15793)), psitherm3dIconsListSmall.TransparentColor);
            m_nBlueprintImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15866)), psitherm3dIconsListSmall.TransparentColor);
            m_nPresentationImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(15943)), psitherm3dIconsListSmall.TransparentColor);
            m_nPsdImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16022)), psitherm3dIconsListSmall.TransparentColor);
            m_nPrintTipsImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16097)), psitherm3dIconsListSmall.TransparentColor);
            m_nUserDocumentationImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16174)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nSeparatorImageIdx, A.ABL.Image_P_Sep);
            dicLargeImages.Add(m_nCalculationImageIdx, A.ABL.Image_P_039);
            dicLargeImages.Add(m_nBlueprintImageIdx, A.ABL.Image_P_051);
            dicLargeImages.Add(m_nPresentationImageIdx, A.ABL.Image_P_052);
            dicLargeImages.Add(m_nPsdImageIdx, A.ABL.Image_P_053);
            dicLargeImages.Add(m_nPrintTipsImageIdx, A.ABL.Image_P_054);
            dicLargeImages.Add(m_nUserDocumentationImageIdx, A.ABL.Image_P_055b);

            m_nLogoImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16247)), psitherm3dIconsListSmall.TransparentColor);
            m_nVideosImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16330)), psitherm3dIconsListSmall.TransparentColor);
            m_nTemperatureSheetsImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16405)), psitherm3dIconsListSmall.TransparentColor);
            m_nSupportImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16482)), psitherm3dIconsListSmall.TransparentColor);
            m_nComparisonImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16563)), psitherm3dIconsListSmall.TransparentColor);
            m_nComparison2ImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16636)), psitherm3dIconsListSmall.TransparentColor);
            dicLargeImages.Add(m_nLogoImageIdx, A.ABL.Image_P_040);
            dicLargeImages.Add(m_nVideosImageIdx, A.ABL.Image_P_056);
            dicLargeImages.Add(m_nTemperatureSheetsImageIdx, A.ABL.Image_P_057);
            dicLargeImages.Add(m_nSupportImageIdx, A.ABL.Image_P_058);
            dicLargeImages.Add(m_nComparisonImageIdx, A.ABL.Image_P_041);
            // The two comparison indices have distinct small bitmaps but share one large picture.
            dicLargeImages.Add(m_nComparison2ImageIdx, A.ABL.Image_P_041);

            m_nTemperatureSumImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16711)), psitherm3dIconsListSmall.TransparentColor);
            m_nHydrothermalFilterImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16772)), psitherm3dIconsListSmall.TransparentColor);
            m_nMouldCriteriaImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16839)), psitherm3dIconsListSmall.TransparentColor);
            m_nNewIfc4ImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16898)), psitherm3dIconsListSmall.TransparentColor);
            m_nNewIfcImageIdx = psitherm3dIconsListSmall.Images.Add(new Bitmap(typeof(PsiTherm3D), A.HXL.L(16943)), psitherm3dIconsListSmall.TransparentColor);
            // The details index copies the position of the IFC icon, so it gets no dictionary
            // entry of its own. Adding one would repeat an existing key and throw.
            m_nApDetailsImageIdx = m_nNewIfcImageIdx;
            dicLargeImages.Add(m_nTemperatureSumImageIdx, A.ABL.Image_P_011);
            dicLargeImages.Add(m_nHydrothermalFilterImageIdx, A.ABL.Image_P_036);
            dicLargeImages.Add(m_nMouldCriteriaImageIdx, A.ABL.Image_P_010);
            dicLargeImages.Add(m_nNewIfc4ImageIdx, A.ABL.Image_P_037);
            dicLargeImages.Add(m_nNewIfcImageIdx, A.ABL.Image_P_038);
        }

        #region Static fields
        /// <summary>
        /// Parsed once during type initialization. If a text is not in a valid GUID format, the
        /// Guid constructor throws FormatException, which surfaces as a TypeInitializationException
        /// on first use of the class.
        /// </summary>
        public static readonly Guid VIEMAN_PSIDETAIL3D_GUID = new Guid(A.HXL.L(16988));
        public static readonly Guid VIEMAN_PERSPECTIVE_GUID = new Guid(A.HXL.L(17065));
        public static readonly Guid VIEMAN_SECTIONVIEW_GUID = new Guid(A.HXL.L(17142));
        /// <summary>
        /// Public and writable, so any code can change this scale for every instance; it starts at
        /// 20.
        /// </summary>
        public static System.Double scaleForPerspectiveDrawings = 20;
        /// <summary>
        /// Static, so every instance shares one list. Each constructor clears and refills it, so
        /// indices stored earlier stay valid only as long as the same images are added in the same
        /// order.
        /// </summary>
        private static ImageList psitherm3dIconsListSmall = new ImageList();
        /// <summary>
        /// Maps a small-icon index to its large bitmap or to null. Readonly fixes only the
        /// reference, so entries can still be added.
        /// </summary>
        private static readonly CategoryToolsData.LargeImageDic gcategoryLargeImagesDic = new CategoryToolsData.LargeImageDic();
        /// <summary>
        /// Start values of -1, an empty name and an empty path. They are static and internal, so
        /// they are shared across instances and writable anywhere in this assembly.
        /// </summary>
        internal static long m_lLastId = -1L;
        internal static string m_strLastName = "";
        internal static string m_strLastPath = "";
        /// <summary>
        /// The main control and the boundary table start null and are shared by all instances.
        /// </summary>
        private static Forms.PsiTherm3DMainCrtl m_psiTherm3DMainCtrl = null;
        private static Boundary4108Table3D m_cBoundary4108Table3D = null;
        private static int m_nMode = 0;
        /// <summary>
        /// Created once when the type is initialized and shared by every instance.
        /// </summary>
        private static BaseObjectCollList m_colBaseObjects = new BaseObjectCollList();
        /// <summary>
        /// Starts true at type load, and the constructor overwrites it from the pointer size.
        /// </summary>
        internal static bool m_bIs32Bit = true;
        private static int m_nTextSize = 14;
        private static bool m_bInitialized = false;
        #endregion Static fields

        /// <summary>
        /// Shows a modal box with the given text and an OK button. The call blocks until the user
        /// closes the box.
        /// </summary>
        private void ShowMessage(string strMessage)
        {
            DialogResult cResult = MessageBox.Show(strMessage);
        }

        /// <summary>
        /// Sets a fixed list of host toolbar options to Hidden: grid, snap, line width, guides and
        /// roof details on the standard bar, the 3D display modes, and the select and delete
        /// wizards.
        /// </summary>
        private void ResetToolBarSettings()
        {
            // The assignments run in order. If one throws, the options set before it stay hidden
            // and the rest keep their earlier setting.
            try
            {
                ToolBarSettings.StandardBar.grid = eToolBarSetting.Hidden;
                ToolBarSettings.StandardBar.snap = eToolBarSetting.Hidden;
                ToolBarSettings.StandardBar.showLineWidth = eToolBarSetting.Hidden;
                ToolBarSettings.StandardBar.showGuides = eToolBarSetting.Hidden;
                ToolBarSettings.StandardBar.showRoofDetails = eToolBarSetting.Hidden;
                ToolBarSettings.View3DBar.DisplayModeTool.setting = eToolBarSetting.Hidden;
                ToolBarSettings.View3DBar.DisplayModeTool.dispGTex = eToolBarSetting.Hidden;
                ToolBarSettings.View3DBar.DisplayModeTool.dispWire = eToolBarSetting.Hidden;
                ToolBarSettings.View3DBar.DisplayModeTool.dispHiddenLine = eToolBarSetting.Hidden;
                ToolBarSettings.View3DBar.DisplayModeTool.dispInklined = eToolBarSetting.Hidden;
                ToolBarSettings.View3DBar.DisplayModeTool.dispFullFeatured = eToolBarSetting.Hidden;
                ToolBarSettings.ModificationBar.selectWizard = eToolBarSetting.Hidden;
                ToolBarSettings.ModificationBar.deleteWizard = eToolBarSetting.Hidden;
            }
            catch (Exception ex)
            {
                // Only the stack trace is logged, not the exception message. The exception is not
                // rethrown, so callers get a normal return even after a partial reset.
                Logging.Log((object)this, ex.StackTrace, LoggingType.Error);
            }
        }
    }
}
