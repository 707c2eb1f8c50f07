/*
 * A property-grid file-name editor whose open dialog accepts only existing files, hides the
 * read-only box and uses the strPdfFile resource string as its filter.
 */
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Torvolio.PlugIns.Converter;

namespace TorvolioObjectScaling
{
	internal class PdfFileNameEditor : FileNameEditor
	{
		public PdfFileNameEditor()
		{
		}
		
		protected override void InitializeDialog(OpenFileDialog openFileDialog)
		{
			base.InitializeDialog(openFileDialog);
			openFileDialog.CheckFileExists = true;
			openFileDialog.ShowReadOnly = false;
			openFileDialog.Filter = ResourceHelper.GetString("strPdfFile");
		}
	}
}
