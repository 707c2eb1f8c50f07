using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 天井　レイヤー
	/// </summary>
	public class BaseInformationCeilingLayer
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationCeilingLayer()
		{
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.MatType = string.Empty;
			this.Thickness = string.Empty;
			this.Volume = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationCeilingLayer(AnyBaseInformation anyInfo)
		{
			// Same five-entry layout as the ceiling, but index 2 is the finish material, not an
			// area. A shorter list throws ArgumentOutOfRangeException; extra entries are ignored.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.MatType = anyInfo.FeatureList[2];
			this.Thickness = anyInfo.FeatureList[3];
			this.Volume = anyInfo.FeatureList[4];
		}

		/// <summary>
		/// 天井部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 識別子
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; set; }

		/// <summary>
		/// 仕上げ材の種類
		/// </summary>
		[Browsable(true)]
		public string MatType { get; set; }

		/// <summary>
		/// 厚さ
		/// </summary>
		[Browsable(true)]
		public string Thickness { get; set; }

		/// <summary>
		/// 体積
		/// </summary>
		[Browsable(true)]
		public string Volume { get; set; }
	}
}
