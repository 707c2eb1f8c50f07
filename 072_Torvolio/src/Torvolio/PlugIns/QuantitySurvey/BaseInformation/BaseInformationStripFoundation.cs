using System.Collections.Generic;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 布基礎
	/// </summary>
	public class BaseInformationStripFoundation
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationStripFoundation()
		{
			// BaseType and Identifier are get-only, so these constructors are the only place they
			// are ever set.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.WallType = string.Empty;
			this.Length = string.Empty;
			this.Height = string.Empty;
			this.Thickness = string.Empty;
			this.Area = string.Empty;
			this.Volume = string.Empty;
			this.LayerInfoList = new List<BaseInformationStripFoundationLayer>();
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationStripFoundation(AnyBaseInformation anyInfo)
		{
			// Needs eight entries: type, identifier, wall type, length, height, thickness, area,
			// volume. These are the same indexes as walls and wall layers. Fewer throw
			// ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.WallType = anyInfo.FeatureList[2];
			this.Length = anyInfo.FeatureList[3];
			this.Height = anyInfo.FeatureList[4];
			this.Thickness = anyInfo.FeatureList[5];
			this.Area = anyInfo.FeatureList[6];
			this.Volume = anyInfo.FeatureList[7];
			// Layers are added by the caller; the list starts empty.
			this.LayerInfoList = new List<BaseInformationStripFoundationLayer>();
		}

		/// <summary>
		/// 布基礎　部材種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; }

		/// <summary>
		/// 識別子
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; }

		/// <summary>
		/// 躯体の種別
		/// </summary>
		public string WallType { get; set; }

		/// <summary>
		/// 長さ
		/// </summary>
		[Browsable(true)]
		public string Length { get; set; }

		/// <summary>
		/// 高さ
		/// </summary>
		[Browsable(true)]
		public string Height { get; set; }

		/// <summary>
		/// 厚さ
		/// </summary>
		[Browsable(true)]
		public string Thickness { get; set; }

		/// <summary>
		/// 面積
		/// </summary>
		[Browsable(true)]
		public string Area { get; set; }

		/// <summary>
		/// 体積
		/// </summary>
		[Browsable(true)]
		public string Volume { get; set; }

		/// <summary>
		/// 層リスト
		/// </summary>
		[Browsable(true)]
		public List<BaseInformationStripFoundationLayer>LayerInfoList { get; set; }
	}
}
