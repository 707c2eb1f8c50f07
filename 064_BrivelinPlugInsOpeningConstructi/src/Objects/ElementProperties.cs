using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;

using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		The properties of an <see cref="ElementObject"/>: a copy of an element (a bar) of the
	///		construction's frame or of a casement. The sub type is the element the element tools name:
	///		0 a mullion, 1 a transom of the frame.
	/// </summary>
	[Serializable]
	public class ElementProperties : ConstructionPartProperties<ElementBase>
	{
		/// <summary>
		///		A new mullion (0) or transom (1) of the construction's frame.
		/// </summary>
		public ElementProperties(Construction construction, int subType) : base(typeof(ElementObject), subType)
		{
			if (construction == null)
				throw new BaseArgumentNullException("construction");
			if (subType == 1)
				this.part = new ElementFrameTransom(construction.Frame);
			else
				this.part = new ElementFrameMullion(construction.Frame);
		}

		/// <summary>
		///		A copy of an element of the construction.
		/// </summary>
		public ElementProperties(ElementBase element)
			: base(typeof(ElementObject), (element is ElementFrameTransom) ? 1 : 0, element)
		{
		}

		public ElementProperties(ElementProperties source) : base(source)
		{
		}

		protected ElementProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public ElementBase Element
		{
			get { return this.part; }
		}
	}
}
