using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The page dialog that shows its pages as a tree at the left (CyDialogTree).
	/// </summary>
	public class CyTreeDialog : CyPageDialog
	{
		private readonly CyDialogTree dialogTree;

		public CyTreeDialog() : this(DialogCreateFlags.None)
		{
		}

		public CyTreeDialog(DialogCreateFlags createFlags) : base(createFlags)
		{
			dialogTree = new CyDialogTree();
			dialogTree.Name = "dialogTree";
			dialogTree.Dock = DockStyle.Fill;
			dialogTree.ParentPageDialog = this;
			Controls.Add(dialogTree);
			dialogTree.BringToFront();
		}

		public override CyDialogPageContainer PageContainer
		{
			get { return dialogTree; }
		}

		public CyDialogTree DialogTree
		{
			get { return dialogTree; }
		}
	}
}
