using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// The properties registered for labels (<see cref="BChildTextLabel"/>): they mark the kind of
	/// object; the label's text and font are its <see cref="TextProperties"/>.
	/// </summary>
	[Serializable]
	public class ChildTextLabelProperties : BaseProperties
	{
		public ChildTextLabelProperties()
			: base(typeof(BChildTextLabel), 0)
		{
		}

		public ChildTextLabelProperties(ChildTextLabelProperties source)
			: base(source)
		{
		}

		protected ChildTextLabelProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new ChildTextLabelProperties(this);
		}
	}
}
