/*
 * A non-generic enumerator over a WallSideArray that always walks exactly four entries, indices 0
 * to 3. It starts before the first entry. MoveNext advances the index and reports whether it is
 * still within 0 to 3, and Current throws outside that range.
 */
using System;
using System.Collections;

using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public class WallSideArrayEnumerator : IEnumerator
    {
        private readonly WallSideArray enumeratedWallSideArray;
        /// <summary>
        /// -1 means positioned before the first entry.
        /// </summary>
        private Int32 currentIndex = -1;


        public WallSideArrayEnumerator(WallSideArray enumeratedArray)
        {
            this.enumeratedWallSideArray = enumeratedArray;
        }

        public Object Current {
            get {
                if(currentIndex < 0) {
                    throw new InvalidOperationException("The enumerator " +
                        "is positioned before the first element. " +
                        "Use 'MoveNext' before calling 'Current'.");
                } else if(currentIndex > 3) {
                    throw new InvalidOperationException("The enumerator is " +
                        "positioned after the last element.");
                } else {
                    return enumeratedWallSideArray[currentIndex];
                }
            }
        }


        public bool MoveNext()
        {
            // The index keeps growing on later calls: the fourth call reaches 3 and returns true,
            // the fifth reaches 4 and returns false, and further calls stay false.
            currentIndex++;
            if(currentIndex > 3) {
                return false;
            } else {
                return true;
            }
        }


        public void Reset()
        {
            // After Reset, MoveNext must be called again before Current can be read.
            currentIndex = -1;
        }
    }
}
