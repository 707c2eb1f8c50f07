namespace Torvolio.PrilaZo.Collections
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// List base class with data versioning, cloning and serialization support.
    /// </summary>
    [Serializable]
    public class BaseList<T> : List<T>, ICloneable, ICopyable<BaseList<T>>, ISerializable
    {
        #region Declarations

        /// <summary>
        /// Serialized key for item i, so item 3 is stored as "bli3". GetObjectData and the
        /// deserialization constructor must use the same format, or stored lists can't be read
        /// back.
        /// </summary>
        private const string ItemKeyFormat = "bli{0}";
        private int _dataVersion = 0;

        #endregion
        

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public BaseList() : base()
        {
            _dataVersion = 0;
        }

        /// <summary>
        /// Introduces the capacity parameter.
        /// </summary>
        /// <param name="capacity"></param>
        public BaseList(int capacity)
        {
            // Checked before Capacity is set, so a negative value raises this library's exception
            // instead of the one from List.
            if (capacity < 0)
            {
                throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
            }
            _dataVersion = 0;
            this.Capacity = capacity;
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source"></param>
        public BaseList(BaseList<T> source) : this((source != null) ? source.Count : 1)
        {
            // The chained call passes capacity 1 when source is null, so construction reaches this
            // check instead of failing on source.Count.
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            // Shallow copy: the items are the same references, and the data version is carried
            // over unchanged.
            _dataVersion = source._dataVersion;
            base.AddRange(source);
        }

        /// <summary>
        /// Serialization constructor
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">streaming context</param>
        protected BaseList(SerializationInfo info, StreamingContext context)
        {
            // On failure, the exception and the serialized data are logged, as the dictionaries do,
            // and the list keeps the items read so far.
            try
            {
                _dataVersion = info.GetInt32("dataVersion");
                int count = info.GetInt32("count");
                Type objType = typeof(T);
                for (int i = 0; i < count; i++)
                {
                    // Items are read in index order 0 to count-1, matching the write order in
                    // GetObjectData, so list order survives a round trip.
                    base.Add((T)info.GetValue(string.Format(ItemKeyFormat, i), objType));
                }
            }
            catch (System.Exception e)
            {
                Logging.Log(this, "Deserialization constructor.", e, LoggingType.ExceptionCaught);
                Logging.LogSerilizationData(this, info, context);
            }
        }

        #endregion


        #region Cloning

        /// <summary>
        /// Only copies references. No fields are duplicated.
        /// </summary>
        /// <returns>Returns a shallow copy of the BaseList.</returns>
        public virtual object Clone()
        {
            return new BaseList<T>(this);
        }

        /// <summary>
        /// Copies the values of this object's fields over to the destination object's fields.
        /// </summary>
        /// <param name="destination">The object whose fields will receive the data.</param>
        public virtual void CopyValuesTo(BaseList<T> destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            // Copying onto itself does nothing.
            if (object.ReferenceEquals(destination, this))
            {
                return;
            }
            destination.CopyValuesFrom(this);
        }


        /// <summary>
        /// Copies the values of the copied object's fields over to this object's fields.
        /// </summary>
        /// <param name="source">The object from which to copy the data.</param>
        public virtual void CopyValuesFrom(BaseList<T> source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            if (object.ReferenceEquals(source, this))
            {
                return;
            }

            // Surplus items are removed first so the destination ends with exactly source.Count
            // items. With 5 here and 3 in the source, the items at indexes 3 and 4 are removed.
            if (this.Count > source.Count)
            {
                this.RemoveRange(source.Count, this.Count - source.Count);
            }

            // Assigned directly, bypassing the DataVersion setter, so the version can go down.
            this._dataVersion = source._dataVersion;

            // If any item throws, earlier positions are already updated and the list is left
            // partly copied.
            for (int i = 0; i < source.Count; i++)
            {
                if (i < this.Count)
                {
                    // An existing item must implement ICopyable<T>. This is checked before the
                    // type comparison, so it throws even when the item would have been replaced by
                    // a clone.
                    ICopyable<T> item = this[i] as ICopyable<T>;
                    if (item == null)
                    {
                        throw new BaseNotSupportedException("The used destination type doesn't implement the ICopyable interface.");
                    }
                    else
                    {
                        // When the runtime types are the same, values are copied into the existing
                        // instance. When they differ, the item is replaced by a clone of the
                        // source item.
                        if (this[i].GetType() == source[i].GetType())
                        {
                            item.CopyValuesFrom(source[i]);
                        }
                        else
                        {
                            ICloneable clonedItem = source[i] as ICloneable;
                            if (clonedItem == null)
                            {
                                throw new BaseNotSupportedException("The used source type doesn't implement the ICloneable interface.");
                            }
                            else
                            {
                                this[i] = (T)clonedItem.Clone();
                            }
                        }
                    }
                }
                else
                {
                    // Positions past the destination's end receive appended clones of the source
                    // items.
                    ICloneable clonedItem = source[i] as ICloneable;
                    if (clonedItem == null)
                    {
                        throw new BaseNotSupportedException("The used source type doesn't implement the ICloneable interface.");
                    }
                    else
                    {
                        this.Add((T)clonedItem.Clone());
                    }
                }
            }
        }

        /// <summary>
        /// Supports ISerializable. Override GetObjectData and call back to it in the deriving class, if additional data must be serialized.
        /// </summary>
        /// <param name="info">Serialization info container.</param>
        /// <param name="context">Serialization streaming context.</param>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Writes "dataVersion", "count", then one "bli{i}" entry per item. These are exactly
            // the keys the deserialization constructor reads.
            info.AddValue("dataVersion", this._dataVersion);
            int count = this.Count;
            info.AddValue("count", count);
            for (int i = 0; i < count; i++)
            {
                info.AddValue(string.Format(ItemKeyFormat, i), this[i]);
            }
        }

        /// <summary>
        /// Deep copy.
        /// </summary>
        /// <returns>Returns a deep copy of the BaseList.</returns>
        public virtual object Copy()
        {
            // Derived lists override Copy to create their own type, as CheckableTypeList does.
            BaseList<T> deepCopy = new BaseList<T>(this.Count);
            DeepCopyFieldsTo(deepCopy);
            return deepCopy;
        }


        /// <summary>
        /// Specifies whether the specified item is in the BaseList, by testing for referential equality.
        /// </summary>
        /// <param name="item">The item to ensure is in the BaseList</param>
        /// <returns>true if the item is in the BaseList, otherwise false</returns>
        public bool ContainsReference(T item)
        {
            return (IndexOfReference(item) >= 0);
        }

        /// <summary>
        /// The index position of the specified item in the BaseList, or -1 if it's not in the list.
        /// </summary>
        /// <param name="item">The item to look for, by referential equality.</param>
        /// <returns>The index of the item, or -1 if it is not in the BaseList.</returns>
        public int IndexOfReference(T item)
        {
            for (int index = 0; index < this.Count; index++)
            {
                // Compares by reference, not Equals, so a distinct but equal instance is not
                // found.
                if (object.ReferenceEquals(this[index], item))
                {
                    return index;
                }
            }
            return -1;            
        }


        /// <summary>
        /// Copies fields values to passed object.
        /// </summary>
        /// <param name="deepCopy">Object whose field values are to be filled with a deep copy.</param>
        protected virtual void DeepCopyFieldsTo(BaseList<T> deepCopy)
        {
            // Throws on the first item that isn't ICloneable, leaving deepCopy partly filled.
            deepCopy._dataVersion = this._dataVersion;
            foreach (T value in this)
            {
                ICloneable clonedItem = value as ICloneable;
                if (clonedItem == null)
                {
                    throw new BaseNotSupportedException("The used type doesn't implement the ICloneable interface.");
                }
                else
                {
                    deepCopy.Add((T)clonedItem.Clone());
                }
            }
        }
        
        #endregion

        #region Properties

        /// <summary>
        /// The setter only raises the version. At 5, setting 3 keeps 5 and setting 8 gives 8.
        /// </summary>
        protected int DataVersion { get { return this._dataVersion; } set { this._dataVersion = (value > this._dataVersion) ? value : this._dataVersion; } }

        #endregion
    }
}
