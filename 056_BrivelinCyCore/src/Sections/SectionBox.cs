using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Sections
{
	/// <summary>
	/// The box a section view shows: a corner, the edge along the section line (its width) and the
	/// edge across the height. The section plane holds both edges.
	/// </summary>
	[Serializable]
	public class SectionBox
	{
		private Vector3 corner;
		private Vector3 widthEdge;
		private Vector3 heightEdge;

		public SectionBox(Vector3 corner, Vector3 widthEdge, Vector3 heightEdge)
		{
			this.corner = new Vector3(corner);
			this.widthEdge = new Vector3(widthEdge);
			this.heightEdge = new Vector3(heightEdge);
		}

		public SectionBox(SectionBox source)
			: this(source.corner, source.widthEdge, source.heightEdge)
		{
		}

		public Vector3 Corner
		{
			get { return this.corner; }
		}

		public Vector3 WidthEdge
		{
			get { return this.widthEdge; }
		}

		public Vector3 HeightEdge
		{
			get { return this.heightEdge; }
		}

		/// <summary>
		/// The corner diagonally opposite <see cref="Corner"/>.
		/// </summary>
		public Vector3 OppositeCorner
		{
			get { return this.corner + this.widthEdge + this.heightEdge; }
		}
	}
}
