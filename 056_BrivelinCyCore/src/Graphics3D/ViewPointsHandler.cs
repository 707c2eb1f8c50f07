using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The list of the view points saved in a document (<see cref="BViewPoint"/>, kept in its
	/// internal foil): the view points ticked in the list are removed from the document, as one
	/// undo step, when the dialog is confirmed.
	/// </summary>
	public class ViewPointsHandler : Form
	{
		private readonly Document document;
		private readonly CheckedListBox viewPointList = new CheckedListBox();

		public ViewPointsHandler(Document document)
		{
			this.document = document;

			this.Text = ResourceHelper.GetString("ViewPointsHandler.Title");
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MinimizeBox = false;
			this.MaximizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.ClientSize = new Size(320, 300);

			Label label = new Label();
			label.Text = ResourceHelper.GetString("ViewPointsHandler.Remove");
			label.SetBounds(12, 9, 296, 20);
			this.viewPointList.SetBounds(12, 32, 296, 220);
			this.viewPointList.CheckOnClick = true;
			// the list shows each view point by its name
			this.viewPointList.DisplayMember = "Name";

			Button okButton = new Button();
			okButton.Text = ResourceHelper.GetString("ViewPointsHandler.OK");
			okButton.DialogResult = DialogResult.OK;
			okButton.SetBounds(152, 264, 75, 24);
			Button cancelButton = new Button();
			cancelButton.Text = ResourceHelper.GetString("T_Cancel");
			cancelButton.DialogResult = DialogResult.Cancel;
			cancelButton.SetBounds(233, 264, 75, 24);
			this.AcceptButton = okButton;
			this.CancelButton = cancelButton;
			this.Controls.AddRange(new Control[] { label, this.viewPointList, okButton, cancelButton });

			if (this.document != null)
			{
				foreach (IBaseObject baseObject in this.document.FoilInternal.BaseObjectList)
				{
					BViewPoint viewPoint = baseObject as BViewPoint;
					if (viewPoint != null)
					{
						this.viewPointList.Items.Add(viewPoint);
					}
				}
			}
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			base.OnFormClosed(e);
			if (this.DialogResult != DialogResult.OK || this.document == null)
			{
				return;
			}

			BaseObjectCollList removedViewPoints = new BaseObjectCollList();
			foreach (BViewPoint viewPoint in this.viewPointList.CheckedItems)
			{
				removedViewPoints.Add(viewPoint);
			}
			if (removedViewPoints.Count > 0)
			{
				this.document.Remove(removedViewPoints, Document.UndoMode.CreateItem);
			}
		}
	}
}
