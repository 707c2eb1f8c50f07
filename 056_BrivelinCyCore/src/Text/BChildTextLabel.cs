using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// A label the user attaches to an object: a child text whose text is the user's own (not
	/// taken from the parent), which follows the parent's position when the parent gives one.
	/// </summary>
	[Serializable]
	public class BChildTextLabel : BChildText
	{
		public BChildTextLabel(Document doc, BaseObject parentObject, IView view, TextProperties properties)
			: base(doc, parentObject, view, properties, false, typeof(BChildTextLabel), 0)
		{
		}

		public BChildTextLabel(BChildTextLabel source)
			: base(source)
		{
		}

		public BChildTextLabel(BChildTextLabel source, BaseObject newParentObject)
			: base(source, newParentObject)
		{
		}

		protected BChildTextLabel(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			BChildTextLabel obj = new BChildTextLabel(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BChildTextLabel(this);
		}
	}
}
