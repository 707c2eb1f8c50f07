/*
 * Extends the generic SortedDictionary with a data version number, copy construction, cloning and
 * custom serialization. GetObjectData declares its own virtual method rather than overriding one,
 * and writes the version, the count and each pair under indexed names in key order. The protected
 * constructor rebuilds the dictionary from those names. Any exception while reading is logged
 * along with the serialization data and not rethrown, so a partly filled dictionary can result.
 */
namespace Torvolio.PrilaZo.Collections
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// Sorted dictionary base class with data versioning, cloning and serialization support.
    /// </summary>
    [Serializable]
    public class BaseSortedDictionary<TKey,TValue> : SortedDictionary<TKey,TValue>, ICloneable, ISerializable 
    {
        #region Declarations --------------------------------

        private const string KeyFormat = "bsdk{0}";
        private const string ValueFormat = "bsdv{0}";

        int _dataVersion = 0;

        #endregion


        #region Constructors --------------------------------

        public BaseSortedDictionary()
            : base()
        {
            _dataVersion = 0;
        }

        /// <summary>
        /// The copy re-adds each pair and keeps the value references. It sorts with the default
        /// comparer for TKey rather than the source's comparer.
        /// </summary>
        public BaseSortedDictionary(BaseSortedDictionary<TKey,TValue> source)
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

        protected BaseSortedDictionary(SerializationInfo info, StreamingContext context)
        {
            try
            {
                this._dataVersion = info.GetInt32("dataVersion");
                int count = info.GetInt32("count");
                Type keyType = typeof(TKey);
                Type valueType = typeof(TValue);
                for (int i = 0; i < count; i++)
                {
                    // Each pair is re-added with Add, so a repeated key throws and ends the loop
                    // inside the catch below, keeping the pairs read so far.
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

        /// <summary>
        /// Clone builds a BaseSortedDictionary through the copy constructor, so a subclass gets a
        /// base-typed copy unless it overrides this method.
        /// </summary>
        public virtual object Clone()
        {
            return new BaseSortedDictionary<TKey,TValue>(this);
        }

        #endregion

        #region Serialization

        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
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

        protected int DataVersion { get { return this._dataVersion; } set { this._dataVersion = (value > this._dataVersion) ? value : this._dataVersion; } }

        #endregion
    }
}
