using Torvolio.CyMath;

namespace Foundation
{
	/// <summary>
	/// CyRoom 자제의 치수를 획득할 수 있는 인터페이스 입니다.
	/// 룸인 경우에는 하나의 치수만 가지고 있을 수 있지만 향후 필요에 따라서 
	/// 실제 장소별로 2개 이상의 치수를 가질수도 있습니다.
	/// </summary>
	internal interface IDimensionProvider
	{
		/// <summary>
		/// 자재의 치수를 반환 합니다.
		/// </summary>
		Vector3 GetDimensions();
	}
}
