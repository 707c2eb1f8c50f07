using System;
using System.Runtime.Serialization;
using Brivelin.PrilaZo.Serialization;

namespace Brivelin.PrilaZo
{
    /// <summary>
    /// Represents a checkable Type.
    /// </summary>
    [Serializable()]
    public class CheckableType : ICloneable, ISerializable
    {
        readonly private Type type;
        readonly private string localizedTypeName;
        private bool checkedState;

        /// <summary>
        /// Ctor
        /// </summary>
        public CheckableType(Type type, string localizedTypeName)
           : this(type, localizedTypeName, true)
        {
        }

        /// <summary>
        /// Ctor
        /// </summary>
        public CheckableType(Type type, string localizedTypeName, bool checkedState)
        {
            this.type = type;
            this.localizedTypeName = localizedTypeName;
            this.checkedState = checkedState;
        }

        /// <summary>
        /// Copy Ctor
        /// </summary>
        public CheckableType (CheckableType source)
        {
            type = source.type;
            localizedTypeName = source.localizedTypeName;
            checkedState = source.checkedState;
        }

        #region Serialization
        /// <summary>
        /// Deserialization Ctor.
        /// </summary>
        protected CheckableType(SerializationInfo info, StreamingContext context)
        {
            // Type needs special handling
            string strType = (string)info.GetValue(A.YZ.L(322), typeof(string));
            type = Type.GetType(strType);
            // Deserialize the rest...
            localizedTypeName = info.GetString(A.YZ.L(331));
            checkedState = info.GetBoolean(A.YZ.L(366));
        }

        /// <summary>
        /// Returns a deep copy of this object.
        /// </summary>
        public object  Clone()
        {
            return new CheckableType(this);
        }


        /// <summary>
        /// Populates the serialization info with the data of this object.
        /// </summary>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Type needs special handling...
            info.AddValue(A.YZ.L(322), Util.GetSmartTypeDescription(type));
            // Serialize other attributes as is...
            info.AddValue(A.YZ.L(331), localizedTypeName);
            info.AddValue(A.YZ.L(366), checkedState);
        }
        #endregion
        /// <summary>
        /// Gets an object identifying the Type
        /// </summary>
        public Type Type
        {
            get { return type; }
        }
        /// <summary>
        /// Gets the localized name of the type
        /// </summary>
        public string LocalizedTypeName
        {
            get { return localizedTypeName; }
        }

        /// <summary>
        /// Determines whether the type is checked (selected/included) or not...
        /// </summary>
        public bool Checked
        {
            get { return checkedState; }
            set { checkedState = value; }
        }

        /// <summary>
        /// Determines whether the two objects are of equal type.
        /// </summary>
        public static bool operator == (CheckableType type1, CheckableType type2)
        {
            if ((object)type1 == (object)type2)
                return true;
            if ((object)type1 == null || (object)type2 == null)
                return false;
            return (type1.Equals (type2));
        }

        /// <summary>
        /// Determines whether the two objects are of unequal type.
        /// </summary>
        public static bool operator != (CheckableType type1, CheckableType type2)
        {
            return !(type1 == type2);
        }

        /// <summary>
        /// Determines whether or not the specified object is of equal type.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;
            CheckableType other = obj as CheckableType;
            if (other != null)
            {
                if (other.type.Equals (type))
                    return true;
                return false;
            }
            return false;
        }

        /// <summary>
        /// Uses the same fields as Equals, so equal entries always give equal hashes.
        /// </summary>
        public override int GetHashCode()
        {
            return type.GetHashCode();
        }
    }
}
