using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Text;

namespace Torvolio.CyCore.Sections
{
	/// <summary>
	/// The text that names a section at its section line: a child text of the section, placed by
	/// the user, its text the user's own.
	/// </summary>
	[Serializable]
	public class BSectionText : BChildText
	{
		public BSectionText(Document doc, BaseObject parentObject, IView view, TextProperties properties)
			: base(doc, parentObject, view, properties, false, typeof(BSectionText), 0)
		{
		}

		public BSectionText(BSectionText source)
			: base(source)
		{
		}

		protected BSectionText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			BSectionText obj = new BSectionText(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BSectionText(this);
		}
	}
}
