namespace Torvolio.PrilaZo.IO
{
    using System;
    using Torvolio.PrilaZo.Collections;
    using System.Runtime.Serialization;

    /// <summary>
    /// This class implemnts a image data base.
    /// </summary>
    [Serializable()]
    public class ImageDatabase : BaseSortedDictionary<string, ImageData>, IDeserializationCallback
    {
        #region Constants

        /// <summary>
        /// Data update version20 for de/serialization
        /// </summary>
        private const int DataUpdateVersion20 = 10;

        #endregion Constants

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ImageDatabase class.
        /// </summary>
        public ImageDatabase()
        {
            DataVersion = DataUpdateVersion20;
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source">The source instance to copy.</param>
        public ImageDatabase(ImageDatabase source)
            : base(source)
        {
        }

        /// <summary>
        /// Initializes a new instance of the ImageDatabase class.
        /// </summary>
        /// <param name="info">The serialization info object.</param>
        /// <param name="context">The streaming context object.</param>
        protected ImageDatabase(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        #endregion Constructors

        #region IBaseSortedDictionary Members

        /// <summary>
        /// Creates a copy of this instance.
        /// </summary>
        /// <returns>A copy of this instance.</returns>
        public override object Clone()
        {
            return new ImageDatabase(this);
        }

        #endregion IBaseSortedDictionary Members

        #region ISerializable Members

        /// <summary>
        /// Fills the serialization info data instance with the appropriate data.
        /// </summary>
        /// <param name="info">The serialization info data instance.</param>
        /// <param name="context">The streaming context.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            DataVersion = DataUpdateVersion20;
            base.GetObjectData(info, context);
        }

        #endregion ISerializable Members

        #region IDeserializationCallback Members

        /// <summary>
        /// Called on as last method after a de-serialization process.
        /// If Version of loaded data is less than DataUpdateVersion20, the keys are
        /// updated to lowercase items.
        /// </summary>
        /// <param name="sender"> The source of the deserialization event.</param>
        public void OnDeserialization(object sender)
        {
            if (DataVersion < DataUpdateVersion20)
            {
                ImageDatabase tempDatabase = new ImageDatabase(this);
                Clear();

                foreach (System.Collections.Generic.KeyValuePair<string, ImageData> entry in tempDatabase)
                {
                    try
                    {
                        string key = entry.Key.ToLower();
                        Add(key, entry.Value);
                    }
                    catch (Exception e)
                    {
                        Logging.Log(this, "OnDeserialization", e, LoggingType.ExceptionCaught);
                    }
                }
            }
        }

        #endregion IDeserializationCallback Members

        #region Methods

        /// <summary>
        /// Indicates whether the image database contains any image entry with a given name guid.
        /// </summary>
        /// <param name="nameGuid">The name guid for which to check.</param>
        /// <returns>True if an ImageData with a matching name guid was found, false otherwise.</returns>
        public bool ContainsImageNameGuid(Guid nameGuid)
        {
            foreach (System.Collections.Generic.KeyValuePair<string, ImageData> entry in this)
            {
                if (entry.Value.NameGuid == nameGuid)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Cleans the image database. Removes the dictionary entries of all image
        /// name GUIDs and clears the database.
        /// </summary>
        public void CleanUp()
        {
            foreach (System.Collections.Generic.KeyValuePair<string, ImageData> entry in this)
            {
                Globalization.Dictionary.RemoveEntries(entry.Value.NameGuid);
            }

            Clear();
        }

        #endregion Methods
    }
}
