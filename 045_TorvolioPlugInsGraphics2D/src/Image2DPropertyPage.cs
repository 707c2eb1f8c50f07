using System;
using System.Linq;
using Torvolio.CyMath;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using System.Windows.Forms;
using System.Drawing;

namespace Torvolio.PlugIns.Graphics2D
{
	/// <summary>
	/// Class for the image tool property page
	/// </summary>
	public partial class Image2DPropertyPage : CyUserDialogPage
	{
		public Image2DPropertyPage()
		{
			this.InitializeComponent();
		}

		#region overriden methods
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Called after the dialog page was created and the dialog page will be
		/// displayed. Overwrite this method if you need to do any kind of 
		/// initializations before the dialog page will be shown.
		/// </summary>
		/// <param name="sender">The object which initiated this event.</param>
		/// <param name="e">Event arguments used to set various initialization options.</param>
		protected override void OnInitDialogPage(object sender, Torvolio.CyGUI.Base.CyInitDialogEventArgs e)
		{
			// Data can be any properties object. Only Filled2DProperties carry the line and fill
			// settings the previews show, so for other types the previews stay unbound.
			Filled2DProperties properties = base.Data as Filled2DProperties;
			if(properties != null)
			{
				this.prvLineProperties.LineProperties = properties.LineProps;
				this.prvFillProperties.FillProperties = properties.FillProps;
			}
			// The previews are bound before the base handler runs, so anything it triggers already
			// finds them set.
			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Called when the control elements are requested to be updated according
		/// to the dialog data or vice versa.
		/// In this case, the control elements will get the properties from the
		/// data-object for this dialog page.
		/// When starting to create the control elements, initialize() calls this
		/// method to let all pages update the control elements according to the
		/// current data-objects.
		/// </summary>
		/// <param name="updateDialogData">
		/// If true, the control elements input will be transfered to the data-object;
		/// if false, the data-object will be used to set the control elements properties.
		/// </param>
		/// <returns>
		/// If subclassing this routine, use the return value to notify the
		/// calling code if the dialog data has been changed. To force a certain
		/// command being executed &quot;endable&quot; for the command manager, the
		/// pages can use the specific commands methods.
		/// </returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// This is a re-entry guard. Writing the editors and radio buttons below raises their
			// change events, and the radio handlers return early while this flag is set.
			if(this.updatingDialogData == true)
			{
				return UpdateDialogDataResult.None;
			}
			Image2DProperties image2DProps = this.Data as Image2DProperties;
			// Returning Error here happens before the flag is set, so later calls still run
			// normally.
			if(image2DProps == null)
			{
				// no properties!
				return UpdateDialogDataResult.Error;
			}
			this.updatingDialogData = true;
			UpdateDialogDataResult result;
			if(updateDialogData == false)
			{
				// This direction copies data to the controls. The two radio buttons are always set
				// as opposite states of KeepWidth.
				this.numWidth.Value = (double)image2DProps.Width;
				this.numHeight.Value = (double)image2DProps.Height;
				this.chkKeepAspectRatio.Checked = image2DProps.KeepAspectRatio;
				this.optKeepWidth.Checked = image2DProps.KeepWidth;
				this.optKeepHeight.Checked = !image2DProps.KeepWidth;

				result = UpdateDialogDataResult.DoData;
			}
			else
			{
				// This direction copies controls to the data. It returns PageRestart rather than
				// DoData.
				image2DProps.Width = this.numWidth.Value;
				image2DProps.Height = this.numHeight.Value;
				image2DProps.KeepAspectRatio = this.chkKeepAspectRatio.Checked;
				image2DProps.KeepWidth = this.optKeepWidth.Checked;
				result = UpdateDialogDataResult.PageRestart;
			}
			// udjust witdh / height if we keep the aspect ratio
			if(ResizeImageProps(image2DProps) == true)
			{
				// This runs in both directions. With the aspect ratio kept, the typed width or
				// height is replaced by the derived value, e.g. width 40 with ratio 2 shows height
				// 20.
				this.numWidth.Value = (double)image2DProps.Width;
				this.numHeight.Value = (double)image2DProps.Height;
			}
			// Enabling follows the stored flags after resizing, not the raw control state.
			SetupEditors(image2DProps);
			this.updatingDialogData = false;
			return result;
		}
		#endregion // overriden methods

