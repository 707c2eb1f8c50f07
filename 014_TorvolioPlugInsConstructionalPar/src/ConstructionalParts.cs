namespace Torvolio.PlugIns.ConstructionalParts
{
    using System;
    using System.Reflection;
    using System.Windows.Forms;
    using Torvolio.Core;
    using Torvolio.CyPlugIn;
    using Torvolio.Data;
    using Torvolio.GraphicsSystem;
    using Torvolio.PlugIns.ConstructionalParts.Resources;
    using Torvolio.UI;
    using Torvolio.UI.Services;
    using Torvolio.Util;
    using Infragistics.Win;
    using Torvolio.Data.Visualization;
    using Torvolio.Data.Builder;

    /// <summary>
    /// Construction parts plugin.</summary>
	public partial class ConstructionalParts : IPlugIn
	{
		#region Fields
		#region Base
		/// <summary>
		/// The name, description and author come from the resource strings, so they follow the
		/// resource culture that is in effect when the instance is created.
		/// </summary>
		string plugInName = Torvolio.PlugIns.ConstructionalParts.Resources.Strings.PlugInName;
		string plugInDescription = Torvolio.PlugIns.ConstructionalParts.Resources.Strings.PlugInDescription;
		string plugInAuthor = Torvolio.PlugIns.ConstructionalParts.Resources.Strings.PlugInAuthor;
		/// <summary>
		/// The version is read from the running plug-in assembly rather than from the resource
		/// strings. It therefore always matches the built binary.
		/// </summary>
		string plugInVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
		#endregion

		#region UI

		#region common resources
		/// <summary>
		/// This is the index of the plug-in's own menu picture. It is the first image added after
		/// the list is cleared.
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
		/// These two fields are per instance, while the image fields above are static and shared by
		/// every instance. The constructor overwrites all of them, so the instance built last
		/// decides the shared values.
		/// </summary>
		int imgEditBaseLayout16;
		int imgWallEdit2DLayout16;
		#endregion

		/// <summary>
		/// This is the key name for the setting that switches to the alternate symbols. Anything
		/// that reads or writes that setting must use exactly this string.
		/// </summary>
		internal const string SHOW_ALATERNATE_SYMBOLS = "Torvolio.PlugIns.ConstructionalParts.ShowOldNumeric";

		#endregion

		#endregion Fields

		public ConstructionalParts()
		{
			// Any exception here, such as a missing resource, ends the loading at that call. Every
			// field not yet assigned keeps its default of 0, so its tool would show whatever image
			// Images.Add placed first.
			try
			{
				// This is set before any image is added because every Add call below passes
				// o.TransparentColor as its mask colour. Magenta pixels in the bitmaps are the
				// ones treated as transparent.
				o.TransparentColor = System.Drawing.Color.Magenta;
                // The colour depth is set before the list is filled. Changing it after images have
                // been added would affect images already in the list.
                o.ColorDepth = ColorDepth.Depth32Bit;
				// основные
				o.Images.Clear();

				// Each field stores the value that Images.Add returns, and tools look up their
				// picture by that value. The list is cleared first so these values start over on
				// every construction rather than growing after earlier entries.
				imgMainMenu = o.Images.Add(ResourceHelper.LoadBitmap("ConstructionalParts.bmp"), o.TransparentColor);
				imgWallOuter = o.Images.Add(ResourceHelper.LoadBitmap("btnWallOuter"), o.TransparentColor);
				imgWallCarryingInner = o.Images.Add(ResourceHelper.LoadBitmap("btnWallCarryingInner"), o.TransparentColor);
				imgWallNotCarryingInner = o.Images.Add(ResourceHelper.LoadBitmap("btnWallNotCarryingInner"), o.TransparentColor);
				imgWallLightWeight = o.Images.Add(ResourceHelper.LoadBitmap("btnWallLightWeight"), o.TransparentColor);
				imgWallMoveable = o.Images.Add(ResourceHelper.LoadBitmap("btnWallMoveable"), o.TransparentColor);
				imgWallDivideRoom = o.Images.Add(ResourceHelper.LoadBitmap("btnWallDivideRoom"), o.TransparentColor);
				imgWallFacade = o.Images.Add(ResourceHelper.LoadBitmap("btnWallFacade"), o.TransparentColor);
				// Some resource names carry a ".bmp" suffix and others do not. Each name is passed
				// exactly as it is stored, so a new entry must copy the spelling of its resource.
				imgWallHow1 = o.Images.Add(ResourceHelper.LoadBitmap("WallHow1.bmp"), o.TransparentColor);
				imgWallHow2 = o.Images.Add(ResourceHelper.LoadBitmap("WallHow2.bmp"), o.TransparentColor);
				imgWallHow3 = o.Images.Add(ResourceHelper.LoadBitmap("WallHow3.bmp"), o.TransparentColor);
				imgWallHow4 = o.Images.Add(ResourceHelper.LoadBitmap("WallHow4.bmp"), o.TransparentColor);
				imgSupportRun = o.Images.Add(ResourceHelper.LoadBitmap("btnSupportElliptical"), o.TransparentColor);
				imgSupportRect = o.Images.Add(ResourceHelper.LoadBitmap("btnSupportRect"), o.TransparentColor);
				imgCeiling = o.Images.Add(ResourceHelper.LoadBitmap("btnCeiling"), o.TransparentColor);
				imgWindow = o.Images.Add(ResourceHelper.LoadBitmap("btnWindow"), o.TransparentColor);
				imgWindowConstruction = o.Images.Add(ResourceHelper.LoadBitmap("btnWindowConstruction"), o.TransparentColor);

				imgDefaultHowFree = o.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowFree"), o.TransparentColor);
				imgDefaultHowRect = o.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowRect"), o.TransparentColor);
				imgDefaultHowCircle = o.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowCircle"), o.TransparentColor);
				imgDefaultHowPolygon = o.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowPolygon"), o.TransparentColor);
				imgDefaultHowRelative = o.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowRelative"), o.TransparentColor);
				imgDoor = o.Images.Add(ResourceHelper.LoadBitmap("btnDoor"), o.TransparentColor);
				imgHoleWall = o.Images.Add(ResourceHelper.LoadBitmap("btnHoleWall"), o.TransparentColor);
				imgHoleCeiling = o.Images.Add(ResourceHelper.LoadBitmap("btnHoleCeiling"), o.TransparentColor);
				imgCutOut = o.Images.Add(ResourceHelper.LoadBitmap("btnCutOut"), o.TransparentColor);
				imgChimney = o.Images.Add(ResourceHelper.LoadBitmap("btnChimney"), o.TransparentColor);

				imgBearerUnderBeam = o.Images.Add(ResourceHelper.LoadBitmap("btnBearerUnderBeam"), o.TransparentColor);
				imgBearerUpstandBeam = o.Images.Add(ResourceHelper.LoadBitmap("btnBearerUpstandBeam"), o.TransparentColor);
				// The bearer construction modes load names without the "btn" prefix. The field
				// order here need not match the order of the fields declared above.
				imgBearerHow1 = o.Images.Add(ResourceHelper.LoadBitmap("BearerHow1"), o.TransparentColor);
				imgBearerHow2 = o.Images.Add(ResourceHelper.LoadBitmap("BearerHow2"), o.TransparentColor);

				imgEditWall = o.Images.Add(ResourceHelper.LoadBitmap("btnEditWall"), o.TransparentColor);
				imgEditWallHow1 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow1"), o.TransparentColor);
				imgEditWallHow2 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow2"), o.TransparentColor);
				imgEditWallHow3 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow3"), o.TransparentColor);
				imgEditWallHow4 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow4"), o.TransparentColor);
				imgEditWallHow5 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditWallHow5"), o.TransparentColor);

				imgEditBuildingUC = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuilding"), o.TransparentColor);
				imgEditBuildingHow1 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow1"), o.TransparentColor);
				imgEditBuildingHow2 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow2"), o.TransparentColor);
				imgEditBuildingHow3 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow3"), o.TransparentColor);
				imgEditBuildingHow4 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow4"), o.TransparentColor);
				imgEditBuildingHow5 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow5"), o.TransparentColor);
				imgEditBuildingHow6 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow6"), o.TransparentColor);
				imgEditBuildingHow7 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow7"), o.TransparentColor);
				imgEditBuildingHow8 = o.Images.Add(ResourceHelper.LoadBitmap("btnEditBuildingHow8"), o.TransparentColor);

				// The "16" in these resource and field names is part of the name as it stands. It
				// must be kept when the resource is looked up.
				imgCopyStory16 = o.Images.Add(ResourceHelper.LoadBitmap("imgCopyStory16"), o.TransparentColor);
				imgMoveStory16 = o.Images.Add(ResourceHelper.LoadBitmap("imgMoveStory16"), o.TransparentColor);

				imgCeilingOnOff = o.Images.Add(ResourceHelper.LoadBitmap("btnCeilingOnOff"), o.TransparentColor);

				// основание
				imgFoundation16 = o.Images.Add(ResourceHelper.LoadBitmap("imgFoundation16"), o.TransparentColor);
				imgStripFoundation16 = o.Images.Add(ResourceHelper.LoadBitmap("imgStripFoundation16"), o.TransparentColor);
				imgBasePlate16 = o.Images.Add(ResourceHelper.LoadBitmap("imgBasePlate16"), o.TransparentColor);

				// поручень
				imgCircleCenterRadius = o.Images.Add(ResourceHelper.LoadBitmap("imgCircleCenterRadius"), o.TransparentColor);
				imgCircleTwoPoints = o.Images.Add(ResourceHelper.LoadBitmap("imgCircleTwoPoints"), o.TransparentColor);
				imgCircleThreePoints = o.Images.Add(ResourceHelper.LoadBitmap("imgCircleThreePoints"), o.TransparentColor);
				imgHowPolyline = o.Images.Add(ResourceHelper.LoadBitmap("imgHowPolyline"), o.TransparentColor);
				imgHandrail16 = o.Images.Add(ResourceHelper.LoadBitmap("imgHandrail16"), o.TransparentColor);

				//плоскость вдоль пути
				imgPlanePath = o.Images.Add(ResourceHelper.LoadBitmap("imgPlanePath"), o.TransparentColor);

				//макет
				imgEditBaseLayout16 = o.Images.Add(ResourceHelper.LoadBitmap("imgEditBaseLayout16"), o.TransparentColor);
				imgWallEdit2DLayout16 = o.Images.Add(ResourceHelper.LoadBitmap("imgWallEdit2DLayout16"), o.TransparentColor);
			}
			catch (Exception Exp)
			{
				// Only the message is shown. The constructor still returns normally, so the
				// plug-in goes on loading with whatever images were added before the failure.
				MessageBox.Show(Exp.Message);
			}
		}		
	}

}
