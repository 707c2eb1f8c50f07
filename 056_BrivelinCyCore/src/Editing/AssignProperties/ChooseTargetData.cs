/*
 * Holds the target step of the assign-properties wizard and its page. The page's two radio buttons
 * drive the data: checking all-of-kind calls TakeAllObjectsOfKind, which rebuilds TargetObjects
 * from the document and lets an IChooseTargetOptionsProvider source filter them, while the label
 * shows the count. Leaving the page records the checked button in GetTargetGraphically. Clones
 * copy the target list but share the options data and control, and CopyValuesTo carries back only
 * the targets and the graphical choice.
 */
namespace Torvolio.CyCore.Editing.AssignProperties
{
	using System;
	using System.Windows.Forms;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyGUI.Base;

	/// <summary>
	/// The second step of assigning properties: the target objects. The user either picks them
	/// in the views (<see cref="GetTargetGraphically"/>, the wizard closes for that) or takes all
	/// objects of the source's kind in the document, which a source implementing
	/// <see cref="IChooseTargetOptionsProvider"/> may filter with its options.
	/// </summary>
	public class ChooseTargetData : CyDialogData, ICyWizardPageProvider
	{
		/// <summary>
		/// The wizard page: pick the targets in the views, or take all objects of the kind.
		/// </summary>
		public class ChooseTargetPage : CyWizardPage
		{
			private readonly RadioButton optGraphically = new RadioButton();
			private readonly RadioButton optAllOfKind = new RadioButton();
			private readonly Label lblCount = new Label();
			private readonly Panel optionsPanel = new Panel();

			public ChooseTargetPage()
			{
				this.Text = ResourceHelper.GetString("strAssignPropertiesTargetPage");
				this.optGraphically.Text = ResourceHelper.GetString("strAssignPropertiesPickTargets");
				this.optGraphically.SetBounds(12, 12, 360, 22);
				this.optAllOfKind.Text = ResourceHelper.GetString("strAssignPropertiesAllOfKind");
				this.optAllOfKind.SetBounds(12, 40, 360, 22);
				this.lblCount.SetBounds(30, 68, 340, 20);
				this.optionsPanel.SetBounds(12, 96, 360, 160);
				this.optGraphically.CheckedChanged += new EventHandler(this.OnChoiceChanged);
				this.optAllOfKind.CheckedChanged += new EventHandler(this.OnChoiceChanged);
				this.Controls.AddRange(new Control[] { this.optGraphically, this.optAllOfKind, this.lblCount, this.optionsPanel });
			}

			protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
			{
				ChooseTargetData data = this.Data as ChooseTargetData;
				if (data != null)
				{
					// The panel is emptied first, so each initialisation leaves it holding at most
					// the one options control.
					this.optionsPanel.Controls.Clear();
					if (data.OptionsControl != null)
					{
						data.OptionsControl.Dock = DockStyle.Fill;
						this.optionsPanel.Controls.Add(data.OptionsControl);
					}
					// A non-empty target list checks the all-of-kind button, an empty one the
					// picking button; if this turns all-of-kind on, its CheckedChanged runs
					// OnChoiceChanged, which rebuilds the list from the document.
					this.optGraphically.Checked = data.TargetObjects.Count == 0;
					this.optAllOfKind.Checked = data.TargetObjects.Count > 0;
					ShowCount(data);
				}
				base.OnInitDialogPage(sender, e);
			}

			private void ShowCount(ChooseTargetData data)
			{
				this.lblCount.Text = string.Format(ResourceHelper.GetString("strAssignPropertiesTargetCount"), data.TargetObjects.Count);
			}

			private void OnChoiceChanged(object sender, EventArgs e)
			{
				ChooseTargetData data = this.Data as ChooseTargetData;
				// CheckedChanged is raised for the button being unchecked too; only the newly
				// checked one is handled, so each switch is processed once. Switching back to
				// picking keeps the list collected so far.
				if (data == null || !((RadioButton)sender).Checked)
				{
					return;
				}
				if (sender == this.optAllOfKind)
				{
					data.TakeAllObjectsOfKind();
				}
				ShowCount(data);
				OnWizardPageChanged(this, EventArgs.Empty);
			}

