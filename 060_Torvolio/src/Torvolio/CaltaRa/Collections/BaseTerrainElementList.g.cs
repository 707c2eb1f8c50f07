using System;
using System.Collections;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Collections
{
    [Serializable]
    public partial class BaseTerrainElementList : IBaseTerrainElementList, IList
    {
        [NineRays.Obfuscator.NotObfuscateAttribute]
        private readonly Data _data;

        private BaseTerrainElementList(Data b)
        {
            _data = b;
        }

        public BaseTerrainElementList()
        {
            _data = new Data ();
            _data.Items = new BaseTerrainElement[Data.DefaultCapacity];
        }

        public BaseTerrainElementList(int capacity)
        {
            if (capacity < 0)
            {
                throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
            }

            _data = new Data ();
            _data.Items = new BaseTerrainElement[capacity];
        }

        public BaseTerrainElementList(BaseTerrainElementList collection)
        {
            if (collection == null)
            {
                throw new BaseArgumentNullException("collection");
            }

            _data = new Data ();
            _data.Items = new BaseTerrainElement[collection.Count];
            AddRangeCore(collection._data.Items, collection.Count);
        }

        public BaseTerrainElementList(BaseTerrainElement[] array)
        {
            if (array == null)
            {
                throw new BaseArgumentNullException("array");
            }

            _data = new Data ();
            _data.Items = new BaseTerrainElement[array.Length];
            AddRangeCore(array, array.Length);
        }

        public virtual int Capacity
        {
            get
            {
                return _data.Items.Length;
            }
            set
            {
                if (value < _data.Count)
                {
                    throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
                }

                _data.SetCapacity(value);
            }
        }

        public int Count
        {
            get
            {
                return _data.Count;
            }
        }

        public virtual bool IsFixedSize
        {
            get
            {
                return false;
            }
        }

        public virtual bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        public bool IsSynchronized
        {
            get
            {
                return false;
            }
        }

        public virtual bool IsUnique
        {
            get
            {
                return _data.IsUnique;
            }
            set
            {
                if (value == _data.IsUnique)
                {
                    return;
                }

                if (value)
                {
                    EnsureUniqueCore();
                }

                _data.IsUnique = value;
            }
        }

        public virtual BaseTerrainElement this[int index]
        {
            get
            {
                if (index < 0)
                {
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
                }

                if (index >= _data.Count)
                {
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
                }

                return _data.Items [index];
            }
            set
            {
                if (index < 0)
                {
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
                }

                if (index >= _data.Count)
                {
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
                }

                if (_data.IsUnique)
                {
                    EnsureUniqueCore(value, index);
                }

                _data.Items [index] = value;
            }
        }

        object IList.this[int index]
        {
            get
            {
                return this [index];
            }
            set
            {
                this [index] = (BaseTerrainElement)value;
            }
        }

        public object SyncRoot
        {
            get
            {
                return _data;
            }
        }

        [Serializable]
        [NineRays.Obfuscator.NotObfuscateAttribute]
        private sealed class Data
        {
            [NineRays.Obfuscator.NotObfuscateAttribute]
            public const int DefaultCapacity = 16;

            [NineRays.Obfuscator.NotObfuscateAttribute]
            public BaseTerrainElement[] Items;

            [NineRays.Obfuscator.NotObfuscateAttribute]
            public int Count;

            [NineRays.Obfuscator.NotObfuscateAttribute]
            public bool IsUnique;

            public void CheckTargetArray(Array array, int arrayIndex)
            {
                if (array == null)
                {
                    throw new BaseArgumentNullException("array");
                }

                if (array.Rank > 1)
                {
                    throw new ArgumentException("Argument cannot be multidimensional.", "array");
                }

                if (arrayIndex == 0 && Count == 0)
                {
                    return;
                }

                if (arrayIndex < 0)
                {
                    throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
                }

                if (arrayIndex >= array.Length)
                {
                    throw new ArgumentException("Argument must be less than array length.", "arrayIndex");
                }

                if (Count > array.Length - arrayIndex)
                {
                    throw new ArgumentException("Argument section must be large enough for collection.", "array");
                }
            }

            public void EnsureCapacity(int minimum)
            {
                var capacity = Items.Length == 0 ? DefaultCapacity : Items.Length * 2;
                if (capacity < minimum)
                {
                    capacity = minimum;
                }

                SetCapacity(capacity);
            }

            public void SetCapacity(int capacity)
            {
                if (capacity == Items.Length)
                {
                    return;
                }

                if (capacity == 0)
                {
                    Items = new BaseTerrainElement[DefaultCapacity];
                }
                else
                {
                    var items = new BaseTerrainElement[capacity];
                    Array.Copy(Items, items, Count);
                    Items = items;
                }
            }
        }
    }
}
