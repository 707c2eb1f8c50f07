/*
 * Holds the quantity data for one building story: five text fields describing the story and eleven
 * lists of detail records, one list per element kind such as rooms, walls, doors, windows, roofs
 * and foundations. Both constructors give every list a new empty instance, so callers can add
 * records at once without null checks. The second constructor also reads the text fields by
 * position from an AnyBaseInformation record.
 */
using System.Collections.Generic;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	public class StoryQuantityInformation
	{
		public StoryQuantityInformation() 
		{
			// The text fields start as empty strings rather than null, so a story built this way
			// can be read or displayed before any values are set.
			BaseType = string.Empty;
			StoryName = string.Empty;
			StoryHeight = string.Empty;
			StoryArea = string.Empty;
			StoryVolume = string.Empty;

			RoomDetailsInformationList = new List<BaseInformationRoom>();
			WallDetailsInformationList = new List<BaseInformationWall>();
			DoorDetailsInformationList = new List<BaseInformationDoor>();
			WinConDetailsInformationList = new List<BaseInformationWinCon>();
			WinDetailsInformationList = new List<BaseInformationWin>();
			SuppDetailsInformationList = new List<BaseInformationSupport>();
			CeilDetailsInformationList = new List<BaseInformationCeiling>();
			ChimDetailsInformationList = new List<BaseInformationChimney>();
			RoofDetailsInformationList = new List<BaseInformationRoof>();
			FoundationDetailsInformationList = new List<BaseInformationFoundation>();
			StripFoundationDetailsInformationList = new List<BaseInformationStripFoundation>();
		}

		/// <summary>
		/// anyInfo and its FeatureList must be non-null, and the list must hold at least five
		/// entries, because indices 0 to 4 are read with no bounds check. Each index feeds one
		/// field: 0 is BaseType, 1 StoryName, 2 StoryHeight, 3 StoryArea and 4 StoryVolume. Any
		/// entries past index 4 are ignored.
		/// </summary>
		public StoryQuantityInformation(AnyBaseInformation anyInfo) 
		{
			BaseType = anyInfo.FeatureList[0];
			StoryName = anyInfo.FeatureList[1];
			StoryHeight = anyInfo.FeatureList[2];
			StoryArea = anyInfo.FeatureList[3];
			StoryVolume = anyInfo.FeatureList[4];

			RoomDetailsInformationList = new List<BaseInformationRoom>();
			WallDetailsInformationList = new List<BaseInformationWall>();
			DoorDetailsInformationList = new List<BaseInformationDoor>();
			WinConDetailsInformationList = new List<BaseInformationWinCon>();
			WinDetailsInformationList = new List<BaseInformationWin>();
			SuppDetailsInformationList = new List<BaseInformationSupport>();
			CeilDetailsInformationList = new List<BaseInformationCeiling>();
			ChimDetailsInformationList = new List<BaseInformationChimney>();
			RoofDetailsInformationList = new List<BaseInformationRoof>();
			FoundationDetailsInformationList = new List<BaseInformationFoundation>();
			StripFoundationDetailsInformationList = new List<BaseInformationStripFoundation>();
		}

		#region Properties
		/// <summary>
		/// Height, area and volume are kept as the raw strings given, neither parsed nor checked,
		/// so callers must convert them before doing any arithmetic.
		/// </summary>
		public string BaseType { get; set; }
		public string StoryName { get; set; }
		public string StoryHeight { get; set; }
		public string StoryArea { get; set; }
		public string StoryVolume { get; set; }
		public List<BaseInformationRoom> RoomDetailsInformationList { get; set; }
		public List<BaseInformationWall> WallDetailsInformationList { get; set; }
		public List<BaseInformationDoor> DoorDetailsInformationList { get; set; }
		public List<BaseInformationWinCon> WinConDetailsInformationList { get; set; }
		public List<BaseInformationWin> WinDetailsInformationList { get; set; }
		public List<BaseInformationSupport> SuppDetailsInformationList { get; set; }
		public List<BaseInformationCeiling> CeilDetailsInformationList { get; set; }
		public List<BaseInformationChimney> ChimDetailsInformationList { get; set; }
		public List<BaseInformationRoof> RoofDetailsInformationList { get; set; }
		public List<BaseInformationFoundation> FoundationDetailsInformationList { get; set; }
		public List<BaseInformationStripFoundation> StripFoundationDetailsInformationList { get; set; }
		#endregion

	}
}
