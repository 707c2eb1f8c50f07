/*
 * Subclasses V2DText without adding any state, so a dimension text draws like any text but can be
 * told apart by its type.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// The text of a dimension line (its measured value), placed and drawn like a V2DText.
	/// </summary>
	[Serializable]
	public class V2DDimText : V2DText
	{
		public V2DDimText(Vector2 position, string text, Font font, double worldHeight, double worldWidth,
			bool doAlignText, double angle, Color color, int lineCount, HAlignment hAlign, VAlignment vAlign,
			V2DObjectBehaviorFlags behaviorFlags, int priority)
			: base(position, text, font, worldHeight, worldWidth, doAlignText, angle, color, lineCount, hAlign, vAlign,
				behaviorFlags, priority)
		{
		}

		public V2DDimText(V2DDimText source)
			: base(source)
		{
		}

		protected V2DDimText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			// Cloning goes through the copy constructor, so the copy keeps the V2DDimText type
			// instead of becoming a plain V2DText.
			return new V2DDimText(this);
		}
	}
}
