/*
 * Holds a room's quantities as strings, plus two child lists, one for floor layers and one for
 * wall faces. The room can be created empty or filled by position from an AnyBaseInformation's
 * FeatureList. Both child lists start empty in either constructor, and callers append to them
 * afterwards. The Browsable attributes hide BaseType and show the rest in a property browser.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 部屋
	/// </summary>
	public class BaseInformationRoom
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationRoom()
		{
			// Empty strings rather than null, so text properties can be read without a null check.
			this.BaseType = string.Empty;
			this.RoomName = string.Empty;
			this.RoomHeight = string.Empty;
			this.RoomArea = string.Empty;
			this.RoomCeilingArea = string.Empty;
			this.RoomVolume = string.Empty;

			// Both collections are created at once, so callers can Add to them without first
			// checking for null.
			this.FloorLayerInfoList = new List<BaseInformationRoomFloorLayer>();
			this.WallFacesInfoList = new List<BaseInformationRoomWallFaces>();
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationRoom(AnyBaseInformation anyInfo)
		{
			// Room data takes six FeatureList entries: type, name, height, floor area, ceiling
			// area and volume, at indices 0 to 5. A list shorter than six throws
			// ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.RoomName = anyInfo.FeatureList[1];
			this.RoomHeight = anyInfo.FeatureList[2];
			this.RoomArea = anyInfo.FeatureList[3];
			this.RoomCeilingArea = anyInfo.FeatureList[4];
			this.RoomVolume = anyInfo.FeatureList[5];

			// The floor layer and wall face lists are never taken from FeatureList; they start
			// empty and are filled separately.
			this.FloorLayerInfoList = new List<BaseInformationRoomFloorLayer>();
			this.WallFacesInfoList = new List<BaseInformationRoomWallFaces>();
		}

		/// <summary>
		/// 部屋部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 部屋名
		/// </summary>
		[Browsable(true)]
		public string RoomName { get; set; }

		/// <summary>
		/// 部屋高さ
		/// </summary>
		[Browsable(true)]
		public string RoomHeight { get; set; }

		/// <summary>
		/// 部屋面積
		/// </summary>
		[Browsable(true)]
		public string RoomArea { get; set; }

		/// <summary>
		/// 天井面積
		/// </summary>
		[Browsable(true)]
		public string RoomCeilingArea { get; set; }

		/// <summary>
		/// 部屋体積
		/// </summary>
		[Browsable(true)]
		public string RoomVolume { get; set; }

		/// <summary>
		/// 床リスト
		/// </summary>
		[Browsable(true)]
		public List<BaseInformationRoomFloorLayer> FloorLayerInfoList { get; set; }

		/// <summary>
		/// 壁リスト
		/// </summary>
		[Browsable(true)]
		public List<BaseInformationRoomWallFaces> WallFacesInfoList { get; set; }
	}
}
