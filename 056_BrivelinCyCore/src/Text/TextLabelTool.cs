using System;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// The label tool: the user clicks an object (of the kinds <see cref="DetectionArgs"/> lets
	/// through), is asked for the text, and the label (a <see cref="BChildTextLabel"/> with the
	/// registered label defaults) is attached to the object at the clicked point; it then follows
	/// the object. The click handlers of the main window start it and edit the label defaults.
	/// </summary>
	public class TextLabelTool : ToolChooseObject
	{
		private static readonly ObjectDetectionArgs defaultDetectionArgs = new ObjectDetectionArgs();

		public TextLabelTool(Document doc, BFoil foil)
			: base(doc, foil, ResourceHelper.GetString("Text.InsertLabel.UndoText"))
		{
			this.detectionArgs.IncludeTypes.AddRange(defaultDetectionArgs.IncludeTypes);
			this.detectionArgs.IgnoreTypes.AddRange(defaultDetectionArgs.IgnoreTypes);
			this.detectionArgs.IgnoreTypes.Add(typeof(BText));
			this.detectionArgs.ActiveFoil = foil;
		}

		/// <summary>
		/// The kinds of object labels are (not) attached to; plug-ins add the kinds they exclude.
		/// </summary>
		public static ObjectDetectionArgs DetectionArgs
		{
			get { return defaultDetectionArgs; }
		}

		/// <summary>
		/// Starts the label tool in the view's document.
		/// </summary>
		public static void OnTextLabelHowLineClick(IView view)
		{
			if (view == null || !view.IsGraphicView || view.Document == null)
			{
				return;
			}
			view.Document.ToolStack.Push(new TextLabelTool(view.Document, view.ActiveFoil), true);
		}

		/// <summary>
		/// Edits the defaults of new labels.
		/// </summary>
		public static void OnTextLabelRightClick(IView view)
		{
			try
			{
				TextTool.EditTextDefaults(TextTool.GetDefaultTextProperties(typeof(BChildTextLabel)));
			}
			catch (Exception ex)
			{
				Logging.Log("TextLabelTool.OnTextLabelRightClick", ex.Message);
			}
		}

		/// <summary>
		/// A click on an object asks for the text and attaches the label there; the tool goes on
		/// with the next label.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			BaseObject parentObject = this.resultingObject as BaseObject;
			if (result != Result.Object || parentObject == null)
			{
				return result;
			}

			string text = TextTool.AskText(string.Empty);
			if (string.IsNullOrEmpty(text))
			{
				return Result.GoOn;
			}

			TextProperties props = new TextProperties(TextTool.GetDefaultTextProperties(typeof(BChildTextLabel)));
			props.Text = text;
			IView view = this.currentViewMap != null ? this.currentViewMap.View : null;
			BChildTextLabel label = new BChildTextLabel(this.document, parentObject, view, props);
			if (!(parentObject is IChildTextProvider))
			{
				label.Transformation.MoveTo(new Vector3(this.currentPoint));
			}
			this.document.Insert(label, this.foil ?? this.document.FoilShell, this.undoText);
			this.resultingObject = label;
			return Result.GoOn;
		}
	}
}
