using System;
using System.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath;

namespace Torvolio.CyVisu.Collections {
    /// <summary>Provides methods to read, but not change, a collection.</summary>
    public interface IColoredLine3Collection {
        /// <summary>
        /// Number of elements the collection holds.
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
        void CopyTo(ColoredLine3[] array, int arrayIndex);

        /// <summary>
        ///        Returns an enumerator that can iterate through a collection.
        /// </summary>
        /// <returns>An <see cref="IColoredLine3Enumerator"/> that can be used to iterate 
        ///        through the collection.</returns>
        IColoredLine3Enumerator GetEnumerator();
    } // interface IColoredLine3Collection
    
    /// <summary>Provides methods to read from a collection.</summary>
    /// <seealso cref="IColoredLine3Collection"/>
    public interface IColoredLine3Enumerator {
        /// <summary>Gets the current element in the collection.</summary>
        /// <returns>The current element in the collection.</returns>
        /// <exception cref="T:System.InvalidOperationException">Enumerator is not on a collection element.</exception>
        ColoredLine3 Current { get; }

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
    } // interface IColoredLine3Enumerator
    
    /// <summary>Represents a strongly typed list of ColoredLine3 elements that can be accessed by index.</summary>
    /// <seealso cref="IColoredLine3Collection"/>
    public interface IColoredLine3List : IColoredLine3Collection {
        /// <summary>
        /// True when Add, Insert and removals are refused.
        /// </summary>
        bool IsFixedSize { get; }
        
        /// <summary>
        /// True when no member may change the contents.
        /// </summary>
        bool IsReadOnly { get; }

        /// <summary>
        /// Valid indexes run from 0 to Count-1.
        /// </summary>
        ColoredLine3 this[int index] { get; set; }

        /// <summary>
        ///        Adds an object to the end of the collection.
        /// </summary>
        /// <param name="value">The <see cref="ColoredLine3"/> to be added to the end of the collection.</param>
        /// <returns>The collection index of <paramref name="value"/>.</returns>
        int Add(ColoredLine3 value);

        /// <summary>
        ///        Removes all elements from the collection.
        /// </summary>
        void Clear();
        
        /// <summary>
        ///        Determines whether an element is a member of the collection.
        /// </summary>
        /// <param name="value">The <see cref="ColoredLine3"/> to locate in the collection.</param>
        /// <returns><value>true</value> if value is found in the collection; 
        ///        otherwise <value>false</value>.</returns>
        bool Contains(ColoredLine3 value);
        
        /// <summary>
        ///        Searches for the specified element and returns the zero-based index of the 
        ///        first occurrence within the collection.
        /// </summary>
        /// <param name="value">The <see cref="ColoredLine3"/> to locate in the collection.</param>
        /// <returns>The zero-based index of the first occurrence of <paramref name="value"/> 
        ///        within the collection, if found; otherwise, –1.</returns>
        int IndexOf(ColoredLine3 value);
        
        /// <summary>
        ///        Inserts an element into the collection at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which <paramref name="value"/> 
        ///        should be inserted.</param>
        /// <param name="value">The <see cref="ColoredLine3"/> to insert.</param>
        /// <exception cref="T:System.ArgumentOutOfRangeException">
        ///        <paramref name="index"/> is less than zero.
        ///        <para>-or-</para>
        ///        <paramref name="index"/> is greater than <see cref="P:System.Collections.CollectionBase.Count">Count</see>.
        ///        </exception>
        void Insert(int index, ColoredLine3 value);
        
        /// <summary>
        ///        Removes the first occurrence of a specific object from the collection.
        /// </summary>
        /// <param name="value">The <see cref="ColoredLine3"/> to remove from the collection.</param>
        void Remove(ColoredLine3 value);
        
        /// <summary>
        ///        Removes the element at the specified index of the collection.
        /// </summary>
        /// <param name="index">The zero-based index of the element to remove.</param>
        /// <exception cref="T:System.ArgumentOutOfRangeException">
        ///        <paramref name="index"/> is less than zero.
        ///        <para>-or-</para>
        ///        <para><paramref name="index"/> is equal to or greater than 
        ///        <see cref="P:System.Collections.CollectionBase.Count">Count</see>.</para>
        ///        </exception>
        void RemoveAt(int index);
    } // interface IColoredLine3List
} // namespace Torvolio.CyVisu.Collections
