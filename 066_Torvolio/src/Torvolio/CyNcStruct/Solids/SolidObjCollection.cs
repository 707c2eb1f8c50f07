using System.Collections;

namespace Torvolio.CyNcStruct.Solids
{
	/// <summary>
	/// The bodies built from an NC tree (NcTree.CreateSolids).
	/// </summary>
	public class SolidObjCollection : CollectionBase
	{
		public SolidObj this[int index]
		{
			get { return (SolidObj)InnerList[index]; }
			set { InnerList[index] = value; }
		}

		public int Add(SolidObj solid)
		{
			return InnerList.Add(solid);
		}

		public int AddSolidObject(SolidObj solid)
		{
			return Add(solid);
		}

		/// <summary>
		/// Releases every body, then empties the list.
		/// </summary>
		public void ClearAndDispose()
		{
			foreach (SolidObj solid in InnerList)
			{
				if (solid != null)
				{
					solid.Dispose();
				}
			}
			InnerList.Clear();
		}
	}
}
