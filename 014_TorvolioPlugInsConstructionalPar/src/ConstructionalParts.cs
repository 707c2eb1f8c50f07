/*
 * Builds the image list that the construction-parts plug-in draws its icons from, and holds the
 * plug-in's name, description, author and version text. The constructor clears s_imageList, loads
 * each bitmap from the resources in a fixed order, and stores the index that each Add call returns
 * in a matching int field. Other code can then pick an icon through that field instead of a
 * literal position. A failed load is shown in a message box instead of being thrown, so
 * construction still finishes.
 */
namespace Torvolio.PlugIns.ConstructionalParts
{
    using System;
    using System.Reflection;
    using System.Windows.Forms;
    using Torvolio.CyPlugIn;
    using Torvolio.PlugIns.ConstructionalParts.Resources;
    using Infragistics.Win;

    /// <summary>
    /// Construction parts plugin.</summary>
	public partial class ConstructionalParts : IPlugIn
	{
		#region Fields
		#region Base
		/// <summary>
		/// These three texts are read from the resource class once, when each instance is created,
		/// and are then kept in plain fields.
		/// </summary>
		string plugInName = Torvolio.PlugIns.ConstructionalParts.Resources.Strings.PlugInName;
		string plugInDescription = Torvolio.PlugIns.ConstructionalParts.Resources.Strings.PlugInDescription;
		string plugInAuthor = Torvolio.PlugIns.ConstructionalParts.Resources.Strings.PlugInAuthor;
		/// <summary>
		/// The version is taken from the assembly that contains this code, not from the program
		/// that loads it, and is turned into its dotted text form.
		/// </summary>
		string plugInVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
		#endregion

		#region UI

		#region common resources
		/// <summary>
		/// The constructor fills each static index below. Because the list is cleared first, the
		/// indices follow load order: imgMainMenu ends up at 0, imgWallOuter at 1 and imgWallHow1
		/// at 8. Until a constructor run reaches a field's line, that field holds the default 0.
		/// </summary>
		static int imgMainMenu;
		#endregion

		#region Build/Edit Wall
		//BuildWall
		static int imgWallOuter;//btnWallOuter
		static int imgWallCarryingInner;
		static int imgWallNotCarryingInner;
		static int imgWallLightWeight;
		static int imgWallMoveable;
		static int imgWallDivideRoom;
		static int imgWallFacade;
		static int imgWallHow1;//WallHow1.bmp
		static int imgWallHow2;
		static int imgWallHow3;
		static int imgWallHow4;
		static int imgSupportRun;//btnSupportElliptical
		static int imgSupportRect;
		static int imgCeiling;
		static int imgWindow;
		static int imgWindowConstruction;

		static int imgDefaultHowFree;
		static int imgDefaultHowRect;
		static int imgDefaultHowCircle;
		static int imgDefaultHowPolygon;
		static int imgDefaultHowRelative;
		static int imgDoor;
		static int imgHoleWall;
		static int imgHoleCeiling;
		static int imgCutOut;
		static int imgChimney;

		static int imgBearerUnderBeam;
		static int imgBearerUpstandBeam;
		static int imgBearerHow1;
		static int imgBearerHow2;

		static int imgEditWall;
		static int imgEditWallHow1;
		static int imgEditWallHow2;
		static int imgEditWallHow3;
		static int imgEditWallHow4;
		static int imgEditWallHow5;

		static int imgEditBuildingUC;
		static int imgEditBuildingHow1;
		static int imgEditBuildingHow2;
		static int imgEditBuildingHow3;
		static int imgEditBuildingHow4;
		static int imgEditBuildingHow5;
		static int imgEditBuildingHow6;
		static int imgEditBuildingHow7;
		static int imgEditBuildingHow8;

		/// <summary>
		/// The 16 suffix is part of the resource key as well; the constructor loads these two by
		/// keys spelled exactly like the field names.
		/// </summary>
		static int imgCopyStory16;
		static int imgMoveStory16;

		static int imgCeilingOnOff;
		#endregion

		#region Build Foundation
		static int imgFoundation16;
		static int imgStripFoundation16;
		static int imgBasePlate16;
		#endregion

