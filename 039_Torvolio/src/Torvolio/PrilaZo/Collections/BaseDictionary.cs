/*
 * Extends the generic Dictionary with a data version number, copy construction, cloning and custom
 * serialization. GetObjectData writes the version, the entry count and each pair under indexed
 * names. The protected deserialization constructor reads the same names back in order, so both
 * sides must agree on the key formats. A failure while reading is logged together with the
 * serialization data and swallowed, which leaves whatever entries were added before it.
 */
namespace Torvolio.PrilaZo.Collections
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// Dictionary base class with data versioning, cloning and serialization support.
    /// </summary>
    [Serializable]
    public class BaseDictionary<TKey, TValue> : Dictionary<TKey,TValue>, ICloneable, ISerializable 
    {
        #region Declarations --------------------------------

        /// <summary>
        /// With two entries the stored names are count=2, bdk0, bdv0, bdk1 and bdv1, and a key and
        /// its value share an index.
        /// </summary>
        private const string KeyFormat = "bdk{0}";
        private const string ValueFormat = "bdv{0}";

        int _dataVersion = 0;

        #endregion


        #region Constructors --------------------------------

        public BaseDictionary()
            : base()
        {
            _dataVersion = 0;
        }

        /// <summary>
        /// Copies the version and every pair. Values are added as they are, so reference-type
        /// values are shared with the source, and the new dictionary uses the default key comparer.
        /// </summary>
        public BaseDictionary(BaseDictionary<TKey,TValue> source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            this._dataVersion = source._dataVersion;
            foreach (var item in source)
            {
                this.Add(item.Key, item.Value);
            }
        }

        protected BaseDictionary(SerializationInfo info, StreamingContext context)
        {
            try
            {
                this._dataVersion = info.GetInt32("dataVersion");
                int count = info.GetInt32("count");
                Type keyType = typeof(TKey);
                Type valueType = typeof(TValue);
                for (int i = 0; i < count; i++)
                {
                    this.Add((TKey)info.GetValue(string.Format(KeyFormat, i), keyType), (TValue)info.GetValue(string.Format(ValueFormat, i), valueType));
                }
            }
            catch (System.Exception e)
            {
                Logging.Log(this, "Deserialization constructor.", e, LoggingType.ExceptionCaught);
                Logging.LogSerilizationData(this, info, context);
            }
        }


        #endregion


        #region ICloneable Members

        public virtual object Clone()
        {
            return new BaseDictionary<TKey,TValue>(this);
        }

        #endregion

        #region Serialization

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("dataVersion", _dataVersion);
            info.AddValue("count", this.Count);
            int index = 0;
            foreach (var item in this)
            {
                info.AddValue(string.Format(KeyFormat, index), item.Key);
                info.AddValue(string.Format(ValueFormat, index), item.Value);
                index ++;
            }
        }

        #endregion // Serialization

        #region Properties --------------------------------

        /// <summary>
        /// The setter only raises the version: at 5, setting 3 leaves 5 and setting 7 gives 7.
        /// </summary>
        protected int DataVersion { get { return this._dataVersion; } set { this._dataVersion = (value > this._dataVersion) ? value : this._dataVersion; } }

        #endregion
    }
}
