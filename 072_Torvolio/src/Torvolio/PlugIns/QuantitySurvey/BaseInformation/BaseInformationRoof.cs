using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 屋根
	/// </summary>
	public class BaseInformationRoof
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationRoof()
		{
			// Identifier has no Browsable attribute on this class, so it defaults to browsable and
			// still shows in views that honour the attribute.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.RoofArea = string.Empty;
			this.RoofEavesLength = string.Empty;
			this.RoofRidgeLength = string.Empty;
			this.RoofVergeLength = string.Empty;
			this.RoofAngleLength = string.Empty;
			this.RoofValleyLength = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationRoof(AnyBaseInformation anyInfo)
		{
			// Needs eight entries: type, identifier, RoofArea, then RoofEavesLength,
			// RoofRidgeLength, RoofVergeLength, RoofAngleLength and RoofValleyLength, in that
			// order. Fewer throw ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.RoofArea = anyInfo.FeatureList[2];
			this.RoofEavesLength = anyInfo.FeatureList[3];
			this.RoofRidgeLength = anyInfo.FeatureList[4];
			this.RoofVergeLength = anyInfo.FeatureList[5];
			this.RoofAngleLength = anyInfo.FeatureList[6];
			this.RoofValleyLength = anyInfo.FeatureList[7];
		}

		/// <summary>
		/// 屋根部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 識別子
		/// </summary>
		public string Identifier { get; set; }

		/// <summary>
		/// 屋根面積
		/// </summary>
		[Browsable(true)]
		public string RoofArea { get; set; }

		/// <summary>
		/// 軒先長さ
		/// </summary>
		[Browsable(true)]
		public string RoofEavesLength { get; set; }

		/// <summary>
		/// 棟長さ
		/// </summary>
		[Browsable(true)]
		public string RoofRidgeLength { get; set; }

		/// <summary>
		/// ケラバ長さ
		/// </summary>
		[Browsable(true)]
		public string RoofVergeLength { get; set; }

		/// <summary>
		/// 隅棟長さ
		/// </summary>
		[Browsable(true)]
		public string RoofAngleLength { get; set; }

		/// <summary>
		/// 谷長さ
		/// </summary>
		[Browsable(true)]
		public string RoofValleyLength { get; set; }
	}
}
