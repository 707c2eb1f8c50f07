using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// The base of a parts list kept in <see cref="PartsListProperties"/>: subclasses hold the
	/// items of their kind of object, copy them and write them with the properties.
	/// </summary>
	[Serializable]
	public abstract class BasePartsList : ISerializable, ICloneable
	{
		protected BasePartsList()
		{
		}

		protected BasePartsList(BasePartsList source)
		{
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
		}

		public abstract void CopyValuesTo(BasePartsList destination);

		public abstract object Clone();
	}
}
