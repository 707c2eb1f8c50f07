using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 部屋　壁面
	/// </summary>
	public class BaseInformationRoomWallFaces
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationRoomWallFaces()
		{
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
		public BaseInformationRoomWallFaces(AnyBaseInformation anyInfo)
		{
			// This list has no type entry. Index 0 is the identifier, followed by length, height
			// and area, so four entries are enough. The four properties left unset here are
			// exactly the ones marked Browsable(false).
			this.Identifier = anyInfo.FeatureList[0];
			this.Length = anyInfo.FeatureList[1];
			this.Height = anyInfo.FeatureList[2];
			this.Area = anyInfo.FeatureList[3];
		}

		/// <summary>
		/// 壁部材の種別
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
		[Browsable(false)]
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
		[Browsable(false)]
		public string Thickness { get; set; }

		/// <summary>
		/// 面積
		/// </summary>
		[Browsable(true)]
		public string Area { get; set; }

		/// <summary>
		/// 体積
		/// </summary>
		[Browsable(false)]
		public string Volume { get; set; }
	}
}
