namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Runtime.Serialization;
    using System.Runtime.Serialization.Formatters.Binary;

    /// <summary>
    /// This class implements methods to encode any object to a base64 string.
    /// </summary>
    public class EncodingHandler
    {
        /// <summary>
        /// Gets a value indicating whether the specfied type implements ISerializable or not.
        /// </summary>
        /// <param name="type">The type which is to be checked.</param>
        /// <returns>True if the class implements ISerialzable, otherweise false.</returns>
        public static bool SupportsISerializableInterface(Type type)
        {
            return (type.GetInterface(typeof(ISerializable).FullName) != null);
        }

        /// <summary>
        /// Tries to encode any object to a base64 string.
        /// </summary>
        /// <param name="instance">The object instance to encode.</param>
        /// <param name="type">The object's type.</param>
        /// <param name="base64String">The base64 string representation of the passed object.</param>
        /// <returns>If the base64 string was created.</returns>
        public static bool Base64Encode(object instance, Type type, out string base64String)
        {
            base64String = null;

            if (SupportsISerializableInterface(type) || type.IsSerializable == true)
            {
                IFormatter serializer = new BinaryFormatter();

                using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
                {
                    serializer.Serialize(ms, instance);
                    byte[] buf = ms.ToArray();

                    return (null != (base64String = Convert.ToBase64String(buf)));
                }
            }

            return false;
        }

        /// <summary>
        /// Tries to decode a base64 string which was created with the Base64Encode
        /// method.
        /// </summary>
        /// <param name="base64String">The object as a base64 string.</param>
        /// <param name="instance">The decoded object instance.</param>
        /// <returns>True if the object could be decoded.</returns>
        public static bool Base64Decode(string base64String, out object instance)
        {
            instance = null;

            IFormatter serializer = new BinaryFormatter();

            using (System.IO.MemoryStream ms = new System.IO.MemoryStream(Convert.FromBase64String(base64String)))
            {
                return (null != (instance = serializer.Deserialize(ms)));
            }
        }
    }
}
