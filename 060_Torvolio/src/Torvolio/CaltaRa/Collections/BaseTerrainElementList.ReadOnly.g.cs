using Torvolio.CaltaRa.Elements.Terrain;

namespace Torvolio.CaltaRa.Collections
{
    partial class BaseTerrainElementList
    {
        private sealed class ReadOnlyBaseTerrainElementList : BaseTerrainElementList
        {
            public ReadOnlyBaseTerrainElementList(Data data)
                : base(data)
            {
            }

            public override int Capacity
            {
                get
                {
                    return base.Capacity;
                }
                set
                {
                    throw new System.NotSupportedException("Read-only collections cannot be modified.");
                }
            }

            public override bool IsFixedSize
            {
                get
                {
                    return true;
                }
            }

            public override bool IsReadOnly
            {
                get
                {
                    return true;
                }
            }

            public override bool IsUnique
            {
                get
                {
                    return base.IsUnique;
                }
                set
                {
                    throw new System.NotSupportedException("Read-only collections cannot be modified.");
                }
            }

            public override BaseTerrainElement this[int index]
            {
                get
                {
                    return base [index];
                }
                set
                {
                    throw new System.NotSupportedException("Read-only collections cannot be modified.");
                }
            }

            public override int Add(BaseTerrainElement value)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(BaseTerrainElementList collection)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(BaseTerrainElement[] array)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Clear()
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override object Clone()
            {
                return new ReadOnlyBaseTerrainElementList(((BaseTerrainElementList) base.Clone())._data);
            }

            public override void Insert(int index, BaseTerrainElement value)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void RemoveAt(int index)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void RemoveRange(int index, int count)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Reverse()
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Reverse(int index, int count)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Sort()
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Sort(System.Collections.IComparer comparer)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Sort(int index, int count, System.Collections.IComparer comparer)
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void TrimToSize()
            {
                throw new System.NotSupportedException("Read-only collections cannot be modified.");
            }
        }
    }
}
