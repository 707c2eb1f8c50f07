namespace Torvolio.CyCore.Editing.AssignProperties
{
	using System;
	using System.Windows.Forms;
	using Torvolio.CyGUI.Base;

	/// <summary>
	/// The first step of assigning properties: the source object and the tree of its assignable
	/// properties (<see cref="PropertyInfo"/>), in which the user checks those to be assigned.
	/// </summary>
	public class ChooseSourcePropsData : CyDialogData, ICyWizardPageProvider
	{
		/// <summary>
		/// The wizard page: the properties of the source as a tree of check boxes.
		/// </summary>
		public class ChooseSourcePropsPage : CyWizardPage
		{
			private readonly TreeView tree = new TreeView();
			private bool filling;

			public ChooseSourcePropsPage()
			{
				this.Text = ResourceHelper.GetString("strAssignPropertiesSourcePage");
				this.tree.CheckBoxes = true;
				this.tree.Dock = DockStyle.Fill;
				this.tree.AfterCheck += new TreeViewEventHandler(this.OnAfterCheck);
				this.Controls.Add(this.tree);
			}

			protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
			{
				ChooseSourcePropsData data = this.Data as ChooseSourcePropsData;
				if (data != null && data.PropertyInfo != null)
				{
					this.filling = true;
					this.tree.Nodes.Clear();
					foreach (AssignablePropertyInfo child in data.PropertyInfo.Children)
					{
						this.tree.Nodes.Add(CreateNode(child));
					}
					this.tree.ExpandAll();
					this.filling = false;
				}
				base.OnInitDialogPage(sender, e);
			}

			private static TreeNode CreateNode(AssignablePropertyInfo info)
			{
				TreeNode node = new TreeNode(info.Name);
				node.Tag = info;
				node.Checked = info.Chosen;
				foreach (AssignablePropertyInfo child in info.Children)
				{
					node.Nodes.Add(CreateNode(child));
				}
				return node;
			}

			private void OnAfterCheck(object sender, TreeViewEventArgs e)
			{
				if (this.filling)
				{
					return;
				}
				AssignablePropertyInfo info = e.Node.Tag as AssignablePropertyInfo;
				if (info != null)
				{
					info.Chosen = e.Node.Checked;
				}
				OnWizardPageChanged(this, EventArgs.Empty);
			}
		}

		private readonly BaseObject sourceObject;
		private readonly AssignablePropertyInfo propertyInfo;

		public ChooseSourcePropsData(IBaseObject sourceObject, CyDialogFellowObjectList fellowObjects)
			: base()
		{
			this.sourceObject = sourceObject as BaseObject;
			this.propertyInfo = AssignablePropertyInfo.Create(this.sourceObject, fellowObjects);
		}

		public ChooseSourcePropsData(ChooseSourcePropsData source)
			: base(source)
		{
			this.sourceObject = source.sourceObject;
			this.propertyInfo = source.propertyInfo;
		}

		/// <summary>The object the properties are taken from.</summary>
		public BaseObject SourceObject
		{
			get { return this.sourceObject; }
		}

		/// <summary>The root of the tree of assignable properties; null without a source.</summary>
		public AssignablePropertyInfo PropertyInfo
		{
			get { return this.propertyInfo; }
		}

		public bool AddWizardPages(CyWizardPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			ChooseSourcePropsPage page = new ChooseSourcePropsPage();
			page.SetDataReference(this);
			args.WizardDialog.WizardPages.Add(page);
			return true;
		}

		/// <summary>
		/// The choice lives in the shared property tree; nothing else is copied.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
		}

		public override object Clone()
		{
			return new ChooseSourcePropsData(this);
		}
	}
}
