using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyMath.Geo2D;

using Torvolio.CyCore;

using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		The properties of a <see cref="CasementObject"/>: a copy of a casement of the construction.
	///		The sub type is the casement shape the casement tools name: 0 a rectangle, 1 a polygon, 2 a
	///		circle, 3 an arch, 4 a half arch, 5 a pointed arch, 6 a half pointed arch.
	/// </summary>
	[Serializable]
	public class CasementProperties : ConstructionPartProperties<Casement>
	{
		/// <summary>
		///		A new casement of the shape the sub type names, for the construction.
		/// </summary>
		public CasementProperties(Construction construction, int subType) : base(typeof(CasementObject), subType)
		{
			if (construction == null)
				throw new BaseArgumentNullException("construction");
			switch (subType)
			{
				case 1: this.part = new CasementPolygon(construction); break;
				case 2: this.part = new CasementCircle(construction); break;
				case 3: this.part = new CasementArch(construction, ArchType.Semi); break;
				case 4: this.part = new CasementArchHalf(construction, ArchType.Semi); break;
				case 5: this.part = new CasementArch(construction, ArchType.Pointed); break;
				case 6: this.part = new CasementArchHalf(construction, ArchType.Pointed); break;
				default: this.part = new CasementRectangle(construction); break;
			}
		}

		/// <summary>
		///		A copy of a casement of the construction.
		/// </summary>
		public CasementProperties(Casement casement) : base(typeof(CasementObject), GetSubType(casement), casement)
		{
		}

		public CasementProperties(CasementProperties source) : base(source)
		{
		}

		protected CasementProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public Casement Casement
		{
			get { return this.part; }
		}

		static int GetSubType(Casement casement)
		{
			if (casement == null)
				throw new BaseArgumentNullException("casement");
			bool pointed = (casement is CasementArch) && ((CasementArch)casement).ArchType == ArchType.Pointed;
			if (casement is CasementArchHalf)
				return pointed ? 6 : 4;
			if (casement is CasementArch)
				return pointed ? 5 : 3;
			if (casement is CasementCircle)
				return 2;
			if (casement is CasementPolygon)
				return 1;
			return 0;
		}
	}
}
