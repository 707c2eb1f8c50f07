using System;
using System.Drawing.Printing;
using System.Windows.Forms;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyCore.Printing
{
	/// <summary>
	/// The print document of the main window: it prints a view (or an area of a 2D view) by
	/// handing each page to the view map, and tells the plug-ins before a view is printed.
	/// </summary>
	public class PrintDocument : System.Drawing.Printing.PrintDocument
	{
		private IViewMapGeo printViewMap;
		private BBox2 printArea;
		private bool isPrinting;

		/// <summary>
		/// Raised before a 2D view is printed.
		/// </summary>
		public event PrintViewEventHandler BeforePrintView;

		/// <summary>
		/// Raised before a 3D view is printed.
		/// </summary>
		public event PrintViewEventHandler BeforePrintUserAction;

		/// <summary>
		/// True while pages are printed.
		/// </summary>
		public bool IsPrinting
		{
			get { return this.isPrinting; }
		}

		/// <summary>
		/// The area of the 2D view printed last; null when the whole view was printed.
		/// </summary>
		public BBox2 PrintArea
		{
			get { return this.printArea; }
		}

		/// <summary>
		/// The view map being printed; null while nothing is printed.
		/// </summary>
		public IViewMapGeo PrintViewMap
		{
			get { return this.printViewMap; }
		}

		public void OnBeforePrintView(PrintViewEventArgs e)
		{
			if (this.BeforePrintView != null)
			{
				this.BeforePrintView(e);
			}
		}

		public void OnBeforePrintUserAction(PrintViewEventArgs e)
		{
			if (this.BeforePrintUserAction != null)
			{
				this.BeforePrintUserAction(e);
			}
		}

		/// <summary>
		/// Lets the user choose paper and margins; false when the dialog was cancelled.
		/// </summary>
		public bool ShowPageSetup(bool is2DView)
		{
			using (PageSetupDialog dialog = new PageSetupDialog())
			{
				dialog.Document = this;
				dialog.AllowPrinter = true;
				return dialog.ShowDialog(Application.MDIWindow) == DialogResult.OK;
			}
		}

		/// <summary>
		/// Lets the user choose the printer and its settings; false when the dialog was cancelled.
		/// </summary>
		public bool ShowPrintDialog()
		{
			using (PrintDialog dialog = new PrintDialog())
			{
				dialog.Document = this;
				dialog.UseEXDialog = true;
				return dialog.ShowDialog(Application.MDIWindow) == DialogResult.OK;
			}
		}

		/// <summary>
		/// Prints the whole view.
		/// </summary>
		public void PrintView(IViewMap viewMap)
		{
			this.printArea = null;
			this.PrintViewMapPages(viewMap as IViewMapGeo);
		}

		/// <summary>
		/// Prints an area of a 2D view (view manager coordinates).
		/// </summary>
		public void PrintViewArea(IViewMap viewMap, BBox2 area)
		{
			this.printArea = area;
			this.PrintViewMapPages(viewMap as IViewMapGeo);
		}

		private void PrintViewMapPages(IViewMapGeo viewMap)
		{
			if (viewMap == null)
			{
				return;
			}

			this.printViewMap = viewMap;
			try
			{
				this.Print();
			}
			finally
			{
				this.printViewMap = null;
			}
		}

		protected override void OnBeginPrint(PrintEventArgs e)
		{
			this.isPrinting = true;
			base.OnBeginPrint(e);
		}

		protected override void OnEndPrint(PrintEventArgs e)
		{
			base.OnEndPrint(e);
			this.isPrinting = false;
		}

		protected override void OnPrintPage(PrintPageEventArgs e)
		{
			base.OnPrintPage(e);
			if (this.printViewMap != null)
			{
				this.printViewMap.OnPrintPage(this, e);
			}
		}
	}
}
