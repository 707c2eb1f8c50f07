using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// What a text variable is evaluated for: the document and the view the text is shown in.
	/// </summary>
	public class CoreTextVariableArgs : TextVariableArgs
	{
		private readonly Document document;
		private readonly IView view;

		public CoreTextVariableArgs(Document document, IView view)
		{
			this.document = document;
			this.view = view;
		}

		/// <summary>
		/// The document; null when the text is shown outside of one.
		/// </summary>
		public Document Document
		{
			get { return this.document; }
		}

		/// <summary>
		/// The view; null when the text is shown outside of one.
		/// </summary>
		public IView View
		{
			get { return this.view; }
		}
	}
}
