using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 階
	/// </summary>
	public class BaseInformationStory
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationStory()
		{
			// Blank strings rather than null for every field.
			this.BaseType = string.Empty;
			this.StoryName = string.Empty;
			this.StoryHeight = string.Empty;
			this.StoryArea = string.Empty;
			this.StoryVolume = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationStory(AnyBaseInformation anyInfo)
		{
			// Needs five entries: type, story name, height, area, volume. Fewer throw
			// ArgumentOutOfRangeException; extra entries are ignored.
			this.BaseType = anyInfo.FeatureList[0];
			this.StoryName = anyInfo.FeatureList[1];
			this.StoryHeight = anyInfo.FeatureList[2];
			this.StoryArea = anyInfo.FeatureList[3];
			this.StoryVolume = anyInfo.FeatureList[4];
		}

		/// <summary>
		/// 階部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 階名
		/// </summary>
		[Browsable(true)]
		public string StoryName { get; set; }

		/// <summary>
		/// 階高さ
		/// </summary>
		[Browsable(true)]
		public string StoryHeight { get; set; }

		/// <summary>
		/// 階面積
		/// </summary>
		[Browsable(true)]
		public string StoryArea { get; set; }

		/// <summary>
		/// 階体積
		/// </summary>
		[Browsable(true)]
		public string StoryVolume { get; set; }
	}
}
