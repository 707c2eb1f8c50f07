namespace Torvolio.CyCore
{
	/// <summary>
	/// Makes the first view of a new project of a start category in the document.
	/// </summary>
	public delegate IView ProjectStartCategorieEventHandler(Document document, BFoil activeFoil, double scale);
}
