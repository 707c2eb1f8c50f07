using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// ドア
	/// </summary>
	public class BaseInformationDoor
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationDoor()
		{
			// Blank strings rather than null, so a default door shows empty cells.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty; 
			this.Width = string.Empty;
			this.Height = string.Empty; 
			this.Depth = string.Empty;
			this.OpeningArea = string.Empty; 
			this.Volume = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationDoor(AnyBaseInformation anyInfo)
		{
			// Needs seven entries: type, identifier, width, height, depth, opening area, volume.
			// Windows and framed windows use the same indexes. Fewer entries throw
			// ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.Width = anyInfo.FeatureList[2];
			this.Height = anyInfo.FeatureList[3];
			this.Depth = anyInfo.FeatureList[4];
			this.OpeningArea = anyInfo.FeatureList[5];
			this.Volume = anyInfo.FeatureList[6];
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
		/// ドアの幅
		/// </summary>
		[Browsable(true)]
		public string Width { get; set; }

		/// <summary>
		/// ドアの高さ
		/// </summary>
		[Browsable(true)]
		public string Height { get; set; }

		/// <summary>
		/// ドア枠の奥行き
		/// </summary>
		[Browsable(true)]
		public string Depth { get; set; }

		/// <summary>
		/// ドアの開口面積
		/// </summary>
		[Browsable(true)]
		public string OpeningArea { get; set; }

		/// <summary>
		/// 体積
		/// </summary>
		[Browsable(true)]
		public string Volume { get; set; }
	}
}
