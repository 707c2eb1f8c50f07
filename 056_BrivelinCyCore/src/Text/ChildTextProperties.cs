using System;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// What a child text takes from its parent: the text itself (AutoText) and its place, angle
	/// and alignment (AutoPlace). A text the user moved is no longer placed automatically.
	/// </summary>
	[Serializable]
	public class ChildTextProperties
	{
		private bool autoText;
		private bool autoPlace;

		public ChildTextProperties(bool autoText, bool autoPlace)
		{
			this.autoText = autoText;
			this.autoPlace = autoPlace;
		}

		public ChildTextProperties(ChildTextProperties source)
			: this(source.autoText, source.autoPlace)
		{
		}

		/// <summary>
		/// Whether the text is taken from the parent.
		/// </summary>
		public bool AutoText
		{
			get { return this.autoText; }
			set { this.autoText = value; }
		}

		/// <summary>
		/// Whether the place, angle and alignment are taken from the parent.
		/// </summary>
		public bool AutoPlace
		{
			get { return this.autoPlace; }
			set { this.autoPlace = value; }
		}
	}
}
