namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// The unit in which an article of a parts list is counted (the text of the unit column of an
	/// article table, e.g. "Stk" for pieces).
	/// </summary>
	public enum ArticleUnit
	{
		Stk
	}
}
