using System;
using Torvolio.CaltaRa.Elements.Roof;

namespace ae
{
	/// <summary>
	/// A typed list of rafter groups.
	/// </summary>
	class RafterGroupList : System.Collections.CollectionBase
	{
		public int Add(RafterGroup group)
		{
			return List.Add(group);
		}

		/// <summary>
		/// Adds the two sections as a pair; returns -1 and adds nothing when they are the same
		/// section.
		/// </summary>
		public int Add(RoofSection sec1, RoofSection sec2)
		{
			if (sec1.Equals(sec2))
				return -1;
			return List.Add(new SectionPairRafterGroup(sec1, sec2));
		}

		/// <summary>
		/// The first group holding either section on either side, or null.
		/// </summary>
		public RafterGroup IsExistObjWithSameSection(RoofSection sec1, RoofSection sec2)
		{
			foreach (RafterGroup group in List)
			{
				if (group.mSec1.Equals(sec1) || group.mSec1.Equals(sec2))
					return group;
				if (group.mSec2 != null && (group.mSec2.Equals(sec1) || group.mSec2.Equals(sec2)))
					return group;
			}
			return null;
		}

		public RafterGroup this[int i]
		{
			get { return (RafterGroup)List[i]; }
			set { List[i] = value; }
		}
	}
}
