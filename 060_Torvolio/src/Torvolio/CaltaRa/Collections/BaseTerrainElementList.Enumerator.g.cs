using System.Collections;
using System;
using Torvolio.CaltaRa.Elements.Terrain;

namespace Torvolio.CaltaRa.Collections
{
    partial class BaseTerrainElementList
    {
        [Serializable]
        private sealed class Enumerator : IBaseTerrainElementEnumerator, IEnumerator
        {
            private readonly Data _data;
            private int _count;
            private int _currentIndex;

            internal Enumerator(Data b)
            {
                _data = b;
                _count = b.Count;
                _currentIndex = -1;
            }

            public BaseTerrainElement Current
            {
                get
                {
                    if (_currentIndex < 0 || _currentIndex >= _data.Count)
                    {
                        throw new InvalidOperationException("Enumerator is not on a collection element.");
                    }

                    return _data.Items [_currentIndex];
                }
            }

            object IEnumerator.Current
            {
                get
                {
                    return Current;
                }
            }

            public bool MoveNext()
            {
                if (_count != _data.Count)
                {
                    throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
                }

                return ++_currentIndex < _count;
            }

            public void Reset()
            {
                _count = _data.Count;
                _currentIndex = -1;
            }
        }
    }
}
