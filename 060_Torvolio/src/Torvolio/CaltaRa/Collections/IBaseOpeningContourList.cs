/*
 * Indexed, mutable list of BaseOpeningContour items that adds the non-generic IList members to the
 * collection contract, typed to BaseOpeningContour. Add returns an int, and Insert, Remove and
 * RemoveAt change the list by position or by value. IsFixedSize and IsReadOnly are exposed for
 * callers to check.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseOpeningContourList : IBaseOpeningContourCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.BaseOpeningContour this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.BaseOpeningContour value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.BaseOpeningContour value);

		int IndexOf(Torvolio.CaltaRa.Elements.BaseOpeningContour value);

		void Insert(int index, Torvolio.CaltaRa.Elements.BaseOpeningContour value);

		void Remove(Torvolio.CaltaRa.Elements.BaseOpeningContour value);

		void RemoveAt(int index);
	}
}
