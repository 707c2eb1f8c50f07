namespace Brivelin.Plugins.Export3D.Collections
{
	/// <summary>
	/// Typed collection contract for export menu entries, shaped like ICollection.
	/// </summary>
	public interface IExport3DMenuEntryCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Export3DMenuEntry[] array, int arrayIndex);

		IExport3DMenuEntryEnumerator GetEnumerator();
	}
}
