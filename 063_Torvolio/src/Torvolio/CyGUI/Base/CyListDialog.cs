using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The page dialog that lists its pages in a bar of images at the left (CyDialogList).
	/// </summary>
	public class CyListDialog : CyPageDialog
	{
		private readonly CyDialogList dialogList;

		public CyListDialog() : this(DialogCreateFlags.None)
		{
		}

		public CyListDialog(DialogCreateFlags createFlags) : base(createFlags)
		{
			dialogList = new CyDialogList();
			dialogList.Name = "dialogList";
			dialogList.Dock = DockStyle.Fill;
			dialogList.ParentPageDialog = this;
			Controls.Add(dialogList);
			dialogList.BringToFront();
		}

		public override CyDialogPageContainer PageContainer
		{
			get { return dialogList; }
		}

		public CyDialogList DialogList
		{
			get { return dialogList; }
		}
	}
}
