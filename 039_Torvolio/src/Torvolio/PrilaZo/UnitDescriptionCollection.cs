using System;
using System.Collections;
using System.Collections.Generic;

namespace Torvolio.PrilaZo {
	/// <summary>
	/// The descriptions of a <see cref="Unit"/>: found by position (int) or by ID (byte); both
	/// give null when there is none.
	/// </summary>
	public class UnitDescriptionCollection : IEnumerable<UnitDescription>, ICloneable {
		public int Count {
			get { return items.Count; }
		}

		/// <summary>Gets the description at the position passed, or null.</summary>
		public UnitDescription this[int index] {
			get { return (index >= 0 && index < items.Count) ? items[index] : null; }
		}

		/// <summary>Gets the description with the ID passed, or null.</summary>
		public UnitDescription this[byte id] {
			get { return items.Find(item => item.ID == id); }
		}

		/// <summary>Gets the description with the localized name passed (as a unit menu shows it), or null.</summary>
		public UnitDescription this[string localizedName] {
			get { return items.Find(item => item.LocalizedName == localizedName); }
		}

		public void Add(UnitDescription description) {
			items.Add(description);
		}

		public void Clear() {
			items.Clear();
		}

		/// <summary>Returns a collection of copies of the descriptions.</summary>
		public object Clone() {
			UnitDescriptionCollection clone = new UnitDescriptionCollection();
			foreach (UnitDescription description in items) {
				clone.items.Add(new UnitDescription(description));
			}
			return clone;
		}

		public IEnumerator<UnitDescription> GetEnumerator() {
			return items.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator() {
			return items.GetEnumerator();
		}

		private readonly List<UnitDescription> items = new List<UnitDescription>();
	}
}
