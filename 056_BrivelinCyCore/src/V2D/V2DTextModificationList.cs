using System;
using System.Collections.Generic;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// The modifications of a text, in the order they were added.
	/// </summary>
	[Serializable]
	public class V2DTextModificationList : List<V2DTextModification>
	{
		public V2DTextModificationList()
		{
		}

		public V2DTextModificationList(int capacity)
			: base(capacity)
		{
		}
	}
}
