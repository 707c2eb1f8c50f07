using System;
using System.Drawing;
using System.IO;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// A preview file written by a preview print job, opened through the storage functions of
	/// the engine. Pages are drawn one by one onto a device context.
	/// </summary>
	public class PreviewFile : IDisposable
	{
		private LlCore core = new LlCore();
		private int storage;
		private string fileName;

		public PreviewFile(string fileName, bool readOnly)
		{
			this.fileName = fileName;
			storage = core.LlStgsysStorageOpen(fileName, Path.GetTempPath(), readOnly, true);
		}

		public string FileName
		{
			get { return fileName; }
		}

		public int PageCount
		{
			get { return core.LlStgsysGetPageCount(storage); }
		}

		/// <summary>
		/// Draws the page (zero-based) into the bounds of the graphics.
		/// </summary>
		public void DrawPage(Graphics graphics, Rectangle bounds, int pageIndex)
		{
			IntPtr hdc = graphics.GetHdc();
			try
			{
				core.LlStgsysDrawPage(storage, hdc, 0, false, (RECT)bounds, pageIndex + 1, true);
			}
			finally
			{
				graphics.ReleaseHdc(hdc);
			}
		}

		public void Dispose()
		{
			if (storage != 0)
			{
				core.LlStgsysStorageClose(storage);
				storage = 0;
			}
			core.Dispose();
		}
	}
}
