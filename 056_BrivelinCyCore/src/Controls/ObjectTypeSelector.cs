using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Controls;

namespace Torvolio.CyCore.Controls
{
	/// <summary>
	/// A drop-down button choosing object types of the <see cref="SupportedCategories"/>: the drop-down
	/// is a <see cref="CategoriesTree"/> whose checked types are treated, the unchecked ones are the
	/// <see cref="ExcludedTypes"/>.
	/// </summary>
	[DefaultEvent("SelectionChanged")]
	public class ObjectTypeSelector : DropDownSplitButton
	{
		private Categories supportedCategories;
		private readonly TypeList excludedTypes = new TypeList();
		private CategoriesTree tree;
		private bool filling;

		/// <summary>Occurs when a type is checked or unchecked.</summary>
		public event EventHandler SelectionChanged;

		public ObjectTypeSelector()
		{
			UpdateText();
		}

		/// <summary>
		/// The categories whose types are offered; null for the application's categories.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Categories SupportedCategories
		{
			get { return supportedCategories; }
			set
			{
				supportedCategories = value;
				if (tree != null)
					tree.SupportedCategories = value;
				UpdateText();
			}
		}

		/// <summary>
		/// The types that are not treated; setting it copies the list.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public TypeList ExcludedTypes
		{
			get
			{
				TypeList types = new TypeList();
				GetExcludedTypes(types);
				return types;
			}
			set
			{
				excludedTypes.Clear();
				if (value != null)
				{
					foreach (Type type in value)
						excludedTypes.Add(type);
				}
				UpdateText();
			}
		}

		/// <summary>
		/// Fills the given list with the excluded types (its former content is removed).
		/// </summary>
		public void GetExcludedTypes(TypeList types)
		{
			types.Clear();
			foreach (Type type in excludedTypes)
				types.Add(type);
		}

		private TypeList OfferedTypes()
		{
			Categories categories = supportedCategories ?? Application.Categories;
			return categories != null ? categories.CreateTypeList() : new TypeList();
		}

		private void UpdateText()
		{
			int excluded = 0;
			foreach (Type type in OfferedTypes())
			{
				if (excludedTypes.Contains(type))
					excluded++;
			}
			Text = excluded == 0
				? ResourceHelper.GetString("ObjectTypeSelector.AllTypes")
				: string.Format(ResourceHelper.GetString("ObjectTypeSelector.ExcludedTypes") ?? "{0}", excluded);
		}

		protected override void ShowDropDown()
		{
			if (controlContainer == null)
			{
				tree = new CategoriesTree();
				tree.ExtendedCheckBoxes = true;
				tree.Width = Math.Max(Width, 220);
				tree.Height = 300;
				tree.SupportedCategories = supportedCategories;
				tree.AfterCheck += new TreeViewEventHandler(OnTypeChecked);
				ControlContainer = new DropDownControlContainer(tree);
			}
			filling = true;
			try
			{
				TypeList included = new TypeList();
				foreach (Type type in OfferedTypes())
				{
					if (!excludedTypes.Contains(type))
						included.Add(type);
				}
				tree.CheckedTypes = included;
			}
			finally
			{
				filling = false;
			}
			base.ShowDropDown();
		}

		private void OnTypeChecked(object sender, TreeViewEventArgs e)
		{
			if (filling)
				return;
			TypeList included = tree.CheckedTypes;
			excludedTypes.Clear();
			foreach (Type type in OfferedTypes())
			{
				if (!included.Contains(type))
					excludedTypes.Add(type);
			}
			UpdateText();
			OnSelectionChanged();
		}

		protected virtual void OnSelectionChanged()
		{
			if (SelectionChanged != null)
				SelectionChanged(this, EventArgs.Empty);
		}
	}
}
