/*
 * Holds the display state of main-menu entries and toolbar items as static eToolBarSetting fields,
 * grouped in nested classes that follow the menu and toolbar layout. There are no instance
 * members, so each field is one process-wide value that any code can read or change at any time.
 * Every nested group except MainMenu has a setting field next to its item fields. Fields without
 * an initializer start at the enum's zero value, and only FileMenu and StandardBar give explicit
 * starting values.
 */
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Settings
{
	public sealed class ToolBarSettings
	{
		/// <summary>
		/// This starts as null, and nothing in this class assigns it.
		/// </summary>
		public static		string DisableTooltipText;

		public sealed class MainMenu
		{
			public sealed class FileMenu
			{
				/// <summary>
				/// Both FileMenu entries start visible, while the SettingsMenu and OutputMenu
				/// entries start at the enum's zero value.
				/// </summary>
				public static eToolBarSetting setting				= eToolBarSetting.visible;
				public static eToolBarSetting saveAs				= eToolBarSetting.visible;
			}

			public class SettingsMenu
			{
				public static eToolBarSetting setting;
				public static eToolBarSetting visuSettings;
				public static eToolBarSetting customHatchEdit;
			}

			public class OutputMenu
			{
				public static eToolBarSetting setting;
				/// <summary>
				/// The leading underscore is needed because a C# identifier cannot begin with a
				/// digit, and the same applies to _2DFormats.
				/// </summary>
				public static eToolBarSetting _3DOutput;
				public static eToolBarSetting _2DFormats;
				public static eToolBarSetting batchOutput;
				public static eToolBarSetting cNC;

				/// <summary>
				/// This group is nested one level deeper, so its fields are reached as
				/// ToolBarSettings.MainMenu.OutputMenu.ReportsMenu.lists and so on.
				/// </summary>
				public class ReportsMenu
				{
					public static eToolBarSetting setting;
					public static eToolBarSetting lists;
					public static eToolBarSetting roombook;
				}
			}
		}

		public sealed class StandardBar
		{
			/// <summary>
			/// The bar's own setting starts invisible while save, saveAll and print start visible.
			/// The group value and the item values are separate fields, and nothing here ties one
			/// to the other.
			/// </summary>
			public static eToolBarSetting setting		= eToolBarSetting.invisible;
			public static eToolBarSetting save			= eToolBarSetting.visible;
			public static eToolBarSetting saveAll		= eToolBarSetting.visible;
			public static eToolBarSetting print			= eToolBarSetting.visible;
			public static eToolBarSetting grid			= eToolBarSetting.invisible;
			public static eToolBarSetting snap			= eToolBarSetting.invisible;
			public static eToolBarSetting showLineWidth	= eToolBarSetting.invisible;
			public static eToolBarSetting showGuides	= eToolBarSetting.invisible;
			public static eToolBarSetting showRoofDetails = eToolBarSetting.invisible;
		}

		public sealed class View3DBar
		{
			public static eToolBarSetting setting;
			public static eToolBarSetting internalLights;
			public static eToolBarSetting viewOrtho;
			public static eToolBarSetting replaceMaterial;
			public static eToolBarSetting replaceTexture;
			public static eToolBarSetting editMaterial;
			public static eToolBarSetting raytrace;
			public static eToolBarSetting walkthroughMode;
			public static eToolBarSetting viewPointCombo;
			public static eToolBarSetting addViewpointButton;

			/// <summary>
			/// The display-mode and background-mode groups sit inside View3DBar, and all their
			/// fields take the enum's zero value.
			/// </summary>
			public class DisplayModeTool
			{
				public static eToolBarSetting setting;
				public static eToolBarSetting dispGTex;
				public static eToolBarSetting dispWire;
				public static eToolBarSetting dispHiddenLine;
				public static eToolBarSetting dispInklined;
				public static eToolBarSetting dispFullFeatured;
			}

			public class BackgroundModeTool
			{
				public static eToolBarSetting setting;
				public static eToolBarSetting backColor;
				public static eToolBarSetting backGradient;
				public static eToolBarSetting backPic;
				public static eToolBarSetting backPicTile;
				public static eToolBarSetting backPicCenter;
				public static eToolBarSetting backPicEnvironment;
			}
		}

		/// <summary>
		/// None of the WindowsBar or ModificationBar fields has an initializer, so all of them
		/// start at the enum's zero value until code assigns them.
		/// </summary>
		public sealed class WindowsBar
		{
			public static eToolBarSetting setting;
			public static eToolBarSetting new2DView;
			public static eToolBarSetting new3DView;
			public static eToolBarSetting newSectionView;

			public static eToolBarSetting fullscreenWalkthrough;
			
			public static eToolBarSetting tabbedMDI;
			public static eToolBarSetting mdiLayoutCascade;
			public static eToolBarSetting mdiLayoutHorizontalTile;
			public static eToolBarSetting mdiLayoutVerticalTile;

			public static eToolBarSetting savePicture;
			public static eToolBarSetting setPointOfView;
			public static eToolBarSetting graphicsView;
			public static eToolBarSetting perspectiveView;
		}

		public sealed class ModificationBar
		{
			public static eToolBarSetting setting;
			public static eToolBarSetting modificationCategories;
			public static eToolBarSetting selectWizard;
			public static eToolBarSetting deleteWizard;
			public static eToolBarSetting closeViewsWizard;
		}	
	}
}
