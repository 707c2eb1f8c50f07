using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Sections
{
	/// <summary>
	/// What a section view cuts: its <see cref="SectionBox"/>. The view is set up to show the line
	/// from one corner of the box to the opposite one (<see cref="TotalSectionLine"/>).
	/// </summary>
	[Serializable]
	public class SectionData
	{
		private SectionBox box;

		public SectionData(SectionBox box)
		{
			this.box = box;
		}

		public SectionData(SectionData source)
		{
			this.box = source.box != null ? new SectionBox(source.box) : null;
		}

		public SectionBox Box
		{
			get { return this.box; }
			set { this.box = value; }
		}

		/// <summary>
		/// The diagonal of the section box, from its corner to the opposite corner (world
		/// coordinates); null without a box.
		/// </summary>
		public Line3 TotalSectionLine
		{
			get
			{
				if (this.box == null)
				{
					return null;
				}
				return new Line3(new Vector3(this.box.Corner), this.box.OppositeCorner);
			}
		}
	}
}
