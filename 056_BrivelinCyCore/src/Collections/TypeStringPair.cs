using System;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// A type and the name held under it.
	/// </summary>
	[Serializable]
	public struct TypeStringPair
	{
		private readonly Type key;
		private readonly string value;

		public TypeStringPair(Type key, string value)
		{
			this.key = key;
			this.value = value;
		}

		public Type Key
		{
			get { return this.key; }
		}

		public string Value
		{
			get { return this.value; }
		}
	}
}
