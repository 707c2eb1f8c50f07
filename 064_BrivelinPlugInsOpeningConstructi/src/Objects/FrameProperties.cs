using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		The properties of a <see cref="FrameObject"/>: a copy of the construction's frame.
	/// </summary>
	[Serializable]
	public class FrameProperties : ConstructionPartProperties<Frame>
	{
		public FrameProperties(Frame frame) : base(typeof(FrameObject), 0, frame)
		{
		}

		public FrameProperties(FrameProperties source) : base(source)
		{
		}

		protected FrameProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public Frame Frame
		{
			get { return this.part; }
		}
	}
}
