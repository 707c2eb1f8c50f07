using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Column information of an object designed in the lli designer, filled by
	/// LlPrintGetColumnInfo; the wrapper only passes it through.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public class LlColumn
	{
		public int nSize;
	}
}
