using System;
using System.Collections;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A set of top level object categories (the application's, see Application.Categories, or
	/// a set of its own, e.g. the element types a solid subtraction may cut).
	/// </summary>
	public class Categories : IEnumerable<BaseObjectCategory>
	{
		readonly List<BaseObjectCategory> baseObjectCategories = new List<BaseObjectCategory>();

		/// <summary>
		/// The top level categories in the order they were added.
		/// </summary>
		public List<BaseObjectCategory> BaseObjectCategories
		{
			get { return this.baseObjectCategories; }
		}

		public void AddCategory(BaseObjectCategory category)
		{
			if (category == null)
			{
				throw new BaseArgumentNullException("category");
			}
			if (!this.baseObjectCategories.Contains(category))
			{
				this.baseObjectCategories.Add(category);
			}
		}

		public bool Contains(BaseObjectCategory category)
		{
			return this.baseObjectCategories.Contains(category);
		}

		/// <summary>
		/// The category of that name (top level ones first, then sub categories); when there is
		/// none, create makes a new top level category of that name, else null is returned.
		/// </summary>
		public BaseObjectCategory FindCategoryByName(string name, bool create)
		{
			foreach (BaseObjectCategory category in this.baseObjectCategories)
			{
				if (category.Name == name)
				{
					return category;
				}
			}
			foreach (BaseObjectCategory category in this.baseObjectCategories)
			{
				BaseObjectCategory found = FindByName(category.SubCategories, name);
				if (found != null)
				{
					return found;
				}
			}
			if (!create)
			{
				return null;
			}
			BaseObjectCategory newCategory = new BaseObjectCategory(name);
			this.baseObjectCategories.Add(newCategory);
			return newCategory;
		}

		static BaseObjectCategory FindByName(List<BaseObjectCategory> categories, string name)
		{
			foreach (BaseObjectCategory category in categories)
			{
				if (category.Name == name)
				{
					return category;
				}
				BaseObjectCategory found = FindByName(category.SubCategories, name);
				if (found != null)
				{
					return found;
				}
			}
			return null;
		}

		/// <summary>
		/// The top level category that holds the exact type (in itself or a sub category), null
		/// when none does.
		/// </summary>
		public BaseObjectCategory FindCategoryByType(Type baseObjectType)
		{
			foreach (BaseObjectCategory category in this.baseObjectCategories)
			{
				if (category.ContainsType(baseObjectType))
				{
					return category;
				}
			}
			return null;
		}

		/// <summary>
		/// Adds every type of every category (sub categories too) to the list, each once.
		/// </summary>
		public void FillTypeList(TypeList typeList)
		{
			if (typeList == null)
			{
				throw new BaseArgumentNullException("typeList");
			}
			foreach (BaseObjectCategory category in this.baseObjectCategories)
			{
				FillTypeList(category, typeList);
			}
		}

		static void FillTypeList(BaseObjectCategory category, TypeList typeList)
		{
			foreach (TypeStringPair pair in category.BaseObjectTypes)
			{
				if (!typeList.Contains(pair.Key))
				{
					typeList.Add(pair.Key);
				}
			}
			foreach (BaseObjectCategory sub in category.SubCategories)
			{
				FillTypeList(sub, typeList);
			}
		}

		/// <summary>
		/// A new list of all types of the categories.
		/// </summary>
		public TypeList CreateTypeList()
		{
			TypeList typeList = new TypeList();
			this.FillTypeList(typeList);
			return typeList;
		}

		/// <summary>
		/// A new list with an entry for each type that has sub types, every sub type set
		/// (visible).
		/// </summary>
		public VisibilitySubTypeList CreateSubTypeList()
		{
			VisibilitySubTypeList subTypeList = new VisibilitySubTypeList();
			foreach (BaseObjectCategory category in this.baseObjectCategories)
			{
				FillSubTypeList(category, subTypeList);
			}
			return subTypeList;
		}

		static void FillSubTypeList(BaseObjectCategory category, VisibilitySubTypeList subTypeList)
		{
			foreach (KeyValuePair<Type, string[]> pair in category.BaseObjectSubTypes)
			{
				if (!subTypeList.ContainsSubTypes(pair.Key))
				{
					VisibilitySubType subType = new VisibilitySubType(pair.Key, pair.Value.Length);
					subType.SelectAll();
					subTypeList.Add(subType);
				}
			}
			foreach (BaseObjectCategory sub in category.SubCategories)
			{
				FillSubTypeList(sub, subTypeList);
			}
		}

		public IEnumerator<BaseObjectCategory> GetEnumerator()
		{
			return this.baseObjectCategories.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}
	}
}
