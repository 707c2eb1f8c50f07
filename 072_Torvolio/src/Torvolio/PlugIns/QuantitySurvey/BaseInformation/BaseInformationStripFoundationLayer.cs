using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 布基礎　層
	/// </summary>
	public class BaseInformationStripFoundationLayer
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationStripFoundationLayer()
		{
			// Blank strings rather than null for every field.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.WallType = string.Empty;
			this.Length = string.Empty;
			this.Height = string.Empty;
			this.Thickness = string.Empty;
			this.Area = string.Empty;
			this.Volume = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationStripFoundationLayer(AnyBaseInformation anyInfo)
		{
			// Same eight-entry layout as the strip foundation. Length, Height and Area are still
			// read even though they are Browsable(false), so the list must carry all eight; seven
			// entries throw at Volume.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.WallType = anyInfo.FeatureList[2];
			this.Length = anyInfo.FeatureList[3];
			this.Height = anyInfo.FeatureList[4];
			this.Thickness = anyInfo.FeatureList[5];
			this.Area = anyInfo.FeatureList[6];
			this.Volume = anyInfo.FeatureList[7];
		}

		/// <summary>
		/// 布基礎　層　部材種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 識別子
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; set; }

		/// <summary>
		/// 基礎の躯体種別
		/// </summary>
		[Browsable(true)]
		public string WallType { get; set; }

		/// <summary>
		/// 長さ
		/// </summary>
		[Browsable(false)]
		public string Length { get; set; }

		/// <summary>
		/// 高さ
		/// </summary>
		[Browsable(false)]
		public string Height { get; set; }

		/// <summary>
		/// 厚さ
		/// </summary>
		[Browsable(true)]
		public string Thickness { get; set; }

		/// <summary>
		/// 面積
		/// </summary>
		[Browsable(false)]
		public string Area { get; set; }

		/// <summary>
		/// 体積
		/// </summary>
		[Browsable(true)]
		public string Volume { get; set; }
	}
}
