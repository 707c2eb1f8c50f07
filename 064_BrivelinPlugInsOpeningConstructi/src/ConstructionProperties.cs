using System;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.OpeningConstruction
{
	/// <summary>
	///		The dialog of a construction view's "edit construction" task: edits a copy of the
	///		construction (its name and whether it is a door); the view takes the values from
	///		<see cref="Construction"/> after OK.
	/// </summary>
	public class ConstructionProperties : Form
	{
		readonly Construction construction;
		readonly TextBox txtName;
		readonly CheckBox chkDoor;

		public ConstructionProperties(Construction construction)
		{
			if (construction == null)
				throw new BaseArgumentNullException("construction");
			this.construction = construction.Clone() as Construction;

			Text = ResourceHelper.GetString("mnuEditConstruction");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			MinimizeBox = false;
			MaximizeBox = false;
			ShowInTaskbar = false;
			ClientSize = new System.Drawing.Size(320, 110);

			Label lblName = new Label { Text = ResourceHelper.GetString("strConstructionName"), Left = 10, Top = 14, Width = 90 };
			txtName = new TextBox { Text = this.construction.Name, Left = 105, Top = 10, Width = 200 };
			chkDoor = new CheckBox { Text = ResourceHelper.GetString("strConstructionIsDoor"), Left = 105, Top = 40, Width = 200, Checked = this.construction.IsDoor };
			Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 150, Top = 75, Width = 75 };
			Button btnCancel = new Button { Text = ResourceHelper.GetString("strCancel"), DialogResult = DialogResult.Cancel, Left = 230, Top = 75, Width = 75 };
			Controls.AddRange(new Control[] { lblName, txtName, chkDoor, btnOK, btnCancel });
			AcceptButton = btnOK;
			CancelButton = btnCancel;
		}

		/// <summary>
		///		The edited copy of the construction.
		/// </summary>
		public Construction Construction
		{
			get { return this.construction; }
		}

		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			if (DialogResult == DialogResult.OK)
			{
				this.construction.Name = txtName.Text;
				this.construction.IsDoor = chkDoor.Checked;
			}
			base.OnFormClosing(e);
		}
	}
}
