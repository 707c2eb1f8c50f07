using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Enumerates the elements of a <see cref="BasePropertiesCollList"/>.
	/// </summary>
	public interface IBasePropertiesEnumerator : IEnumerator
	{
		new BaseProperties Current { get; }
	}

	/// <summary>
	/// A typed list of <see cref="BaseProperties"/> elements. With <see cref="IsUnique"/> set, an element is held only once.
	/// </summary>
	[Serializable]
	public class BasePropertiesCollList : IList, ICollection, IEnumerable, ICloneable, ISerializable
	{
		private BaseProperties[] items;
		private int count;
		private bool isUnique;
		private bool isReadOnly;
		[NonSerialized]
		private int version;
		[NonSerialized]
		private object tag;
		[NonSerialized]
		private object parent;
		[System.Runtime.Serialization.OptionalField]
		private ArrayList propertiesBlackBox;

		public BasePropertiesCollList() : this(16) { }

		public BasePropertiesCollList(int capacity)
		{
			this.items = new BaseProperties[capacity < 1 ? 1 : capacity];
		}

		public BasePropertiesCollList(BasePropertiesCollList collection) : this(collection != null ? collection.Count : 16)
		{
			if (collection != null)
			{
				this.isUnique = collection.isUnique;
				this.AddRange(collection);
			}
		}

		/// <summary>
		/// A list with the elements of the collection (none when it is null) and room for at least
		/// capacity elements.
		/// </summary>
		public BasePropertiesCollList(BasePropertiesCollList collection, int capacity) : this(Math.Max(capacity, collection != null ? collection.Count : 0))
		{
			if (collection != null)
			{
				this.isUnique = collection.isUnique;
				this.AddRange(collection);
			}
		}

		public BasePropertiesCollList(BaseProperties[] array) : this(array != null ? array.Length : 16)
		{
			if (array != null)
			{
				this.AddRange(array);
			}
		}

		public virtual int Capacity
		{
			get { return this.items.Length; }
			set
			{
				if (value < this.count) throw new ArgumentOutOfRangeException("Capacity");
				BaseProperties[] newItems = new BaseProperties[value < 1 ? 1 : value];
				Array.Copy(this.items, newItems, this.count);
				this.items = newItems;
			}
		}

		public int Count { get { return this.count; } }

		/// <summary>
		/// Free data a caller keeps with the list (not serialized).
		/// </summary>
		public object Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}

		/// <summary>
		/// The raw data (byte arrays) of properties this program does not know, which the diagnostics
		/// plug-in's doc browser lists and clears; null when there are none (no loader fills it yet).
		/// </summary>
		public ArrayList PropertiesBlackBox
		{
			get { return this.propertiesBlackBox; }
		}

		/// <summary>
		/// The object the properties belong to (a base object's own list): its elements, and each
		/// element added or set while it is set, get it as their Parent.
		/// </summary>
		public object Parent
		{
			get { return this.parent; }
			set
			{
				this.parent = value;
				for (int i = 0; value != null && i < this.count; i++)
				{
					if (this.items[i] != null) this.items[i].Parent = value;
				}
			}
		}

		public virtual bool IsFixedSize { get { return this.isReadOnly; } }

		public virtual bool IsReadOnly { get { return this.isReadOnly; } }

		public bool IsSynchronized { get { return false; } }

		public object SyncRoot { get { return this; } }

		/// <summary>
		/// With true, adding an element that the list already holds throws <see cref="NotSupportedException"/>.
		/// </summary>
		public virtual bool IsUnique
		{
			get { return this.isUnique; }
			set
			{
				if (value && !this.isUnique)
				{
					for (int i = 0; i < this.count; i++)
					{
						if (this.IndexOf(this.items[i]) != i) throw new NotSupportedException("The list holds duplicate elements.");
					}
				}
				this.isUnique = value;
			}
		}

		public virtual BaseProperties this[int index]
		{
			get
			{
				this.CheckIndex(index, this.count);
				return this.items[index];
			}
			set
			{
				this.CheckWritable();
				this.CheckIndex(index, this.count);
				if (this.isUnique && this.IndexOf(value) >= 0 && this.IndexOf(value) != index) throw new NotSupportedException("The list holds this element already.");
				this.items[index] = value;
				if (this.parent != null && value != null) value.Parent = this.parent;
				this.version++;
			}
		}

		public virtual int Add(BaseProperties value)
		{
			this.CheckWritable();
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			this.EnsureCapacity(this.count + 1);
			this.items[this.count] = value;
			if (this.parent != null && value != null) value.Parent = this.parent;
			this.version++;
			return this.count++;
		}

		public virtual void AddRange(BasePropertiesCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			BaseProperties[] values = collection.ToArray();
			foreach (BaseProperties value in values) this.Add(value);
		}

		public virtual void AddRange(BaseProperties[] array)
		{
			if (array == null) throw new ArgumentNullException("array");
			foreach (BaseProperties value in array) this.Add(value);
		}

		public virtual void Clear()
		{
			this.CheckWritable();
			Array.Clear(this.items, 0, this.count);
			this.count = 0;
			this.version++;
		}

		public bool Contains(BaseProperties value) { return this.IndexOf(value) >= 0; }

		public int IndexOf(BaseProperties value)
		{
			for (int i = 0; i < this.count; i++)
			{
				if (object.Equals(this.items[i], value)) return i;
			}
			return -1;
		}

		public virtual void Insert(int index, BaseProperties value)
		{
			this.CheckWritable();
			this.CheckIndex(index, this.count + 1);
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			this.EnsureCapacity(this.count + 1);
			Array.Copy(this.items, index, this.items, index + 1, this.count - index);
			this.items[index] = value;
			if (this.parent != null && value != null) value.Parent = this.parent;
			this.count++;
			this.version++;
		}

		public virtual void Remove(BaseProperties value)
		{
			int index = this.IndexOf(value);
			if (index >= 0) this.RemoveAt(index);
		}

		public virtual void RemoveAt(int index)
		{
			this.CheckWritable();
			this.CheckIndex(index, this.count);
			this.count--;
			Array.Copy(this.items, index + 1, this.items, index, this.count - index);
			this.items[this.count] = default(BaseProperties);
			this.version++;
		}

		public virtual void RemoveRange(int index, int count)
		{
			this.CheckWritable();
			if (index < 0 || count < 0 || index + count > this.count) throw new ArgumentOutOfRangeException("index");
			Array.Copy(this.items, index + count, this.items, index, this.count - index - count);
			Array.Clear(this.items, this.count - count, count);
			this.count -= count;
			this.version++;
		}

		public virtual void Reverse()
		{
			this.CheckWritable();
			Array.Reverse(this.items, 0, this.count);
			this.version++;
		}

		public virtual void Sort(IComparer comparer)
		{
			this.CheckWritable();
			Array.Sort(this.items, 0, this.count, comparer);
			this.version++;
		}

		public virtual void Sort() { this.Sort(null); }

		public BaseProperties[] ToArray()
		{
			BaseProperties[] array = new BaseProperties[this.count];
			Array.Copy(this.items, array, this.count);
			return array;
		}

		public void CopyTo(BaseProperties[] array) { this.CopyTo(array, 0); }

		public void CopyTo(BaseProperties[] array, int arrayIndex) { Array.Copy(this.items, 0, array, arrayIndex, this.count); }

		public virtual void TrimToSize() { this.Capacity = this.count; }

		/// <summary>
		/// A shallow copy: the new list holds the same elements.
		/// </summary>
		public virtual object Clone()
		{
			BasePropertiesCollList clone = (BasePropertiesCollList)this.MemberwiseClone();
			clone.items = (BaseProperties[])this.items.Clone();
			clone.isReadOnly = false;
			return clone;
		}

		/// <summary>
		/// A deep copy: elements that can clone themselves are cloned.
		/// </summary>
		public virtual BasePropertiesCollList Copy()
		{
			BasePropertiesCollList copy = (BasePropertiesCollList)this.Clone();
			for (int i = 0; i < copy.count; i++)
			{
				ICloneable element = (object)copy.items[i] as ICloneable;
				if (element != null) copy.items[i] = (BaseProperties)element.Clone();
			}
			return copy;
		}

		/// <summary>
		/// Takes the values of the source's elements: an element of the same type at the same
		/// index keeps its object and gets the values (CopyValuesTo), any other place gets a clone
		/// of the source's element; elements beyond the source's count are removed.
		/// </summary>
		public void CopyValuesFrom(BasePropertiesCollList source)
		{
			if (source == null) throw new BaseArgumentNullException("source");
			if (ReferenceEquals(source, this)) return;
			for (int i = 0; i < source.count; i++)
			{
				BaseProperties sourceProps = source.items[i];
				if (i < this.count && this.items[i] != null && sourceProps != null && this.items[i].GetType() == sourceProps.GetType())
					sourceProps.CopyValuesTo(this.items[i]);
				else if (i < this.count)
					this[i] = sourceProps != null ? (BaseProperties)sourceProps.Clone() : null;
				else
					this.Add(sourceProps != null ? (BaseProperties)sourceProps.Clone() : null);
			}
			while (this.count > source.count)
				this.RemoveAt(this.count - 1);
		}

		public static BasePropertiesCollList ReadOnly(BasePropertiesCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			BasePropertiesCollList readOnly = (BasePropertiesCollList)collection.Clone();
			readOnly.isReadOnly = true;
			return readOnly;
		}

		/// <summary>
		/// The first properties object of exactly the given type; null when there is none.
		/// </summary>
		public BaseProperties GetTypedObject(Type propertiesType)
		{
			return this.GetTypedObject(propertiesType, false);
		}

		/// <summary>
		/// The first properties object of the given type (with includeDerived also of a type derived
		/// from it); null when there is none.
		/// </summary>
		public BaseProperties GetTypedObject(Type propertiesType, bool includeDerived)
		{
			for (int i = 0; i < this.count; i++)
			{
				BaseProperties props = this.items[i];
				if (props != null && (props.GetType() == propertiesType || (includeDerived && propertiesType.IsInstanceOfType(props))))
				{
					return props;
				}
			}
			return null;
		}

		/// <summary>
		/// Shows the properties dialog with a page for each properties object.
		/// </summary>
		public DialogResult ShowDialog(IWin32Window owner)
		{
			// A plain page dialog has no page container: the list or tree dialog that the first properties prefer
			// shows the pages, as for a dialog object.
			using (CyPageDialog dialog = this.count > 0 && this.items[0] != null && (this.items[0].PreferedPageDialog == PageDialogType.TreeDialog || this.items[0].PreferedPageDialog == PageDialogType.eNavigationPane || this.items[0].PreferedPageDialog == PageDialogType.Preview2D3D)
				? (CyPageDialog)new CyTreeDialog() : new CyListDialog())
			{
				return dialog.ShowDialog(owner, (IList)this);
			}
		}

		public IBasePropertiesEnumerator GetEnumerator() { return new Enumerator(this); }

		/// <summary>
		/// Reads a written list. Its elements are entries of their own, so a loaded owner's constructor runs
		/// once they are read and finds them (an owner adds a default element when it finds none).
		/// </summary>
		protected BasePropertiesCollList(SerializationInfo info, StreamingContext context) : this(info.GetInt32("count"))
		{
			foreach (SerializationEntry entry in info)
			{
				// a list written by its fields (before its elements were entries of their own) holds them in its array
				if (entry.Name == "items") { this.items = (BaseProperties[])entry.Value; this.count = info.GetInt32("count"); }
				else if (entry.Name.StartsWith("item")) this.Add((BaseProperties)entry.Value);
			}
			this.isUnique = info.GetBoolean("isUnique");
			this.isReadOnly = info.GetBoolean("isReadOnly");
			this.propertiesBlackBox = (ArrayList)info.GetValue("propertiesBlackBox", typeof(ArrayList));
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("count", this.count);
			for (int i = 0; i < this.count; i++) info.AddValue("item" + i, this.items[i]);
			info.AddValue("isUnique", this.isUnique);
			info.AddValue("isReadOnly", this.isReadOnly);
			info.AddValue("propertiesBlackBox", this.propertiesBlackBox);
		}

		private void EnsureCapacity(int minimum)
		{
			if (minimum > this.items.Length) this.Capacity = Math.Max(minimum, this.items.Length * 2);
		}

		private void CheckIndex(int index, int upper)
		{
			if (index < 0 || index >= upper) throw new ArgumentOutOfRangeException("index");
		}

		private void CheckWritable()
		{
			if (this.isReadOnly) throw new NotSupportedException("The list is read-only.");
		}

		#region IList members
		object IList.this[int index] { get { return this[index]; } set { this[index] = (BaseProperties)value; } }
		int IList.Add(object value) { return this.Add((BaseProperties)value); }
		bool IList.Contains(object value) { return value is BaseProperties && this.Contains((BaseProperties)value); }
		int IList.IndexOf(object value) { return value is BaseProperties ? this.IndexOf((BaseProperties)value) : -1; }
		void IList.Insert(int index, object value) { this.Insert(index, (BaseProperties)value); }
		void IList.Remove(object value) { if (value is BaseProperties) this.Remove((BaseProperties)value); }
		void ICollection.CopyTo(Array array, int index) { Array.Copy(this.items, 0, array, index, this.count); }
		IEnumerator IEnumerable.GetEnumerator() { return this.GetEnumerator(); }
		#endregion

		private sealed class Enumerator : IBasePropertiesEnumerator
		{
			private readonly BasePropertiesCollList list;
			private readonly int version;
			private int index;

			internal Enumerator(BasePropertiesCollList list)
			{
				this.list = list;
				this.version = list.version;
				this.index = -1;
			}

			public BaseProperties Current
			{
				get
				{
					if (this.index < 0 || this.index >= this.list.count) throw new InvalidOperationException();
					return this.list.items[this.index];
				}
			}

			object IEnumerator.Current { get { return this.Current; } }

			public bool MoveNext()
			{
				if (this.version != this.list.version) throw new InvalidOperationException("The list was changed.");
				return ++this.index < this.list.count;
			}

			public void Reset() { this.index = -1; }
		}
	}
}
