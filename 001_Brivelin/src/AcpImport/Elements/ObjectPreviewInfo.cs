using System.Drawing;
using Torvolio.PlugIns.AcpLoader;

namespace AcpImport.Elements
{
	/// <summary>
	/// Container of information about an AcpProject.
	/// </summary>
	internal class ObjectPreviewInfo : Torvolio.PrilaZo.IO.PreviewInfo
	{
		/// <summary>
		/// Initializes a new instance of the ObjectPreviewInfo class.
		/// </summary>
		/// <param name="name">File name.</param>
		/// <param name="image2D">Plan image.</param>
		/// <param name="image3D">3D image.</param>
		public ObjectPreviewInfo(string name, Image image2D, Image image3D)
			: base(name, ResourceHelper.GetString("strAcpDefaultDescription"), image2D)
		{
			// image2D is passed to the base class. image3D is owned here and disposed with this
			// instance.
			this.image3D = image3D;
		}

		/// <summary>
		/// Releases resources allocated by this ObjectPreviewInfo instance.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged resources or only unmanaged resources.</param>
		protected override void Dispose(bool disposing)
		{
			try
			{
				// A repeated call releases nothing here. The finally block still calls the base
				// Dispose, even after this early return.
				if (disposed)
				{
					return;
				}

				if (disposing)
				{
					// Managed images are released only when disposing is true.
					if (image3D != null)
					{
						image3D.Dispose();
					}
				}
				disposed = true;
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		#region Public properties

		/// <summary>
		/// Gets the 3D image associated with this preview info.
		/// </summary>
		public Image Image3D
		{
			get
			{
				return this.image3D;
			}
		}
		#endregion

		#region Private fields

		private readonly Image image3D;
		private bool disposed = false;
		
		#endregion
	}
}
