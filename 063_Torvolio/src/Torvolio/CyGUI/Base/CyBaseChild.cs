using System;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Base of the custom (non-document) views that the main window shows as its MDI children,
	/// e.g. tool or browser windows of plug-ins. Without a main window the form stands alone
	/// (single document instead of multi document).
	/// </summary>
	public class CyBaseChild : Form
	{
		private readonly ICyPersistFormProps formProps;

		/// <param name="mdiParent">the main window; null makes the form a free form</param>
		/// <param name="persistPlacement">true: the form is put back where it was last closed
		/// and its placement is kept in the user configuration under the form's type name</param>
		public CyBaseChild(Form mdiParent, bool persistPlacement)
		{
			if (mdiParent != null)
				MdiParent = mdiParent;
			formProps = new CyPersistFormProps(this, CyPersistFormProps.PersistType.Extended, mdiParent,
				SystemInformation.VirtualScreen, persistPlacement, persistPlacement ? GetType().FullName : null);
		}
	}
}
