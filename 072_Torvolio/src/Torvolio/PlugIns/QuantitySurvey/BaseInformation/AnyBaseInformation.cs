using System.Collections.Generic;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.BaseInformation
{
	/// <summary>
	/// 共通属性
	/// </summary>
	public class AnyBaseInformation
	{
		/// <summary>
		/// ベース情報のリストを生成
		/// </summary>
		public AnyBaseInformation()
		{
			// Starts empty. Each BaseInformation constructor reads fixed indexes from this list,
			// so the order of entries is the contract.
			this.FeatureList = new List<string>();
		}

		/// <summary>
		/// ベース情報
		/// </summary>
		[Browsable(true)]
		public List<string> FeatureList { get; set; }
	}
}
