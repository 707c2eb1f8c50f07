/*
 * Holds a building's top-level quantities as strings, plus a list of StoryQuantityInformation
 * entries for its stories. An instance is either built empty or filled by position from an
 * AnyBaseInformation's FeatureList. The story list starts empty in both cases, and callers add to
 * it afterwards. BaseType is hidden from property browsers, and StoryQuantityInfoList carries no
 * Browsable attribute.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 建物
	/// </summary>
	public class BuildingQuantityInformation
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BuildingQuantityInformation()
		{
			// Empty strings instead of null, so text properties are always safe to read.
			this.BaseType = string.Empty;
			this.BuildingName = string.Empty;
			this.BuildingHeight = string.Empty;
			this.BuildingArea = string.Empty;
			this.BuildingVolume = string.Empty;

			this.StoryQuantityInfoList = new List<StoryQuantityInformation>();
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BuildingQuantityInformation(AnyBaseInformation anyInfo)
		{
			// Indices 0 to 4 map to type, name, height, area and volume; FeatureList needs at
			// least five entries or indexing throws ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.BuildingName = anyInfo.FeatureList[1];
			this.BuildingHeight = anyInfo.FeatureList[2];
			this.BuildingArea = anyInfo.FeatureList[3];
			this.BuildingVolume = anyInfo.FeatureList[4];
			// The story list is never read from FeatureList; it is always a fresh empty list.
			this.StoryQuantityInfoList = new List<StoryQuantityInformation>();
		}

		/// <summary>
		/// 建物部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 建物名
		/// </summary>
		[Browsable(true)]
		public string BuildingName { get; set; }

		/// <summary>
		/// 建物高さ
		/// </summary>
		[Browsable(true)]
		public string BuildingHeight { get; set; }

		/// <summary>
		/// 建物面積
		/// </summary>
		[Browsable(true)]
		public string BuildingArea { get; set; }

		/// <summary>
		/// 建物体積
		/// </summary>
		[Browsable(true)]
		public string BuildingVolume { get; set; }

		/// <summary>
		/// 階リスト
		/// </summary>
		public List<StoryQuantityInformation> StoryQuantityInfoList { get; set; }
	}
}