			public override void OnPageDeactivating(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
			{
				ChooseTargetData data = this.Data as ChooseTargetData;
				if (data != null)
				{
					// Read when the page is left, so the data gets the radio state even if the
					// user never clicked.
					data.GetTargetGraphically = this.optGraphically.Checked;
				}
				base.OnPageDeactivating(sender, cea);
			}
		}

		private readonly IBaseObject sourceObject;
		private readonly BaseObjectCollList targetObjects = new BaseObjectCollList();
		private readonly CyDialogData optionsData;
		private readonly UserControl optionsControl;
		private bool getTargetGraphically = true;

		public ChooseTargetData(IBaseObject sourceObject)
			: base()
		{
			this.sourceObject = sourceObject;
			this.targetObjects.IsUnique = true;
			IChooseTargetOptionsProvider provider = sourceObject as IChooseTargetOptionsProvider;
			if (provider != null)
			{
				this.optionsData = provider.CreateOptionsData();
				// No control is made without options data, so OptionsControl is null both for
				// plain sources and for providers that return null data.
				this.optionsControl = this.optionsData != null ? provider.CreateOptionsControl(this.optionsData) : null;
			}
		}

		public ChooseTargetData(ChooseTargetData source)
			: base(source)
		{
			this.sourceObject = source.sourceObject;
			this.targetObjects.IsUnique = true;
			// The clone gets its own list with the same entries, while options data and control
			// stay shared with the source.
			this.targetObjects.AddRange(source.targetObjects);
			this.optionsData = source.optionsData;
			this.optionsControl = source.optionsControl;
			this.getTargetGraphically = source.getTargetGraphically;
		}

		/// <summary>The objects the properties go to.</summary>
		public BaseObjectCollList TargetObjects
		{
			get { return this.targetObjects; }
		}

		/// <summary>True when the targets are to be picked in the views.</summary>
		public bool GetTargetGraphically
		{
			get { return this.getTargetGraphically; }
			set { this.getTargetGraphically = value; }
		}

		/// <summary>The options control of the source (<see cref="IChooseTargetOptionsProvider"/>); null for none.</summary>
		public UserControl OptionsControl
		{
			get { return this.optionsControl; }
		}

		/// <summary>
		/// Takes as targets all objects of the source's kind in the document (the source aside),
		/// filtered by the source's options.
		/// </summary>
		public void TakeAllObjectsOfKind()
		{
			// Cleared first, so a source without a document leaves an empty list. Example: two
			// foils with three matching members each, the source among them, give five targets
			// before filtering.
			this.targetObjects.Clear();
			BaseObject source = this.sourceObject as BaseObject;
			if (source == null || source.Document == null)
			{
				return;
			}
			// Only members of BFoil items are searched, and IsInstanceOfType also accepts subtypes
			// of the source's selectable type.
			Type kind = source.GetSelectableType();
			foreach (IBaseObject item in source.Document.DocumentGroup.BaseObjectList)
			{
				BFoil foil = item as BFoil;
				if (foil == null)
				{
					continue;
				}
				foreach (IBaseObject member in foil.BaseObjectList)
				{
					if (member != null && member != this.sourceObject && kind.IsInstanceOfType(member))
					{
						this.targetObjects.Add(member);
					}
				}
			}
			IChooseTargetOptionsProvider provider = this.sourceObject as IChooseTargetOptionsProvider;
			if (provider != null)
			{
				// The filter runs on the complete list with the same options data object the
				// options control was created with.
				provider.FilterTargetObjects(this.targetObjects, this.optionsData);
			}
		}

		public bool AddWizardPages(CyWizardPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			ChooseTargetPage page = new ChooseTargetPage();
			page.SetDataReference(this);
			args.WizardDialog.WizardPages.Add(page);
			return true;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			ChooseTargetData target = destination as ChooseTargetData;
			// Copying into itself is skipped because clearing the list first would empty the list
			// being read.
			if (target == null || target == this)
			{
				return;
			}
			target.targetObjects.Clear();
			target.targetObjects.AddRange(this.targetObjects);
			target.getTargetGraphically = this.getTargetGraphically;
		}

		public override object Clone()
		{
			return new ChooseTargetData(this);
		}
	}
}
