using System;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A change of the characters StartIndex to EndIndex (both included) of a text.
	/// </summary>
	[Serializable]
	public class V2DTextModification
	{
		private int startIndex;
		private int endIndex;
		private V2DTextModificationType modificationType;
		private double scale;

		public V2DTextModification(int startIndex, int endIndex, V2DTextModificationType modificationType, double scale)
		{
			this.startIndex = startIndex;
			this.endIndex = endIndex;
			this.modificationType = modificationType;
			this.scale = scale;
		}

		public V2DTextModification(V2DTextModification source)
			: this(source.startIndex, source.endIndex, source.modificationType, source.scale)
		{
		}

		public int StartIndex
		{
			get { return this.startIndex; }
		}

		/// <summary>
		/// The last character changed (int.MaxValue: up to the end of the text).
		/// </summary>
		public int EndIndex
		{
			get { return this.endIndex; }
		}

		public V2DTextModificationType ModificationType
		{
			get { return this.modificationType; }
		}

		/// <summary>
		/// The scale of the characters (1.0: unchanged).
		/// </summary>
		public double Scale
		{
			get { return this.scale; }
		}
	}
}
