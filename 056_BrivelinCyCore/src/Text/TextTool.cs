using System;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// The text tool: a click asks for the text and places it (a <see cref="BText"/> with the
	/// registered text defaults) at the clicked point. The click handlers of the main window start
	/// it (<see cref="OnTextHow1Click"/>) and edit the defaults (<see cref="OnTextRightClick"/>).
	/// </summary>
	public class TextTool : ToolOnePoint
	{
		public TextTool(Document doc, BFoil foil)
			: base(doc, foil, ResourceHelper.GetString("Text.InsertText.UndoText"), null, ExclusiveMode.Exclusive)
		{
		}

		/// <summary>
		/// The registered defaults of a kind of text (a new instance when none are registered).
		/// </summary>
		internal static TextProperties GetDefaultTextProperties(Type baseObjectType)
		{
			TextProperties props = Application.BaseProps != null ?
				Application.BaseProps.FindBaseProperties(baseObjectType, 0, typeof(TextProperties)) as TextProperties : null;
			return props ?? new TextProperties(baseObjectType, 0);
		}

		/// <summary>
		/// Asks for a text (starting with the given one); null when the user cancelled.
		/// </summary>
		internal static string AskText(string text)
		{
			EditTextDialog editDialog = new EditTextDialog(text);
			editDialog.Title = ResourceHelper.GetString("textTextDialogTitle");
			return ((CyDialog)editDialog).ShowDialog(Application.MDIWindow) == DialogResult.OK ? editDialog.CurrentValue : null;
		}

		/// <summary>
		/// Lets the user edit the font of a kind of text; on OK the font is kept and written as
		/// default.
		/// </summary>
		internal static void EditTextDefaults(TextProperties props)
		{
			TextData textData = new TextData(props.TextData);
			using (Form form = new Form())
			{
				TextDataControl textControl = new TextDataControl();
				textControl.Location = new System.Drawing.Point(8, 8);
				textControl.Data = textData;
				Button btnOk = new Button();
				btnOk.Text = ResourceHelper.GetString("Text.Dialog.OK");
				btnOk.DialogResult = DialogResult.OK;
				btnOk.SetBounds(textControl.Right - 160, textControl.Bottom + 8, 76, 24);
				Button btnCancel = new Button();
				btnCancel.Text = ResourceHelper.GetString("Text.Dialog.Cancel");
				btnCancel.DialogResult = DialogResult.Cancel;
				btnCancel.SetBounds(textControl.Right - 76, textControl.Bottom + 8, 76, 24);
				form.Text = ResourceHelper.GetString("Text.Properties.Title");
				form.FormBorderStyle = FormBorderStyle.FixedDialog;
				form.MaximizeBox = false;
				form.MinimizeBox = false;
				form.ShowInTaskbar = false;
				form.StartPosition = FormStartPosition.CenterParent;
				form.ClientSize = new System.Drawing.Size(textControl.Right + 8, btnOk.Bottom + 8);
				form.AcceptButton = btnOk;
				form.CancelButton = btnCancel;
				form.Controls.AddRange(new Control[] { textControl, btnOk, btnCancel });
				if (form.ShowDialog(Application.MDIWindow) == DialogResult.OK)
				{
					props.TextData = textData;
					props.WriteDefaults(new CyDialogDefaultsEventArgs(props, true));
				}
			}
		}

		/// <summary>
		/// Starts the text tool in the view's document.
		/// </summary>
		public static void OnTextHow1Click(IView view)
		{
			if (view == null || !view.IsGraphicView || view.Document == null)
			{
				return;
			}
			view.Document.ToolStack.Push(new TextTool(view.Document, view.ActiveFoil), true);
		}

		/// <summary>
		/// Edits the defaults of new texts.
		/// </summary>
		public static void OnTextRightClick(IView view)
		{
			try
			{
				EditTextDefaults(GetDefaultTextProperties(typeof(BText)));
			}
			catch (Exception ex)
			{
				Logging.Log("TextTool.OnTextRightClick", ex.Message);
			}
		}

		/// <summary>
		/// Asks for the text and places it at the point; the tool goes on with the next text.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			string text = AskText(string.Empty);
			if (string.IsNullOrEmpty(text))
			{
				return Result.GoOn;
			}

			TextProperties props = new TextProperties(GetDefaultTextProperties(typeof(BText)));
			props.Text = text;
			IView view = this.currentViewMap != null ? this.currentViewMap.View : null;
			// as the 2D graphics' tools: a view that prefers them (a graphics view) gets texts of its own
			ViewMan2D viewMan = this.currentViewMap != null ? this.currentViewMap.ViewMan as ViewMan2D : null;
			BText textObject = new BText(this.document, view, viewMan != null && viewMan.PrefersViewSpecific, new Vector3(this.currentPoint), props);
			if (textObject.IsViewSpecific)
			{
				this.document.InsertExclusively(textObject, this.currentViewMap, this.undoText);
			}
			else
			{
				this.document.Insert(textObject, this.foil ?? this.document.FoilShell, this.undoText);
			}
			this.resultingObject = textObject;
			return Result.GoOn;
		}
	}
}
