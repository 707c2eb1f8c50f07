using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 煙突
	/// </summary>
	public class BaseInformationChimney
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationChimney()
		{
			// Every field starts as an empty string, so display code sees blank text rather than
			// null.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.Width = string.Empty;
			this.Depth = string.Empty;
			this.Height = string.Empty;
			this.CrossSectArea = string.Empty;
			this.LateralArea = string.Empty;
			this.Volume = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationChimney(AnyBaseInformation anyInfo)
		{
			// Needs eight entries: type, identifier, width, depth, height, cross-section area,
			// lateral area, volume. Depth comes before height here, unlike doors and windows,
			// where height is index 3.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.Width = anyInfo.FeatureList[2];
			this.Depth = anyInfo.FeatureList[3];
			this.Height = anyInfo.FeatureList[4];
			this.CrossSectArea = anyInfo.FeatureList[5];
			this.LateralArea = anyInfo.FeatureList[6];
			this.Volume = anyInfo.FeatureList[7];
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
		/// 幅
		/// </summary>
		[Browsable(true)]
		public string Width { get; set; }

		/// <summary>
		/// 奥行き
		/// </summary>
		[Browsable(true)]
		public string Depth { get; set; }

		/// <summary>
		/// 高さ
		/// </summary>
		[Browsable(true)]
		public string Height { get; set; }

		/// <summary>
		/// 断面積
		/// </summary>
		[Browsable(true)]
		public string CrossSectArea { get; set; }

		/// <summary>
		/// 側面積
		/// </summary>
		[Browsable(true)]
		public string LateralArea { get; set; }

		/// <summary>
		/// 体積
		/// </summary>
		[Browsable(true)]
		public string Volume { get; set; }
	}
}
