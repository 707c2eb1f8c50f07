namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// The keys under which the document manager passes its document events to a loader (in the
	/// EventHandlerList given to <see cref="IDocumentLoader.Load(string, System.ComponentModel.EventHandlerList)"/>).
	/// </summary>
	public static class Const
	{
		/// <summary>the DocumentCancelEventHandler raised before a loaded document is set up (it may cancel the load)</summary>
		public const string EvDocumentCancelBeforeLoadDocument = "DocumentLoading";

		/// <summary>the DocumentEventHandler raised when the document is read completely</summary>
		public const string EvDocumentLoadFinished = "DocumentDeserialized";
	}
}
