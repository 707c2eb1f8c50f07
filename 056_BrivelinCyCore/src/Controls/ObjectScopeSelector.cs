using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Controls;

namespace Torvolio.CyCore.Controls
{
	/// <summary>
	/// A drop-down button choosing the scope of an object (<see cref="ObjectScopeType"/>): its own
	/// foil, all selectable foils of the document, or the foils checked in the list. The
	/// <see cref="Selection"/> is the list of foils of the scope, its Tag the scope.
	/// </summary>
	[DefaultEvent("SelectionChanged")]
	public class ObjectScopeSelector : DropDownSplitButton
	{
		private Document document;
		private BFoil ownerFoil;
		private ObjectScopeType scope = ObjectScopeType.OwnerFoil;
		private readonly BaseObjectCollList chosenFoils = new BaseObjectCollList();
		private ComboBox scopeBox;
		private CheckedListBox foilList;
		private bool filling;

		/// <summary>Occurs when the scope or the chosen foils change.</summary>
		public event EventHandler SelectionChanged;

		public ObjectScopeSelector()
		{
			UpdateText();
		}

		/// <summary>
		/// The document whose foils are offered and the foil of the object (the own foil scope).
		/// </summary>
		public void Initialize(Document doc, BFoil foil)
		{
			document = doc;
			ownerFoil = foil;
			UpdateText();
		}

		/// <summary>
		/// The foils of the scope; Tag is the <see cref="ObjectScopeType"/>. Setting it takes the
		/// scope from the Tag (if it holds one) and the listed foils as the chosen ones.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public BaseObjectCollList Selection
		{
			get
			{
				BaseObjectCollList foils = new BaseObjectCollList();
				switch (scope)
				{
					case ObjectScopeType.OwnerFoil:
					case ObjectScopeType.Self:
						if (ownerFoil != null)
							foils.Add(ownerFoil);
						break;
					case ObjectScopeType.AllFoils:
					case ObjectScopeType.All:
						if (document != null)
							foils.AddRange(document.GetSelectableFoils());
						break;
					default:
						foils.AddRange(chosenFoils);
						break;
				}
				foils.Tag = scope;
				return foils;
			}
			set
			{
				chosenFoils.Clear();
				if (value != null)
				{
					chosenFoils.AddRange(value);
					if (value.Tag is ObjectScopeType)
						scope = (ObjectScopeType)value.Tag;
				}
				UpdateText();
			}
		}

		private static string ScopeName(ObjectScopeType type)
		{
			return ResourceHelper.GetString("ObjectScopeType." + type) ?? type.ToString();
		}

		private void UpdateText()
		{
			Text = ScopeName(scope);
		}

		protected override void ShowDropDown()
		{
			if (controlContainer == null)
			{
				Panel panel = new Panel();
				panel.Width = Math.Max(Width, 200);
				panel.Height = 200;
				scopeBox = new ComboBox();
				scopeBox.DropDownStyle = ComboBoxStyle.DropDownList;
				scopeBox.Dock = DockStyle.Top;
				foreach (ObjectScopeType type in Enum.GetValues(typeof(ObjectScopeType)))
					scopeBox.Items.Add(ScopeName(type));
				foilList = new CheckedListBox();
				foilList.CheckOnClick = true;
				foilList.Dock = DockStyle.Fill;
				panel.Controls.Add(foilList);
				panel.Controls.Add(scopeBox);
				scopeBox.SelectedIndexChanged += new EventHandler(OnScopeChanged);
				foilList.ItemCheck += new ItemCheckEventHandler(OnFoilChecked);
				ControlContainer = new DropDownControlContainer(panel);
			}
			FillDropDown();
			base.ShowDropDown();
		}

		/// <summary>
		/// Shows the scope and the document's selectable foils, those of the scope checked.
		/// </summary>
		private void FillDropDown()
		{
			filling = true;
			try
			{
				scopeBox.SelectedIndex = (int)scope;
				foilList.Items.Clear();
				BaseObjectCollList selected = Selection;
				if (document != null)
				{
					foreach (BFoil foil in document.GetSelectableFoils())
						foilList.Items.Add(new FoilItem(foil), selected.Contains(foil));
				}
				foilList.Enabled = scope == ObjectScopeType.ChosenFoils;
			}
			finally
			{
				filling = false;
			}
		}

		private void OnScopeChanged(object sender, EventArgs e)
		{
			if (filling)
				return;
			BaseObjectCollList shown = Selection;
			scope = (ObjectScopeType)scopeBox.SelectedIndex;
			if (scope == ObjectScopeType.ChosenFoils && chosenFoils.Count == 0)
				chosenFoils.AddRange(shown);
			FillDropDown();
			UpdateText();
			OnSelectionChanged();
		}

		private void OnFoilChecked(object sender, ItemCheckEventArgs e)
		{
			if (filling)
				return;
			BFoil foil = ((FoilItem)foilList.Items[e.Index]).Foil;
			if (e.NewValue == CheckState.Checked)
			{
				if (!chosenFoils.Contains(foil))
					chosenFoils.Add(foil);
			}
			else
			{
				chosenFoils.Remove(foil);
			}
			OnSelectionChanged();
		}

		protected virtual void OnSelectionChanged()
		{
			if (SelectionChanged != null)
				SelectionChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// An entry of the foil list: shows the foil's name.
		/// </summary>
		private sealed class FoilItem
		{
			public readonly BFoil Foil;

			public FoilItem(BFoil foil)
			{
				Foil = foil;
			}

			public override string ToString()
			{
				return Foil.Name;
			}
		}
	}
}