		#region Build Handrail
		/// <summary>
		/// The circle and polyline icons are loaded in the handrail group of the constructor, next
		/// to imgHandrail16.
		/// </summary>
		static int imgCircleCenterRadius;
		static int imgCircleTwoPoints;
		static int imgCircleThreePoints;
		static int imgHowPolyline;
		static int imgHandrail16;
		#endregion

		#region Path plane
		static int imgPlanePath;
		#endregion

		#region Layout
		/// <summary>
		/// Unlike the indices above, these two are instance fields, so each plug-in object keeps
		/// its own copy. The static indices are shared and are written again by every new instance.
		/// </summary>
		int imgEditBaseLayout16;
		int imgWallEdit2DLayout16;
		#endregion

		/// <summary>
		/// Being a const, this key text is copied into every place that uses it, so changing the
		/// value here changes the key at all of those places.
		/// </summary>
		internal const string SHOW_ALATERNATE_SYMBOLS = "Torvolio.PlugIns.ConstructionalParts.ShowOldNumeric";

		#endregion

		#endregion Fields

		/// <summary>
		/// Every call repeats the full load: it clears s_imageList and adds all images again. The
		/// static indices therefore keep the same values across instances as long as the load order
		/// and the set of bitmaps stay the same.
		/// </summary>
		public ConstructionalParts()
		{
			// The try covers the whole load, so the first resource that fails stops all remaining
			// Add calls. The fields after it keep whatever they held before, which is 0 on the
			// first construction.
			try
			{
				// This is set before any image is added because every Add call below passes
				// s_imageList.TransparentColor as its mask colour. Magenta pixels in the bitmaps are the
				// ones treated as transparent.
				s_imageList.TransparentColor = System.Drawing.Color.Magenta;
                // 32-bit depth keeps an alpha channel for each image. It is set before any Add
                // call, so every bitmap is added at this depth.
                s_imageList.ColorDepth = ColorDepth.Depth32Bit;
				// основные
				s_imageList.Images.Clear();

				// The Clear on the line above means this Add returns 0. Each later Add returns the
				// next index, so inserting, removing or reordering a load line shifts every index
				// after it and changes which icon those fields point to.
				imgMainMenu = s_imageList.Images.Add(ResourceHelper.LoadBitmap("ConstructionalParts.bmp"), s_imageList.TransparentColor);
				imgWallOuter = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWallOuter"), s_imageList.TransparentColor);
				imgWallCarryingInner = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWallCarryingInner"), s_imageList.TransparentColor);
				imgWallNotCarryingInner = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWallNotCarryingInner"), s_imageList.TransparentColor);
				imgWallLightWeight = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWallLightWeight"), s_imageList.TransparentColor);
				imgWallMoveable = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWallMoveable"), s_imageList.TransparentColor);
				imgWallDivideRoom = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWallDivideRoom"), s_imageList.TransparentColor);
				imgWallFacade = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWallFacade"), s_imageList.TransparentColor);
				// Some keys carry a .bmp extension and others don't. Each key is passed to
				// ResourceHelper.LoadBitmap exactly as written here.
				imgWallHow1 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("WallHow1.bmp"), s_imageList.TransparentColor);
				imgWallHow2 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("WallHow2.bmp"), s_imageList.TransparentColor);
				imgWallHow3 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("WallHow3.bmp"), s_imageList.TransparentColor);
				imgWallHow4 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("WallHow4.bmp"), s_imageList.TransparentColor);
				imgSupportRun = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnSupportElliptical"), s_imageList.TransparentColor);
				imgSupportRect = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnSupportRect"), s_imageList.TransparentColor);
				imgCeiling = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnCeiling"), s_imageList.TransparentColor);
				imgWindow = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWindow"), s_imageList.TransparentColor);
				imgWindowConstruction = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnWindowConstruction"), s_imageList.TransparentColor);

				imgDefaultHowFree = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowFree"), s_imageList.TransparentColor);
				imgDefaultHowRect = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowRect"), s_imageList.TransparentColor);
				imgDefaultHowCircle = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowCircle"), s_imageList.TransparentColor);
				imgDefaultHowPolygon = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowPolygon"), s_imageList.TransparentColor);
				imgDefaultHowRelative = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowRelative"), s_imageList.TransparentColor);
				imgDoor = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnDoor"), s_imageList.TransparentColor);
				imgHoleWall = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnHoleWall"), s_imageList.TransparentColor);
				imgHoleCeiling = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnHoleCeiling"), s_imageList.TransparentColor);
				imgCutOut = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnCutOut"), s_imageList.TransparentColor);
				imgChimney = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnChimney"), s_imageList.TransparentColor);

				imgBearerUnderBeam = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnBearerUnderBeam"), s_imageList.TransparentColor);
				imgBearerUpstandBeam = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnBearerUpstandBeam"), s_imageList.TransparentColor);
				imgBearerHow1 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("BearerHow1"), s_imageList.TransparentColor);
				imgBearerHow2 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("BearerHow2"), s_imageList.TransparentColor);

				imgEditWall = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditWall"), s_imageList.TransparentColor);
				imgEditWallHow1 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow1"), s_imageList.TransparentColor);
				imgEditWallHow2 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow2"), s_imageList.TransparentColor);
				imgEditWallHow3 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow3"), s_imageList.TransparentColor);
				imgEditWallHow4 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow4"), s_imageList.TransparentColor);
				imgEditWallHow5 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow5"), s_imageList.TransparentColor);

				// The field name and the key differ here: imgEditBuildingUC is filled from the
				// btnEditBuilding resource.
				imgEditBuildingUC = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuilding"), s_imageList.TransparentColor);
				imgEditBuildingHow1 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow1"), s_imageList.TransparentColor);
				imgEditBuildingHow2 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow2"), s_imageList.TransparentColor);
				imgEditBuildingHow3 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow3"), s_imageList.TransparentColor);
				imgEditBuildingHow4 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow4"), s_imageList.TransparentColor);
				imgEditBuildingHow5 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow5"), s_imageList.TransparentColor);
				imgEditBuildingHow6 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow6"), s_imageList.TransparentColor);
				imgEditBuildingHow7 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow7"), s_imageList.TransparentColor);
				imgEditBuildingHow8 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow8"), s_imageList.TransparentColor);

				imgCopyStory16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgCopyStory16"), s_imageList.TransparentColor);
				imgMoveStory16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgMoveStory16"), s_imageList.TransparentColor);

				imgCeilingOnOff = s_imageList.Images.Add(ResourceHelper.LoadBitmap("btnCeilingOnOff"), s_imageList.TransparentColor);

				// основание
				imgFoundation16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgFoundation16"), s_imageList.TransparentColor);
				imgStripFoundation16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgStripFoundation16"), s_imageList.TransparentColor);
				imgBasePlate16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgBasePlate16"), s_imageList.TransparentColor);

				// поручень
				imgCircleCenterRadius = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgCircleCenterRadius"), s_imageList.TransparentColor);
				imgCircleTwoPoints = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgCircleTwoPoints"), s_imageList.TransparentColor);
				imgCircleThreePoints = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgCircleThreePoints"), s_imageList.TransparentColor);
				imgHowPolyline = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgHowPolyline"), s_imageList.TransparentColor);
				imgHandrail16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgHandrail16"), s_imageList.TransparentColor);

				//плоскость вдоль пути
				imgPlanePath = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgPlanePath"), s_imageList.TransparentColor);

				//макет
				imgEditBaseLayout16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgEditBaseLayout16"), s_imageList.TransparentColor);
				// These last two results go into instance fields. Their values still match across
				// objects, because every constructor clears the list and loads in the same order.
				imgWallEdit2DLayout16 = s_imageList.Images.Add(ResourceHelper.LoadBitmap("imgWallEdit2DLayout16"), s_imageList.TransparentColor);
			}
			catch (Exception Exp)
			{
				// Only the exception's message is shown. The constructor then returns normally,
				// and the list holds just the images that were added before the failure.
				MessageBox.Show(Exp.Message);
			}
		}		
	}

}
