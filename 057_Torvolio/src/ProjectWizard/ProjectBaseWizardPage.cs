using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Base;

namespace ProjectWizard
{
	/// <summary>
	/// First wizard page: project and customer number and the addresses of the owner, the site and the
	/// planner of the new project (<see cref="ProjectWizardData"/>).
	/// </summary>
	class ProjectBaseWizardPage : CyWizardPage
	{
		private readonly TextBox txtProjectNumber = new TextBox();
		private readonly TextBox txtCustomerNumber = new TextBox();
		private readonly TabControl tabAddresses = new TabControl();
		private readonly TextBox[] ownerFields;
		private readonly TextBox[] siteFields;
		private readonly TextBox[] plannerFields;

		public ProjectBaseWizardPage()
		{
			Text = "Project";
			Dock = DockStyle.Fill;
			TableLayoutPanel numbers = NewTable();
			AddRow(numbers, "Project number", txtProjectNumber);
			AddRow(numbers, "Customer number", txtCustomerNumber);
			numbers.Dock = DockStyle.Top;
			ownerFields = AddAddressTab("Owner");
			siteFields = AddAddressTab("Site");
			plannerFields = AddAddressTab("Planner");
			tabAddresses.Dock = DockStyle.Fill;
			Controls.Add(tabAddresses);
			Controls.Add(numbers);
		}

		private static TableLayoutPanel NewTable()
		{
			TableLayoutPanel table = new TableLayoutPanel();
			table.ColumnCount = 2;
			table.AutoSize = true;
			return table;
		}

		private static void AddRow(TableLayoutPanel table, string caption, TextBox field)
		{
			table.Controls.Add(new Label { Text = caption, AutoSize = true, Anchor = AnchorStyles.Left });
			field.Width = 260;
			table.Controls.Add(field);
		}

		/// <summary>A tab with the fields name, street, postal code, town and remarks of one address.</summary>
		private TextBox[] AddAddressTab(string caption)
		{
			TextBox[] fields = { new TextBox(), new TextBox(), new TextBox(), new TextBox(), new TextBox() };
			TableLayoutPanel table = NewTable();
			string[] captions = { "Name", "Street", "Postal code", "Town", "Remarks" };
			for (int i = 0; i < fields.Length; i++)
				AddRow(table, captions[i], fields[i]);
			TabPage page = new TabPage(caption);
			page.Controls.Add(table);
			tabAddresses.TabPages.Add(page);
			return fields;
		}

		private static void Transfer(ProjectAdressData address, TextBox[] fields, bool toData)
		{
			if (toData)
			{
				address.Name = fields[0].Text;
				address.Street1 = fields[1].Text;
				address.PostalCode = fields[2].Text;
				address.Town = fields[3].Text;
				address.Remarks = fields[4].Text;
			}
			else
			{
				fields[0].Text = address.Name;
				fields[1].Text = address.Street1;
				fields[2].Text = address.PostalCode;
				fields[3].Text = address.Town;
				fields[4].Text = address.Remarks;
			}
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			ProjectWizardData data = Data as ProjectWizardData;
			if (data == null)
				return UpdateDialogDataResult.DataTypeInvalid;
			if (updateDialogData)
			{
				data.ProjectNumber = txtProjectNumber.Text;
				data.CustomerNumber = txtCustomerNumber.Text;
			}
			else
			{
				txtProjectNumber.Text = data.ProjectNumber;
				txtCustomerNumber.Text = data.CustomerNumber;
			}
			Transfer(data.OwnerData, ownerFields, updateDialogData);
			Transfer(data.SideData, siteFields, updateDialogData);
			Transfer(data.PlannerData, plannerFields, updateDialogData);
			return updateDialogData ? UpdateDialogDataResult.DataValidated : UpdateDialogDataResult.DialogUpdated;
		}
	}
}
