namespace Brivelin.Plugins.Export3D.Collections
{
	/// <summary>
	/// Typed enumerator over export menu entries; Current is only meaningful after MoveNext has
	/// returned true.
	/// </summary>
	public interface IExport3DMenuEntryEnumerator
	{
		Export3DMenuEntry Current { get; }

		bool MoveNext();

		void Reset();
	}
}
