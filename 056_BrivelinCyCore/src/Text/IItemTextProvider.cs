namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// An object that gives a text describing it (its labels and lists show it).
	/// </summary>
	public interface IItemTextProvider
	{
		string ItemText { get; set; }
	}
}
