using System;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// A base object and the 2D view objects that draw it in a 2D view manager.
	/// </summary>
	public struct BaseObjectV2DObjectListPair
	{
		private readonly BaseObject key;
		private readonly V2DObjectList value;

		public BaseObjectV2DObjectListPair(BaseObject key, V2DObjectList value)
		{
			this.key = key;
			this.value = value;
		}

		public BaseObject Key
		{
			get { return this.key; }
		}

		public V2DObjectList Value
		{
			get { return this.value; }
		}
	}
}
