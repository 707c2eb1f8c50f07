using System;
using System.Collections;
using System.Drawing;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// Saves a picture of a view (a 2D view): the dialog asks for the size of the picture and its
	/// file (<see cref="SavePictureData"/>); on OK or Apply the view's content is drawn at that
	/// size and written to the file.
	/// </summary>
	public class SaveBitmapHandler : CyDialogObject
	{
		private readonly IView view;

		public SaveBitmapHandler(IView view)
		{
			this.view = view;
			IViewMap viewMap = view != null ? view.ViewMap : null;
			Size size = viewMap != null && viewMap.ViewForm != null ? viewMap.ViewForm.ClientSize : new Size(800, 600);
			SavePictureData data = new SavePictureData(size.Width, size.Height);
			data.Parent = this;
			this.dataObjects.Add(data);
		}

		public override string DialogTitle
		{
			get { return ResourceHelper.GetString("SaveBitmapHandler.Title"); }
		}

		public override bool ApplyDataToObject(IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs)
		{
			if (modifiedDataObjects == null || modifiedDataObjects.Count < 1)
			{
				return false;
			}
			return SaveBitmap(modifiedDataObjects[0] as SavePictureData);
		}

		public override bool ApplyDataToObject(CyDialogData modifiedData, CyDialogChangeEventArgs eventArgs)
		{
			return SaveBitmap(modifiedData as SavePictureData);
		}

		private bool SaveBitmap(SavePictureData data)
		{
			if (data == null || string.IsNullOrEmpty(data.FileName) || this.view == null || this.view.ViewMap == null)
			{
				return false;
			}
			this.dataObjects[0].CopyValuesFrom(data);

			using (Image picture = this.view.ViewMap.GetImage(data.Width, data.Height))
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
