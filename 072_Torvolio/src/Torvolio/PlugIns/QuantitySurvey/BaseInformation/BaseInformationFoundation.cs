/*
 * Holds one foundation element's quantities as strings, plus a list of its layers. An instance is
 * either created empty and filled through the setters, or copied position by position from an
 * AnyBaseInformation's FeatureList. The Browsable attributes decide what a property browser shows,
 * and BaseType stays hidden.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 基礎
	/// </summary>
	public class BaseInformationFoundation
	{
		/// <summary>
		/// 情報の初期化
		/// </summary>
		public BaseInformationFoundation()
		{
			// Empty strings instead of null, so every text property can be read without a null
			// check.
			this.BaseType = string.Empty;
			this.Identifier = string.Empty;
			this.Area = string.Empty;
			this.Thickness = string.Empty;
			this.Volume = string.Empty;

			this.FoundationLayerInfoList = new List<BaseInformationFoundationLayer>();
		}

		/// <summary>
		/// 情報の初期化
		/// </summary>
		/// <param name="anyInfo"></param>
		public BaseInformationFoundation(AnyBaseInformation anyInfo)
		{
			// The first five FeatureList entries map in this order to type, identifier, footing
			// area, thickness and volume; a shorter list throws ArgumentOutOfRangeException.
			this.BaseType = anyInfo.FeatureList[0];
			this.Identifier = anyInfo.FeatureList[1];
			this.Area = anyInfo.FeatureList[2];
			this.Thickness = anyInfo.FeatureList[3];
			this.Volume = anyInfo.FeatureList[4];

			// The layer list is always new and empty here; foundation layers are not part of
			// FeatureList and are added afterwards.
			this.FoundationLayerInfoList = new List<BaseInformationFoundationLayer>();
		}

		/// <summary>
		/// 基礎の種別
		/// </summary>
		[Browsable(false)]
		public string BaseType { get; set; }

		/// <summary>
		/// 記号
		/// </summary>
		[Browsable(true)]
		public string Identifier { get; set; }

		/// <summary>
		/// フーチング面積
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
		/// 層リスト
		/// </summary>
		[Browsable(true)]
		public List<BaseInformationFoundationLayer> FoundationLayerInfoList { get; set; }
	}
}
