using System;
using System.Drawing.Printing;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// A print document over a preview file, so PrintPreviewControl, PrintPreviewDialog and the
	/// printing classes of .NET can show and print the pages of a List &amp; Label preview.
	/// </summary>
	public class ListLabelDocument : PrintDocument
	{
		private PreviewFile previewFile;
		private int currentPage;

		public ListLabelDocument()
		{
		}

		public ListLabelDocument(PreviewFile previewFile)
		{
			this.previewFile = previewFile;
		}

		public PreviewFile PreviewFile
		{
			get { return previewFile; }
			set { previewFile = value; }
		}

		protected override void OnBeginPrint(PrintEventArgs e)
		{
			currentPage = 0;
			base.OnBeginPrint(e);
		}

		/// <summary>
		/// Draws the next page of the preview file; more pages follow while the file has them.
		/// </summary>
		protected override void OnPrintPage(PrintPageEventArgs e)
		{
			base.OnPrintPage(e);
			if (previewFile == null)
				return;
			int pageCount = previewFile.PageCount;
			if (currentPage < pageCount)
				previewFile.DrawPage(e.Graphics, e.PageBounds, currentPage);
			currentPage++;
			e.HasMorePages = currentPage < pageCount;
		}
	}
}
