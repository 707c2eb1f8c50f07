using System;
using System.Collections;
using System.Drawing;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Saves a raytraced picture of a document's 3D view: the dialog asks for the size of the
	/// picture and its file (<see cref="SavePictureData"/>); on OK or Apply the active 3D view of
	/// the document (else its first 3D view) is raytraced with its camera and raytrace settings
	/// at that size, and the picture is written to the file.
	/// </summary>
	public class RenderHandler : CyDialogObject
	{
		private readonly Document document;

		public RenderHandler(Document document)
		{
			this.document = document;
			ViewMap3D viewMap = FindViewMap();
			Size size = viewMap != null && viewMap.ViewForm != null ? viewMap.ViewForm.ClientSize : new Size(800, 600);
			SavePictureData data = new SavePictureData(size.Width, size.Height);
			data.Parent = this;
			this.dataObjects.Add(data);
		}

		public override string DialogTitle
		{
			get { return ResourceHelper.GetString("RenderHandler.Title"); }
		}

		public override bool ApplyDataToObject(IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs)
		{
			if (modifiedDataObjects == null || modifiedDataObjects.Count < 1)
			{
				return false;
			}
			return SavePicture(modifiedDataObjects[0] as SavePictureData);
		}

		public override bool ApplyDataToObject(CyDialogData modifiedData, CyDialogChangeEventArgs eventArgs)
		{
			return SavePicture(modifiedData as SavePictureData);
		}

		/// <summary>
		/// The active 3D view map when it shows the document, else the first 3D view of the
		/// document; null when the document has none.
		/// </summary>
		private ViewMap3D FindViewMap()
		{
			ViewMap3D active = Application.ActiveViewMap as ViewMap3D;
			if (active != null && active.View != null && active.View.Document == this.document)
			{
				return active;
			}
			if (this.document == null)
			{
				return null;
			}
			foreach (IView view in this.document.Views)
			{
				ViewMap3D viewMap = view.ViewMap as ViewMap3D;
				if (viewMap != null)
				{
					return viewMap;
				}
			}
			return null;
		}

		private bool SavePicture(SavePictureData data)
		{
			if (data == null || string.IsNullOrEmpty(data.FileName))
			{
				return false;
			}
			this.dataObjects[0].CopyValuesFrom(data);

			ViewMap3D viewMap = FindViewMap();
			if (viewMap == null)
			{
				return false;
			}
			using (Bitmap picture = viewMap.SavePicture(viewMap.Camera, data.Width, data.Height))
			{
				if (picture == null)
				{
					return false;
				}
				picture.Save(data.FileName, data.ImageFormat);
			}
			return true;
		}
	}
}
