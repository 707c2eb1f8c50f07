using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 柱 束材
	/// </summary>
	public class BaseInformationSupport
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationSupport()
		{
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.SuppType = string.Empty;
			this.Width = string.Empty;
			this.Depth = string.Empty;
			this.Height = string.Empty;
			this.LateralArea = string.Empty;
			this.Volume = string.Empty;
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationSupport(AnyBaseInformation anyInfo)
		{
			// Needs eight entries: type, identifier, support type, width, depth, height, lateral
			// area, volume. There is no cross-section entry, so CrossSectArea, which is
			// Browsable(false), is set by neither constructor.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.SuppType = anyInfo.FeatureList[2];
			this.Width = anyInfo.FeatureList[3];
			this.Depth = anyInfo.FeatureList[4];
			this.Height = anyInfo.FeatureList[5];
			this.LateralArea = anyInfo.FeatureList[6];
			this.Volume = anyInfo.FeatureList[7];
		}

		/// <summary>
		/// 柱 束材　情報部位
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 識別子
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; set; }

		/// <summary>
		/// 部位の種別
		/// </summary>
		[Browsable(true)]
		public string SuppType { get; set; }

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
		[Browsable(false)]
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
