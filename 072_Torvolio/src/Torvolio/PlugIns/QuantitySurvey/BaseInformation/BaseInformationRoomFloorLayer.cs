using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 部屋　床レイヤー
	/// </summary>
	public class BaseInformationRoomFloorLayer
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationRoomFloorLayer()
		{
			// Blank strings rather than null for every field.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.FloorType = string.Empty;
			this.Thickness = string.Empty;
			this.Volume = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationRoomFloorLayer(AnyBaseInformation anyInfo)
		{
			// Five entries, with index 2 as the floor finish type; this is the same layout as the
			// ceiling and foundation layers. Fewer entries throw ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.FloorType = anyInfo.FeatureList[2];
			this.Thickness = anyInfo.FeatureList[3];
			this.Volume = anyInfo.FeatureList[4];
		}

		/// <summary>
		/// 床部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 識別子
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; set; }

		/// <summary>
		/// 床仕上げ材の種類
		/// </summary>
		[Browsable(true)]
		public string FloorType { get; set; }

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
