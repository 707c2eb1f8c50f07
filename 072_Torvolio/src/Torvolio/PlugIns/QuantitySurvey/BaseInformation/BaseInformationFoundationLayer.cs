using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 基礎　レイヤー
	/// </summary>
	public class BaseInformationFoundationLayer
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationFoundationLayer()
		{
			// Empty strings let the default object be displayed without null checks.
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
		public BaseInformationFoundationLayer(AnyBaseInformation anyInfo)
		{
			// Five entries, with index 2 as the material type. Indexes past 4 are ignored, and
			// fewer than five entries throw ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.MatType = anyInfo.FeatureList[2];
			this.Thickness = anyInfo.FeatureList[3];
			this.Volume = anyInfo.FeatureList[4];
		}

		/// <summary>
		/// 部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 識別子
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; set; }

		/// <summary>
		/// 部材の種類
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
