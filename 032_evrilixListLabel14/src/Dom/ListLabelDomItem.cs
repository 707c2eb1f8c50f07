using System;
using System.CodeDom;
using System.Collections;
using System.Reflection;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of one native DOM object: its properties (strings), its named sub-objects and its
	/// list of children. Every read goes to the engine through the component's core; the wrapper
	/// holds only the handle. A handle of 0 means no native object.
	/// </summary>
	public class ListLabelDomItem
	{
		protected int domHandle;
		protected ListLabel internalParentComponent;
		private string internalObjectType = string.Empty;

		internal ListLabelDomItem(ListLabel parent, int handle)
		{
			internalParentComponent = parent;
			domHandle = handle;
		}

		/// <summary>
		/// The component whose job holds the native object.
		/// </summary>
		public ListLabel Parent
		{
			get { return internalParentComponent; }
		}

		/// <summary>
		/// Native handle of the object.
		/// </summary>
		public int Handle
		{
			get { return domHandle; }
		}

		/// <summary>
		/// Type the object was created with; collections create copies of the same type.
		/// </summary>
		internal string InternalObjectType
		{
			get { return internalObjectType; }
			set { internalObjectType = value; }
		}

		public string GetProperty(string propertyName)
		{
			return internalParentComponent.Core.LlDomGetProperty(domHandle, propertyName);
		}

		public void SetProperty(string propertyName, string propertyValue)
		{
			internalParentComponent.Core.LlDomSetProperty(domHandle, propertyName, propertyValue);
		}

		public bool PropertyExists(string propertyName)
		{
			return internalParentComponent.Core.PropertyExists(domHandle, propertyName);
		}

		/// <summary>
		/// The named sub-object (Font, Frame, Objects...).
		/// </summary>
		public ListLabelDomItem GetObject(string objectName)
		{
			return new ListLabelDomItem(internalParentComponent, internalParentComponent.Core.LlDomGetObject(domHandle, objectName));
		}

		/// <summary>
		/// Number of children in the object's list.
		/// </summary>
		public int ItemCount
		{
			get { return internalParentComponent.Core.LlDomGetSubObjectCount(domHandle); }
		}

		/// <summary>
		/// Child at the given position of the object's list.
		/// </summary>
		public ListLabelDomItem this[int index]
		{
			get { return new ListLabelDomItem(internalParentComponent, internalParentComponent.Core.LlDomGetSubObject(domHandle, index)); }
		}

		/// <summary>
		/// Creates a child of the given type at the position in the object's list.
		/// </summary>
		internal ListLabelDomItem CreateSubobject(int index, string objectType)
		{
			ListLabelDomItem item = new ListLabelDomItem(internalParentComponent, internalParentComponent.Core.LlDomCreateSubObject(domHandle, index, objectType));
			item.InternalObjectType = objectType;
			return item;
		}

		/// <summary>
		/// Copies every readable and writable string property, then the sub-objects and
		/// collections, from an item of the same type.
		/// </summary>
		public virtual void CopyFrom(ListLabelDomItem source)
		{
			if (!ListLabelDomHelper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			foreach (PropertyInfo pi in GetType().GetProperties())
			{
				if (pi.GetIndexParameters().Length > 0)
					continue;
				if (pi.PropertyType == typeof(string) && pi.CanRead && pi.CanWrite)
				{
					string value;
					try { value = (string)pi.GetValue(source, null); }
					catch (TargetInvocationException) { continue; }
					if (value != null)
						pi.SetValue(this, value, null);
				}
				else if (pi.PropertyType.IsSubclassOf(typeof(ListLabelDomItem)) && pi.CanRead)
				{
					ListLabelDomItem target = (ListLabelDomItem)pi.GetValue(this, null);
					ListLabelDomItem from = (ListLabelDomItem)pi.GetValue(source, null);
					if (target != null && from != null && target.GetType() == from.GetType())
						target.CopyFrom(from);
				}
				else if (pi.PropertyType.IsSubclassOf(typeof(ListLabelDomCollectionBase)) && pi.CanRead)
				{
					ListLabelDomCollectionBase target = (ListLabelDomCollectionBase)pi.GetValue(this, null);
					ListLabelDomCollectionBase from = (ListLabelDomCollectionBase)pi.GetValue(source, null);
					if (target != null && from != null)
						target.CopyFrom(from);
				}
			}
		}

		/// <summary>
		/// Writes code that rebuilds this item under the variable or path in prefix: an
		/// assignment per readable and writable property, then the code of the sub-objects and
		/// collections under prefix.PropertyName.
		/// </summary>
		internal virtual void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
		{
			foreach (PropertyInfo pi in GetType().GetProperties())
			{
				if (pi.GetIndexParameters().Length > 0 || pi.DeclaringType == typeof(ListLabelDomItem))
					continue;
				if (pi.PropertyType.IsSubclassOf(typeof(ListLabelDomItem)))
				{
					ListLabelDomItem d = (ListLabelDomItem)pi.GetValue(this, null);
					if (d != null)
						d.GenerateCode(method, prefix + "." + pi.Name, objectNames);
				}
				else if (pi.PropertyType.IsSubclassOf(typeof(ListLabelDomCollectionBase)))
				{
					ListLabelDomCollectionBase c = (ListLabelDomCollectionBase)pi.GetValue(this, null);
					if (c != null)
						c.GenerateCode(method, prefix + "." + pi.Name, ref objectNames);
				}
				else if (pi.CanWrite && pi.CanRead)
				{
					object currentValue;
					try { currentValue = pi.GetValue(this, null); }
					catch (TargetInvocationException)
					{
						if (pi.PropertyType == typeof(string)) continue;
						else throw;
					}
					ListLabelCodeDomHelper.WriteValue(method, pi, currentValue, prefix);
				}
			}
		}
	}
}
