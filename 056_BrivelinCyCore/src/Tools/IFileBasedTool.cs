namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that places the content of a file (an object, symbol or profile file dropped on a
	/// view): it is made with (document, foil) and then given the file.
	/// </summary>
	public interface IFileBasedTool
	{
		/// <summary>
		/// Gives the tool the file it places.
		/// </summary>
		void Initialize(string fileName);
	}
}
