/*
 * Holds one generation-level type value, set once at construction.
 */
namespace Brivelin.BridaRen
{
	/// <summary>
	/// 生成层级元素
	/// </summary>
	public class NcGenLevelElement
	{
		public eNcGenLevelType genType;

		public NcGenLevelElement(eNcGenLevelType type)
		{
			genType = type;
		}
	}
}
