/*
 * Shows a read-only report of a project's import warnings: a heading, the file name, a blank line,
 * then each warning followed by a blank line. The text is built after base initialisation, and if
 * Data is not a Project only a fixed error line appears.
 */
using System;
using System.Text;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.AcpLoader
{
	public partial class WarningsDialog : CyDialog
	{
		#region Construction

		public WarningsDialog()
		{
			InitializeComponent();
		}

		#endregion

		#region GUI

		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			base.OnInitDialog(sender, e);
			UpdateControlsFromData();
		}

		private void UpdateControlsFromData()
		{
			Project project = Data as Project;
			if (project == null)
			{
				txtReport.Text = "Internal error.";
				return;
			}

			StringBuilder sb = new StringBuilder(ResourceHelper.GetString("strWarningsImportFile"));
			sb.Append(Environment.NewLine);
			sb.AppendLine(project.FileName);
			sb.AppendLine();

			foreach (string warning in project.Warnings)
			{
				sb.AppendLine(warning);
				sb.AppendLine();
			}

			txtReport.Text = sb.ToString();
		}

		#endregion
	}
}
