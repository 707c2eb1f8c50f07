using System.Collections.Generic;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 壁
	/// </summary>
	public class BaseInformationWall
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationWall()
		{
			// WallType has no Browsable attribute on this class, so it counts as browsable, while
			// wall layers mark theirs Browsable(true) explicitly.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.WallType = string.Empty;
			this.Length = string.Empty;
			this.Height = string.Empty;
			this.Thickness = string.Empty;
			this.Area = string.Empty;
			this.Volume = string.Empty;
			this.LayerInfoList = new List<BaseInformationWallLayer>();
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationWall(AnyBaseInformation anyInfo)
		{
			// Needs eight entries: type, identifier, wall type, length, height, thickness, area,
			// volume. Fewer throw ArgumentOutOfRangeException; a null anyInfo throws
			// NullReferenceException.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.WallType = anyInfo.FeatureList[2];
			this.Length = anyInfo.FeatureList[3];
			this.Height = anyInfo.FeatureList[4];
			this.Thickness = anyInfo.FeatureList[5];
			this.Area = anyInfo.FeatureList[6];
			this.Volume = anyInfo.FeatureList[7];
			// Layers are added by the caller afterwards; the list starts empty rather than null.
			this.LayerInfoList = new List<BaseInformationWallLayer>();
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
		/// 壁種別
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
		/// 壁のレイヤリスト
		/// </summary>
		[Browsable(true)]
		public List<BaseInformationWallLayer>LayerInfoList { get; set; }
	}
}
