using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Text;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// A text of a measure (the value of a height measure, the labels of a cumulative measure):
	/// a child text that takes its text, place and angle from the measure.
	/// </summary>
	[Serializable]
	public class BMeasureText : BChildText
	{
		/// <param name="doc">The document.</param>
		/// <param name="parentObject">The measure.</param>
		/// <param name="view">The view the text is measured for.</param>
		/// <param name="properties">The font of the text (copied).</param>
		/// <param name="childIndex">Which of the measure's texts this is.</param>
		public BMeasureText(Document doc, BaseObject parentObject, IView view, TextProperties properties, int childIndex)
			: base(doc, parentObject, view, properties, true, typeof(BMeasureText), 0, childIndex)
		{
		}

		public BMeasureText(BMeasureText source)
			: base(source)
		{
		}

		public BMeasureText(BMeasureText source, BaseObject newParentObject)
			: base(source, newParentObject)
		{
		}

		protected BMeasureText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The text is placed with its measure.
		/// </summary>
		public override BaseObject GetMutationParent(Modifications modification)
		{
			return this.Parent;
		}

		public override object Clone()
		{
			BMeasureText obj = new BMeasureText(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BMeasureText(this);
		}
	}
}
