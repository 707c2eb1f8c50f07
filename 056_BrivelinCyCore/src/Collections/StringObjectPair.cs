using System;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// A name and the object held under it.
	/// </summary>
	[Serializable]
	public class StringObjectPair
	{
		private readonly string key;
		private object value;

		public StringObjectPair(string key, object value)
		{
			this.key = key;
			this.value = value;
		}

		public string Key
		{
			get { return this.key; }
		}

		/// <summary>
		/// The object; setting it changes the entry of the dictionary that holds the pair.
		/// </summary>
		public object Value
		{
			get { return this.value; }
			set { this.value = value; }
		}
	}
}
