/*
 * Edits an arrow's shaft width and arrowhead width and height through three numeric editors, and
 * shows a live preview of the arrow using the chosen fill and line styles. OnInitDialogPage takes
 * the page's Data as BaseArrowProperties and gives its line and fill objects to the two preview
 * controls. UpdateDialogData then copies values between the editors and that object, in the
 * direction its flag selects. Edits in the editors are reported as page changes. Style changes in
 * the previews repaint the preview panel, whose paint handler fills a seven-point arrow polygon
 * and then outlines it with the pen.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.PlugIns.Graphics2D.Arrows
{
	/// <summary>
	/// Dialog page for Properties view with arrow's properties
	/// </summary>
	public class ArrowPropertiesPage : CyUserDialogPage
	{
		/// <summary>
		/// Arrow settings being edited; assigned from Data in OnInitDialogPage and read or written
		/// by UpdateDialogData.
		/// </summary>
		private BaseArrowProperties m_ArrowProperties = null;

		#region Variables for the controls

		private System.ComponentModel.IContainer components = null;
		private Torvolio.CyGUI.Controls.NumericEditor numHeightArrowHead;
		private Label label1;
		private Torvolio.CyGUI.Controls.NumericEditor numWidthArrowHead;
		private Label lblArrowWidth;
		private Torvolio.CyGUI.Controls.NumericEditor numArrowWidth;
		private Label lblHeightArrowHead;

		private System.Windows.Forms.GroupBox grpFillProps;
		private System.Windows.Forms.Panel previewPanel;
		private System.Windows.Forms.Label lblLocationFilling;
		private System.Windows.Forms.Label lblBorder;
		private Torvolio.CyCore.Graphics2D.FillPropertiesPreview prvArrowFillProperties;
		private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvArrowLineProperties;
		#endregion

		public ArrowPropertiesPage()
		{
			this.InitializeComponent();
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// The as-cast gives null for any other Data type, and the previews then keep the
			// property objects they already had.
			this.m_ArrowProperties = this.Data as BaseArrowProperties;
			if (m_ArrowProperties != null)
			{
				this.prvArrowLineProperties.LineProperties = this.m_ArrowProperties.LineProps;
				this.prvArrowFillProperties.FillProperties = this.m_ArrowProperties.FillProps;
			}
			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard: a nested call made while an update is running returns Unchanged
			// without touching the data or the editors.
			if(this.updatingDialogData) return(UpdateDialogDataResult.Unchanged);
			this.updatingDialogData = true;
			UpdateDialogDataResult ret;
			// True copies editor values into the arrow properties and reports UpdatedDataOK; false
			// loads the editors from the properties and reports DataOK.
			if(updateDialogData)
			{
                this.m_ArrowProperties.Width = this.numArrowWidth.Value;
                this.m_ArrowProperties.WidthArrowHead = this.numWidthArrowHead.Value;
                this.m_ArrowProperties.HeightArrowHead = this.numHeightArrowHead.Value;
                ret = UpdateDialogDataResult.UpdatedDataOK;
			}
			else
			{
                this.numWidthArrowHead.Value = this.m_ArrowProperties.WidthArrowHead;
                this.numHeightArrowHead.Value = this.m_ArrowProperties.HeightArrowHead;
                this.numArrowWidth.Value = this.m_ArrowProperties.Width;
                ret = UpdateDialogDataResult.DataOK;
            }
			this.updatingDialogData = false;

			return ret;
		}

		private void OnRedrawControl(object Sender, PaintEventArgs e)
		{
			Graphics g = e.Graphics;

			// Projecting relations
			System.Drawing.RectangleF bounds = this.previewPanel.ClientRectangle;

			// A null brush skips only the fill, and the outline below is still drawn.
			Brush brush = this.prvArrowFillProperties.FillProperties.CreateBrush();

			if (brush != null)
			{
				// Transformable brushes are fitted to the panel inset by 11 pixels on every side,
				// so a 200x100 client area gives a 178x78 rectangle at (11,11).
				if (this.prvArrowFillProperties.FillProperties.IsTransformableBrush(brush))
				{
					Rectangle dstRect = new(
						(int)(bounds.Left) + 11,
						(int)(bounds.Top) + 11,
						(int)(bounds.Width) - 22,
						(int)(bounds.Height) - 22);

					this.prvArrowFillProperties.FillProperties.TransformBrush(brush, dstRect);
				}

				using (brush)
				{
					int x = (int)(bounds.Left);
					int y = (int)(bounds.Top);
					int h = (int)bounds.Height;
					int w = (int)bounds.Width;

					// Shaft runs from x+11 to x+3w/4 with half-height 11 around the vertical
					// centre, and the head widens to half-height 33 with its tip at x+7w/8; for
					// w=200, h=100 at the origin the points are (11,61), (11,39), (150,39),
					// (150,17), (175,50), (150,83), (150,61).
					System.Drawing.Point[] polyPoints = new System.Drawing.Point[7];
					polyPoints[0] = new System.Drawing.Point(  x + 11, y + 11 + h/2);
					polyPoints[1] = new System.Drawing.Point(  x + 11, y -  11 + h/2);
					polyPoints[2] = new System.Drawing.Point(  x + 3*w/4 , y -  11 + h/2);
					polyPoints[3] = new System.Drawing.Point(  x + 3*w/4 , y - 33 + h/2);
					polyPoints[4] = new System.Drawing.Point(  w/8 + x + 3*w/4 , y +  h/2);
					polyPoints[5] = new System.Drawing.Point(  x + 3*w/4 , y + 33 + h/2);
					polyPoints[6] = new System.Drawing.Point(  x + 3*w/4 , 11 + y + h/2);


					g.FillPolygon(brush, polyPoints);
				}
			}

			// The outline uses the same shape grown by one pixel (x+10, half-heights 12 and 34,
			// shaft end one pixel left) so the stroke sits around the fill, and it shares the
			// fill's tip; nothing is outlined if no pen is created.
			Pen pen = this.prvArrowLineProperties.LineProperties.CreatePen(g);
			if (pen == null) return;

			using (pen)
			{
				int x = (int)(bounds.Left);
				int y = (int)(bounds.Top);
				int h = (int)bounds.Height;
				int w = (int)bounds.Width;

				System.Drawing.Point[] polyPoints = new System.Drawing.Point[7];
				polyPoints[0] = new System.Drawing.Point(  x + 10, y + 12 + h/2);
				polyPoints[1] = new System.Drawing.Point(  x + 10, y - 12 + h/2);
				polyPoints[2] = new System.Drawing.Point(  x + 3*w/4   - 1, y - 12 + h/2);
				polyPoints[3] = new System.Drawing.Point(  x + 3*w/4   - 1, y - 34 + h/2);
				polyPoints[4] = new System.Drawing.Point(  w/8 + x + 3*w/4 , y +  h/2);
				polyPoints[5] = new System.Drawing.Point(  x + 3*w/4   - 1, y + 34 + h/2);
				polyPoints[6] = new System.Drawing.Point(  x + 3*w/4   - 1, 12 + y + h/2);


				g.DrawPolygon(pen, polyPoints);
			}
		}

		/// <summary>
		/// Invalidating the panel makes OnRedrawControl run again with the new line style.
		/// </summary>
		private void OnLineStyleChanged(object sender, PropertiesPreviewEventArgs e)
		{
			this.previewPanel.Invalidate();
		}

		/// <summary>
		/// Repaints the preview so the arrow is refilled with the new fill settings.
		/// </summary>
		private void OnFillPropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			this.previewPanel.Invalidate();
		}

		/// <summary>
		/// Writes the width to the application-wide arrow properties registered for BaseArrow with
		/// id 0, not to m_ArrowProperties, and does nothing when no such entry is found.
		/// </summary>
		private void OnWidth_Changed(object sender, System.EventArgs e)
		{
			if (Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseArrow), 0)?.GetTypedObject(typeof(BaseArrowProperties)) is BaseArrowProperties baseArrowProps)
			{
				baseArrowProps.Width = (double)this.numArrowWidth.Value;
			}
		}

		/// <summary>
		/// Every in-progress editor change is reported as a change of the page.
		/// </summary>
		private void OnValueChanging(object sender, EventArgs e)
		{
			this.OnDialogPageChanged(sender, e);
		}
		
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(this.components != null)
				{
					this.components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// All labels, editors, the preview panel and both preview controls sit inside
		/// grpFillProps; the three editors are length editors without drop-downs and report
		/// ValueChanging, while the panel's Paint event goes to OnRedrawControl.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ArrowPropertiesPage));
			this.grpFillProps = new GroupBox();
			this.lblHeightArrowHead = new Label();
			this.numHeightArrowHead = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label1 = new Label();
			this.numWidthArrowHead = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblArrowWidth = new Label();
			this.numArrowWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.previewPanel = new System.Windows.Forms.Panel();
			this.prvArrowFillProperties = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
			this.prvArrowLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.lblLocationFilling = new System.Windows.Forms.Label();
			this.lblBorder = new System.Windows.Forms.Label();
			this.grpFillProps.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHeightArrowHead)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidthArrowHead)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numArrowWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpFillProps
			// 
			this.grpFillProps.Controls.Add(this.lblHeightArrowHead);
			this.grpFillProps.Controls.Add(this.numHeightArrowHead);
			this.grpFillProps.Controls.Add(this.label1);
			this.grpFillProps.Controls.Add(this.numWidthArrowHead);
			this.grpFillProps.Controls.Add(this.lblArrowWidth);
			this.grpFillProps.Controls.Add(this.numArrowWidth);
			this.grpFillProps.Controls.Add(this.previewPanel);
			this.grpFillProps.Controls.Add(this.prvArrowFillProperties);
			this.grpFillProps.Controls.Add(this.prvArrowLineProperties);
			this.grpFillProps.Controls.Add(this.lblLocationFilling);
			this.grpFillProps.Controls.Add(this.lblBorder);
			resources.ApplyResources(this.grpFillProps, "grpFillProps");
			this.grpFillProps.Name = "grpFillProps";
			this.grpFillProps.TabStop = false;
			// 
			// lblHeightArrowHead
			// 
			resources.ApplyResources(this.lblHeightArrowHead, "lblHeightArrowHead");
			this.lblHeightArrowHead.Name = "lblHeightArrowHead";
			// 
			// numHeightArrowHead
			// 
			this.numHeightArrowHead.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeightArrowHead, "numHeightArrowHead");
			this.numHeightArrowHead.Name = "numHeightArrowHead";
			this.numHeightArrowHead.ShowNumericDropDown = false;
			this.numHeightArrowHead.ValueType = NumericValueType.Length;
			this.numHeightArrowHead.ValueChanging += new System.EventHandler(this.OnValueChanging);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// numWidthArrowHead
			// 
			this.numWidthArrowHead.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numWidthArrowHead, "numWidthArrowHead");
			this.numWidthArrowHead.Name = "numWidthArrowHead";
			this.numWidthArrowHead.ShowNumericDropDown = false;
			this.numWidthArrowHead.ValueType = NumericValueType.Length;
			this.numWidthArrowHead.ValueChanging += new System.EventHandler(this.OnValueChanging);
			// 
			// lblArrowWidth
			// 
			resources.ApplyResources(this.lblArrowWidth, "lblArrowWidth");
			this.lblArrowWidth.Name = "lblArrowWidth";
			// 
			// numArrowWidth
			// 
			this.numArrowWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numArrowWidth, "numArrowWidth");
			this.numArrowWidth.Name = "numArrowWidth";
			this.numArrowWidth.ShowNumericDropDown = false;
			this.numArrowWidth.ValueType = NumericValueType.Length;
			this.numArrowWidth.ValueChanging += new System.EventHandler(this.OnValueChanging);
			// 
			// previewPanel
			// 
			this.previewPanel.BackColor = System.Drawing.Color.White;
			this.previewPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources(this.previewPanel, "previewPanel");
			this.previewPanel.Name = "previewPanel";
			this.previewPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.OnRedrawControl);
			// 
			// prvArrowFillProperties
			// 
			this.prvArrowFillProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			this.prvArrowFillProperties.FillProperties = null;
			resources.ApplyResources(this.prvArrowFillProperties, "prvArrowFillProperties");
			this.prvArrowFillProperties.Name = "prvArrowFillProperties";
			this.prvArrowFillProperties.PropertiesChanged += new PropertiesChangedEventHandler(this.OnFillPropertiesChanged);
			// 
			// prvArrowLineProperties
			// 
			this.prvArrowLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvArrowLineProperties, "prvArrowLineProperties");
			this.prvArrowLineProperties.Name = "prvArrowLineProperties";
			this.prvArrowLineProperties.PropertiesChanged += new PropertiesChangedEventHandler(this.OnLineStyleChanged);
			// 
			// lblLocationFilling
			// 
			resources.ApplyResources(this.lblLocationFilling, "lblLocationFilling");
			this.lblLocationFilling.Name = "lblLocationFilling";
			// 
			// lblBorder
			// 
			resources.ApplyResources(this.lblBorder, "lblBorder");
			this.lblBorder.Name = "lblBorder";
			// 
			// ArrowPropertiesPage
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.grpFillProps);
			this.Name = "ArrowPropertiesPage";
			this.grpFillProps.ResumeLayout(false);
			this.grpFillProps.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHeightArrowHead)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidthArrowHead)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numArrowWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
	}
}
