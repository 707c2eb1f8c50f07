namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// One line of the calculation protocol as it is exported.
	/// </summary>
	public class ProtocolText
	{
		public string Line { get; set; }
	}
}
