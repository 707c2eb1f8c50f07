namespace A
{
	/// <summary>
	/// Reads one entry of the assembly's string table by its offset; the table itself is StringTable.
	/// </summary>
	internal class OO
	{
		internal static string L(int offset)
		{
			return StringTable.Get(offset);
		}
	}
}
