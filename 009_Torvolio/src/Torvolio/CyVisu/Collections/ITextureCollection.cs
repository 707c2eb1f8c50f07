using System;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath;

namespace Torvolio.CyVisu.Collections {
    /// <summary>Provides methods to read, but not change, a collection.</summary>
    public interface ITextureCollection {
        /// <summary>
        /// Number of textures the collection holds.
        /// </summary>
        int Count { get; }
        
        /// <summary>
        /// Tells callers whether access is already synchronised; if not, they lock SyncRoot.
        /// </summary>
        bool IsSynchronized { get; }
        
        /// <summary>
        /// The object to lock when several threads share the collection.
        /// </summary>
        object SyncRoot { get; }

        /// <summary>Copies the contents of a collection to a one-dimensional array.</summary>
        /// <param name="array">The destination array.</param>
        /// <param name="arrayIndex">The zero-based index within <paramref name="array"/> at which 
        ///        copying begins.</param>
        /// <remarks>
        ///        The destination array must be one-dimensional, compatible with the runtime type of the
        ///        collection's elements, and large enough, starting at <paramref name="arrayIndex"/>, to
        ///        hold all elements in the collection.
        /// </remarks>
        /// <exception cref="ArgumentException">
        ///        <para><paramref name="array"/> is multidimensional.</para>
        ///        <para>-or-</para>
        ///        <para><paramref name="arrayIndex"/> is equal to or greater than the length of 
        ///        <paramref name="array"/>.</para>
        ///        <para>-or-</para>
        ///        <para>The number of elements in the collection is greater than the available space from 
        ///        <paramref name="arrayIndex"/> to the end of the destination <paramref name="array"/>.</para>
        /// </exception>
        /// <exception cref="ArgumentNullException"><paramref name="array"/> is a null reference.</exception>
        /// <exception cref="ArgumentOutOfRangeException">
        ///        <paramref name="arrayIndex"/> is negative.
        /// </exception>
        void CopyTo(ITexture[] array, int arrayIndex);

        /// <summary>
        ///        Returns an enumerator that can iterate through a collection.
        /// </summary>
        /// <returns>An <see cref="ITextureEnumerator"/> that can be used to iterate 
        ///        through the collection.</returns>
        ITextureEnumerator GetEnumerator();
    } // interface ITextureCollection
    
    /// <summary>Provides methods to read from a collection.</summary>
    /// <seealso cref="ITextureCollection"/>
    public interface ITextureEnumerator {
        /// <summary>Gets the current element in the collection.</summary>
        /// <returns>The current element in the collection.</returns>
        /// <exception cref="T:System.InvalidOperationException">Enumerator is not on a collection element.</exception>
        ITexture Current { get; }

        /// <summary>Advances the enumerator to the next element of the collection.</summary>
        /// <returns>
        /// <value>true</value> if the enumerator was successfully advanced to the next element; 
        /// <value>false</value> if the enumerator has passed the end of the collection.
        /// </returns>
        /// <exception cref="T:System.InvalidOperationException">
        ///        Enumerator invalidated by modification to collection.
        /// </exception>
        bool MoveNext();
        
        /// <summary>Sets the enumerator to its initial position, which is before the first element in the collection.</summary>
        void Reset();
    } // interface ITextureEnumerator
} // namespace Torvolio.CyVisu.Collections
