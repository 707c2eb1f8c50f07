using System;
using System.Collections.Generic;
using Torvolio.CyCore;

namespace Torvolio.PlugIns.QuantitySurvey.QuantityElements
{
	using BaseInformation;

	/// <summary>
	/// 공통 부분품/재료/부품 인터페이스
	/// </summary>
	public interface IQuantityNode
	{

		#region 부재 상세 정보 추출
		/// <summary>
		/// CreateElementInfo
		/// </summary>
		void CreateElementInfo(List<AnyBaseInformation> detInfoList);
		/// <summary>
		/// GetName
		/// </summary>
		string GetName(IBaseObject baseObject);
		#endregion

		/// <summary>
		/// 부재 종류
		/// </summary>
		Type Type { get; }
	}
}