		#region event handlers
		/// <summary>
		/// Handles checking of the width/height exclude radiobuttons
		/// according to the changes of the keep width checkbox.
		/// </summary>
		/// <param name="sender">The object which initiated this event.</param>
		/// <param name="e">Event args object holding some information about this event.</param>
		private void OnKeepWidthCheckChanged(object sender, EventArgs e)
		{
			// This is ignored while the page writes the controls itself. The flag is also set
			// around the partner change so the partner's handler does not notify a second time.
			if(this.updatingDialogData == true)
			{
				return;
			}
			this.updatingDialogData = true;
			// The two options are kept mutually exclusive here: checking one unchecks the other.
			this.optKeepHeight.Checked = (this.optKeepWidth.Checked == false);
			this.updatingDialogData = false;

			// notify that the page needs to be updated
			this.OnDialogPageChanged(this.optKeepWidth, null);
		}

		/// <summary>
		/// Handles checking of the width/height exclude radiobuttons
		/// according to the changes of the keep height checkbox.
		/// </summary>
		/// <param name="sender">The object which initiated this event.</param>
		/// <param name="e">Event args object holding some information about this event.</param>
		private void OnKeepHeightCheckChanged(object sender, EventArgs e)
		{
			// This mirrors OnKeepWidthCheckChanged with the roles swapped.
			if(this.updatingDialogData == true)
			{
				return;
			}
			this.updatingDialogData = true;
			this.optKeepWidth.Checked = (this.optKeepHeight.Checked == false);
			this.updatingDialogData = false;
			// notify that the page needs to be updated
			this.OnDialogPageChanged(this.optKeepHeight, null);
		}

		/// <summary>
		/// Handler for the FillPropertyChanged event
		/// </summary>
		/// <param name="sender">The object which initiated this event.</param>
		/// <param name="e">Event args object holding some information about this event.</param>
		private void OnFillPropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			this.OnNonVisualParamChanged(sender, e);
			// A repaint is forced so the preview shape picks up the new brush.
			this.previewPanel.Invalidate();
		}

