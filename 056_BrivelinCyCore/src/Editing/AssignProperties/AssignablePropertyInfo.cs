namespace Torvolio.CyCore.Editing.AssignProperties
{
	using System;
	using System.Collections.Generic;
	using System.Reflection;
	using System.Windows.Forms;
	using Torvolio.CyGUI.Base;
	using Torvolio.PrilaZo.Attributes;

	/// <summary>
	/// One node of the tree of properties that can be assigned from one object to others: a
	/// property marked with <see cref="AssignablePropertyAttribute"/>, or a fellow object of the
	/// source, or (<see cref="AssignablePropertyType.CommonList"/>) a group of such nodes. The user
	/// chooses which nodes are assigned (<see cref="Chosen"/>).
	/// </summary>
	public class AssignablePropertyInfo
	{
		private readonly string name;
		private readonly PropertyInfo propertyInfo;
		private readonly AssignablePropertyType propertyType;
		private readonly List<AssignablePropertyInfo> children = new List<AssignablePropertyInfo>();
		private readonly UserControl optionsControl;
		private object fellowObject;
		private int fellowObjectIndex = -1;
		private bool chosen = true;

		public AssignablePropertyInfo(string name, PropertyInfo propertyInfo, AssignablePropertyType propertyType, UserControl optionsControl)
		{
			this.name = name ?? string.Empty;
			this.propertyInfo = propertyInfo;
			this.propertyType = propertyType;
			this.optionsControl = optionsControl;
		}

		/// <summary>
		/// The properties of the source object that can be assigned, with one group per fellow
		/// object; null when the object has none.
		/// </summary>
		public static AssignablePropertyInfo Create(object source, CyDialogFellowObjectList fellowObjects)
		{
			if (source == null)
			{
				return null;
			}
			AssignablePropertyInfo root = new AssignablePropertyInfo(source.ToString(), null, AssignablePropertyType.CommonList, null);
			root.AddPropertiesOf(source.GetType(), 0);
			if (fellowObjects != null)
			{
				for (int i = 0; i < fellowObjects.Count; i++)
				{
					object fellow = fellowObjects[i];
					if (fellow == null)
					{
						continue;
					}
					AssignablePropertyInfo fellowInfo = new AssignablePropertyInfo(fellow.ToString(), null, AssignablePropertyType.CommonList, null);
					fellowInfo.fellowObject = fellow;
					fellowInfo.fellowObjectIndex = i;
					fellowInfo.AddPropertiesOf(fellow.GetType(), 0);
					if (fellowInfo.children.Count > 0)
					{
						root.children.Add(fellowInfo);
					}
				}
			}
			return root;
		}

		/// <summary>
		/// Adds a node for every assignable property of the type; lists of properties are opened
		/// (not deeper than a few levels, against cycles).
		/// </summary>
		private void AddPropertiesOf(Type type, int depth)
		{
			if (depth > 4)
			{
				return;
			}
			foreach (PropertyInfo property in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
			{
				AssignablePropertyAttribute attribute = Attribute.GetCustomAttribute(property, typeof(AssignablePropertyAttribute), true) as AssignablePropertyAttribute;
				if (attribute == null || !property.CanRead || property.GetIndexParameters().Length > 0)
				{
					continue;
				}
				UserControl options = null;
				if (attribute.OptionsControlType != null)
				{
					options = Activator.CreateInstance(attribute.OptionsControlType) as UserControl;
				}
				string displayName = attribute.DisplayName;
				AssignablePropertyInfo child = new AssignablePropertyInfo(string.IsNullOrEmpty(displayName) ? property.Name : displayName,
					property, attribute.PropertyType, options);
				if (attribute.PropertyType == AssignablePropertyType.CommonList)
				{
					child.AddPropertiesOf(property.PropertyType, depth + 1);
					if (child.children.Count == 0)
					{
						continue;
					}
				}
				this.children.Add(child);
			}
		}

		/// <summary>The name shown for the node.</summary>
		public string Name
		{
			get { return this.name; }
		}

		/// <summary>The property the node stands for; null for the root and fellow objects.</summary>
		public PropertyInfo PropertyInfo
		{
			get { return this.propertyInfo; }
		}

		public AssignablePropertyType PropertyType
		{
			get { return this.propertyType; }
		}

		public List<AssignablePropertyInfo> Children
		{
			get { return this.children; }
		}

		/// <summary>The fellow object of the source the node stands for; null otherwise.</summary>
		public object FellowObject
		{
			get { return this.fellowObject; }
		}

		/// <summary>The index of the fellow object among the fellow objects; -1 otherwise.</summary>
		public int FellowObjectIndex
		{
			get { return this.fellowObjectIndex; }
		}

		/// <summary>The control with the options of assigning the property; null for none.</summary>
		public UserControl OptionsControl
		{
			get { return this.optionsControl; }
		}

		/// <summary>True when the property is assigned.</summary>
		public bool Chosen
		{
			get { return this.chosen; }
			set { this.chosen = value; }
		}

		public override string ToString()
		{
			return this.name;
		}
	}
}
