/*
 * Holds one ceiling element's quantities as strings, plus a list of its layers. A caller either
 * builds an empty instance and sets the properties, or passes an AnyBaseInformation whose
 * FeatureList holds the values in a fixed order. The Browsable attributes decide which properties
 * a property browser shows, and BaseType is hidden.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 天井
	/// </summary>
	public class BaseInformationCeiling
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationCeiling()
		{
			// Every text property starts as an empty string rather than null, so readers can use
			// it without a null check.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.Area = string.Empty;
			this.Thickness = string.Empty;
			this.Volume = string.Empty;

			this.CeilLayerInfoList = new List<BaseInformationCeilingLayer>();
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationCeiling(AnyBaseInformation anyInfo)
		{
			// FeatureList is read by position and needs at least five entries (type, identifier,
			// area, thickness, volume); with fewer, indexing throws ArgumentOutOfRangeException,
			// and any extra entries are ignored.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.Area = anyInfo.FeatureList[2];
			this.Thickness = anyInfo.FeatureList[3];
			this.Volume = anyInfo.FeatureList[4];

			// Both constructors start with an empty layer list; layers are added later and are
			// never read from FeatureList.
			this.CeilLayerInfoList = new List<BaseInformationCeilingLayer>();
		}
		/// <summary>
		/// 天井部材の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 識別子
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; set; }

		/// <summary>
		/// 面積
		/// </summary>
		[Browsable(true)]
		public string Area { get; set; }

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

		/// <summary>
		/// レイヤリスト
		/// </summary>
		[Browsable(true)]
		public List<BaseInformationCeilingLayer> CeilLayerInfoList { get; set; }
	}
}
