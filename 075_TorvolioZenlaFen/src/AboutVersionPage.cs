using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// Page of the about dialog that lists the loaded program parts (the program, its libraries
	/// and the plug-ins) with their versions.
	/// </summary>
	public class AboutVersionPage : CyUserDialogPage
	{
		/// <param name="ownCaption">true: the page takes its caption from the resources (the
		/// about dialog sets only its image)</param>
		public AboutVersionPage(bool ownCaption)
		{
			SuspendLayout();
			if (ownCaption)
				Text = ResourceHelper.GetString("strAboutVersionPage");

			var list = new ListView();
			list.Dock = DockStyle.Fill;
			list.View = View.Details;
			list.FullRowSelect = true;
			list.HeaderStyle = ColumnHeaderStyle.Nonclickable;
			list.Columns.Add(ResourceHelper.GetString("strAboutVersionComponent"), 220);
			list.Columns.Add(ResourceHelper.GetString("strAboutVersionVersion"), 120);
			// Assemblies of the framework are left out; what is listed is the program's own parts.
			foreach (System.Reflection.Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				if (assembly.GlobalAssemblyCache || assembly.IsDynamic)
					continue;
				System.Reflection.AssemblyName name = assembly.GetName();
				list.Items.Add(new ListViewItem(new string[] { name.Name, name.Version.ToString() }));
			}
			list.Sorting = SortOrder.Ascending;

			Controls.Add(list);
			Name = "AboutVersionPage";
			Size = new Size(400, 300);
			ResumeLayout(false);
		}
	}
}
