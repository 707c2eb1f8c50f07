using System;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A named group of registered BaseObject types (e.g. construction, roof, labels), with the
	/// localized name of each type, the names of its sub types and optional sub categories. The
	/// visibility and foil transfer dialogs list the types by these categories.
	/// </summary>
	public class BaseObjectCategory
	{
		readonly BaseObjectCategory parent;
		readonly string name;
		readonly bool visible;
		readonly bool selectable;
		readonly bool snapable;
		readonly TypeStringDictionary baseObjectTypes = new TypeStringDictionary();
		readonly Dictionary<Type, string[]> baseObjectSubTypes = new Dictionary<Type, string[]>();
		readonly List<BaseObjectCategory> subCategories = new List<BaseObjectCategory>();

		/// <summary>
		/// A top level category.
		/// </summary>
		public BaseObjectCategory(string name)
			: this(null, name)
		{
		}

		/// <summary>
		/// A category below parent (a top level one when parent is null); a sub category joins
		/// its parent's SubCategories.
		/// </summary>
		public BaseObjectCategory(BaseObjectCategory parent, string name)
			: this(parent, name, true, true, true)
		{
		}

		/// <summary>
		/// A category with the default behaviour of its objects (visible, selectable, snapable).
		/// </summary>
		public BaseObjectCategory(BaseObjectCategory parent, string name, bool visible, bool selectable, bool snapable)
		{
			if (name == null)
			{
				throw new BaseArgumentNullException("name");
			}
			this.parent = parent;
			this.name = name;
			this.visible = visible;
			this.selectable = selectable;
			this.snapable = snapable;
			if (parent != null)
			{
				parent.subCategories.Add(this);
			}
		}

		public BaseObjectCategory Parent
		{
			get { return this.parent; }
		}

		/// <summary>
		/// The localized name of the category.
		/// </summary>
		public string Name
		{
			get { return this.name; }
		}

		public bool Visible
		{
			get { return this.visible; }
		}

		public bool Selectable
		{
			get { return this.selectable; }
		}

		public bool Snapable
		{
			get { return this.snapable; }
		}

		/// <summary>
		/// The registered types of the category with their localized (plural) names.
		/// </summary>
		public TypeStringDictionary BaseObjectTypes
		{
			get { return this.baseObjectTypes; }
		}

		/// <summary>
		/// The localized names of the sub types (parts shown or hidden on their own, e.g. the
		/// cladding of a roof) of a type.
		/// </summary>
		public Dictionary<Type, string[]> BaseObjectSubTypes
		{
			get { return this.baseObjectSubTypes; }
		}

		public List<BaseObjectCategory> SubCategories
		{
			get { return this.subCategories; }
		}

		/// <summary>
		/// True when the type is registered in this category or one of its sub categories.
		/// </summary>
		public bool ContainsType(Type baseObjectType)
		{
			if (this.baseObjectTypes.ContainsKey(baseObjectType))
			{
				return true;
			}
			foreach (BaseObjectCategory sub in this.subCategories)
			{
				if (sub.ContainsType(baseObjectType))
				{
					return true;
				}
			}
			return false;
		}

		public override string ToString()
		{
			return this.name;
		}
	}
}