		/// <summary>
		/// Handler for the LinePropertyChanged event
		/// </summary>
		/// <param name="sender">The object which initiated this event.</param>
		/// <param name="e">Event args object holding some information about this event.</param>
		private void OnLinePropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			this.OnNonVisualParamChanged(sender, e);
			// A repaint is forced so the preview outline picks up the new pen.
			this.previewPanel.Invalidate();
		}

		/// <summary>
		/// Called when the preview panel is being repainted
		/// </summary>
		/// <param name="sender">The object which initiated this event.</param>
		/// <param name="e">Event args object holding some information about this event.</param>
		private void OnPreviewPanelPaint(object sender, PaintEventArgs e)
		{
			// Nothing is drawn for data that is not Filled2DProperties, or for shape types outside
			// the switches.
			Filled2DProperties shape = this.Data as Filled2DProperties;			
			if(shape == null)
			{
				return;
			}
			Graphics g = e.Graphics;
			RectangleF bounds = this.previewPanel.ClientRectangle;
			// The fill uses an 11 pixel inset and the outline a 10 pixel inset, so the fill sits
			// one pixel inside the border. With bounds 100 wide, the fill is 78 and the outline
			// 80.
			using(Brush brush = this.prvFillProperties.FillProperties.CreateBrush())
			{
				if(brush != null)
				{
					switch(shape.Filled2DType)
					{
						case Filled2DType.Rectangle:
							g.FillRectangle(brush, bounds.Left + 11, bounds.Top + 11, bounds.Width - 22, bounds.Height - 22);
							break;
						case Filled2DType.Arrow:
							// draw a horizontal arrow
							int left = (int)bounds.Left;
							int top = (int)bounds.Top;
							int height = (int)bounds.Height;
							int width = (int)bounds.Width;
							// Every fill vertex is one pixel inside the outline vertex. For a 100
							// by 60 panel, the inner corner is (49, 29) for the fill and (50, 30)
							// for the outline.
							Point[] polygon = new Point[]{new Point(left + 11, top + 11), new Point(left + 11, top + height -11),
															 new Point(left + width/2 -1, top + height - 11), 
															 new Point(left + width/2 -1, top + height/2 -1),
															 new Point(left + width -11, top + height/2 -1), 
															 new Point(left + width -11, top + 11)};
							g.FillPolygon(brush, polygon);
							break;
						case Filled2DType.Circle:
							// The diameter comes from the shorter side, centred in the panel. For
							// 120 by 80 the fill diameter is 58, placed at (31, 11).
							int diameter = (int)bounds.Width - 22;
							if(bounds.Height < bounds.Width)
							{
								diameter = (int)bounds.Height - 22;
							}
							Point center = new Point((int)bounds.Left + (int)bounds.Width/2, (int)bounds.Top + (int)bounds.Height/2);
							g.FillEllipse(brush, center.X - diameter/2, center.Y - diameter/2, diameter, diameter);
							break;
						case Filled2DType.Ellipse:
							g.FillEllipse(brush, bounds.Left + 11, bounds.Top + 11, bounds.Width - 22, bounds.Height - 22);
							break;
						case Filled2DType.Pie:
							// In GDI+ angles run clockwise from the x axis, so the slice starts at
							// 45 degrees and sweeps 145 degrees.
							g.FillPie(brush, bounds.Left + 11, bounds.Top + 11, bounds.Width - 22, bounds.Height - 22, 45, 145);
							break;
					}
				}
			}
			using(Pen pen = this.prvLineProperties.LineProperties.CreatePen(g))
			{
				// Without a pen only the outline is skipped; the fill has already been drawn.
				if(pen == null)
				{
					return;
				}
				switch(shape.Filled2DType)
				{
					case Filled2DType.Rectangle:
						g.DrawRectangle(pen, bounds.Left + 10, bounds.Top + 10, bounds.Width - 20, bounds.Height - 20);
						break;
					case Filled2DType.Arrow:
						// draw a horizontal arrow
						int left = (int)bounds.Left;
						int top = (int)bounds.Top;
						int height = (int)bounds.Height;
						int width = (int)bounds.Width;
						Point[] polygon = new Point[]{new Point(left + 10, top + 10), new Point(left + 10, top + height -10),
														 new Point(left + width/2, top + height - 10), 
														 new Point(left + width/2, top + height/2),
														 new Point(left + width -10, top + height/2), 
														 new Point(left + width -10, top + 10)};
						g.DrawPolygon(pen, polygon);
						break;
					case Filled2DType.Circle:
						int diameter = (int)bounds.Width - 20;
						if(bounds.Height < bounds.Width)
						{
							diameter = (int)bounds.Height - 20;
						}
						Point center = new Point((int)bounds.Left + (int)bounds.Width/2, (int)bounds.Top + (int)bounds.Height/2);
						g.DrawEllipse(pen, center.X - diameter/2, center.Y - diameter/2, diameter, diameter);
						break;
					case Filled2DType.Ellipse:
						g.DrawEllipse(pen, bounds.Left + 10, bounds.Top + 10, bounds.Width - 20, bounds.Height - 20);
						break;
					case Filled2DType.Pie:
						g.DrawPie(pen, bounds.Left + 10, bounds.Top + 10, bounds.Width - 20, bounds.Height - 20, 45, 145);
						break;
				}
			}
		}
		#endregion // event handlers

		#region others methods
		/// <summary>
		/// Disable/enable width and height fields according to the
		/// KeepAspectRatio setting.
		/// </summary>
		/// <param name="imageProps">The specified Image2DProperties to be updated.</param>
		private void SetupEditors(Image2DProperties imageProps)
		{
			// With the ratio kept, only the leading dimension is editable and the other is
			// derived. Without it, both are editable and the width/height choice is disabled.
			if(imageProps != null && imageProps.KeepAspectRatio == true)
			{
				this.numWidth.Enabled = imageProps.KeepWidth;
				this.numHeight.Enabled = !imageProps.KeepWidth;
				this.optKeepWidth.Enabled = true;
				this.optKeepHeight.Enabled = true;
			}
			else 
			{
				this.numWidth.Enabled = true;
				this.numHeight.Enabled = true;
				this.optKeepWidth.Enabled = false;
				this.optKeepHeight.Enabled = false;
			}
		}

		/// <summary>
		/// Re-calculate the image width/height according to apect-ratio flags.
		/// </summary>
		/// <param name="imageProps">The specified Image2DProperties to be updated.</param>
		/// <returns>true if the image properties changed.</returns>
		private static bool ResizeImageProps(Image2DProperties imageProps)
		{
			// Sizes are untouched when the ratio is not kept. Otherwise true is returned even if
			// the values come out unchanged.
			if(imageProps == null || imageProps.KeepAspectRatio == false)
			{
				return false;
			}
			if(imageProps.KeepWidth == true)
			{
				// The ratio acts as width over height. Width 40 with ratio 2 gives height 20, and
				// the other branch gives width 40 from height 20.
				imageProps.Height = imageProps.Width / imageProps.FillProps.GetImageAspectRatio();
			}
			else
			{
				imageProps.Width = imageProps.Height * imageProps.FillProps.GetImageAspectRatio();
			}
			return true;
		}
		#endregion // others methods
	}
}
