using System;
using System.Runtime.Serialization;

namespace Torvolio.CyNcStruct
{
	/// <summary>
	///		NcAttribute represent any attribut of a BauNode like: material or wood kind
	/// </summary>
	[Serializable]
	public class NcAttribute : ISerializable
		{
		/// <summary>
		/// Only attributes with this flag set take part in CheckEqual between nodes.
		/// </summary>
		public bool mIsForCompare = false; // true -> nes need this attribut to compare with a solid attribut
		public String mName = "";
		public String mVal = "";

		public NcAttribute(String name, String val, bool isForCompare)
			{
			mName = name;
			mVal = val;
			mIsForCompare = isForCompare;
			}

		#region serialize
		/// <summary>
		/// The keys must match GetObjectData; renaming one breaks reading of data already stored.
		/// </summary>
		protected NcAttribute(SerializationInfo info, StreamingContext context)
			{
			mName = (String)info.GetValue("name", typeof(System.String));
			mVal = (String)info.GetValue("val", typeof(System.String));
			mIsForCompare = (bool)info.GetValue("isComp", typeof(System.Boolean));
			}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
			{
			info.AddValue("name", mName);
			info.AddValue("val", mVal);
			info.AddValue("isComp", mIsForCompare);
			}
		#endregion

		/// <summary>
		/// Strings are immutable, so this copy holds nothing shared that can be changed through the
		/// original.
		/// </summary>
		public NcAttribute Clone()
			{
			return new NcAttribute(mName, mVal, mIsForCompare);
			}
		}
}
