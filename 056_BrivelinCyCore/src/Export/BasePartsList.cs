using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// The base of a parts list kept in <see cref="PartsListProperties"/>: subclasses hold the
	/// items of their kind of object, copy them and write them with the properties.
	/// </summary>
	[Serializable]
	public abstract class BasePartsList : ISerializable, ICloneable
	{
		private BaseList<PartsListItem> itemList = new BaseList<PartsListItem>();
		private string name;
		private string id;

		protected BasePartsList()
		{
		}

		protected BasePartsList(BasePartsList source)
		{
			foreach (PartsListItem item in source.itemList)
			{
				this.itemList.Add((PartsListItem)item.Clone());
			}
			this.name = source.name;
			this.id = source.id;
		}

		protected BasePartsList(SerializationInfo info, StreamingContext context)
		{
			this.itemList = (BaseList<PartsListItem>)info.GetValue("ItemList", typeof(BaseList<PartsListItem>));
			this.name = info.GetString("Name");
			this.id = info.GetString("ID");
		}

		/// <summary>
		/// The positions of the list.
		/// </summary>
		public BaseList<PartsListItem> ItemList
		{
			get { return this.itemList; }
		}

		/// <summary>
		/// The name the list is shown under (e.g. the name of its object).
		/// </summary>
		public string Name
		{
			get { return this.name; }
			set { this.name = value; }
		}

		/// <summary>
		/// The id of the object the list belongs to, as text.
		/// </summary>
		public string ID
		{
			get { return this.id; }
			set { this.id = value; }
		}

		/// <summary>
		/// The total of the prices of all positions.
		/// </summary>
		public decimal Sum
		{
			get
			{
				decimal sum = 0m;
				foreach (PartsListItem item in this.itemList)
				{
					sum += (decimal)item.Price;
				}
				return sum;
			}
		}

		/// <summary>
		/// Adds a copy of the item as a position; an item of an article number the list already
		/// holds adds its amounts to that position instead.
		/// </summary>
		public void InsertPartsListData(PartsListItem item)
		{
			PartsListItem found = this.itemList.Find(a => a.ArticleNumber == item.ArticleNumber);
			if (found == null)
			{
				this.itemList.Add((PartsListItem)item.Clone());
			}
			else
			{
				found.AmountNet += item.AmountNet;
				found.Amount += item.Amount;
			}
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("ItemList", this.itemList, typeof(BaseList<PartsListItem>));
			info.AddValue("Name", this.name);
			info.AddValue("ID", this.id);
		}

		public abstract void CopyValuesTo(BasePartsList destination);

		public abstract object Clone();
	}
}
