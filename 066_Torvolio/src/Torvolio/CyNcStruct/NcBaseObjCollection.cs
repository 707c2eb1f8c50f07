/*
 * A typed list of NcBaseObj built on CollectionBase. Add, Insert and Remove go through List, so
 * CollectionBase's hooks apply, and the indexer casts each stored item back to NcBaseObj.
 */
using System;
using System.Collections;

namespace Torvolio.CyNcStruct
{
	/// <summary>
	/// Summary description for collNodes.
	/// </summary>
	[Serializable]
	public class NcBaseObjCollection : CollectionBase
	{
		public NcBaseObjCollection()
		{
		}

		#region public

		public int Add(NcBaseObj obj)
		{
			return List.Add(obj);
		}

		public int IndexOf(NcBaseObj obj)
		{
			return List.IndexOf(obj);
		}

		public void Remove(NcBaseObj obj)
		{
			List.Remove(obj);
		}

		public void Insert(NcBaseObj obj, int iPos)
		{
			List.Insert(iPos, obj);
		}

		public NcBaseObj this[int i]
		{
			get
			{
				// Throws if an item that is not an NcBaseObj was stored through the untyped IList
				// interface.
				return (NcBaseObj)List[i];
			}
			set
			{
				List[i] = value;

			}
		}

		#endregion
	}
}
