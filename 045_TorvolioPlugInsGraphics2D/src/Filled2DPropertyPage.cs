/*
 * A dialog page for a filled 2D shape's properties. When the page opens, it binds the fill and
 * border preview controls to the shape's data and works out an area to show for each shape kind.
 * It also enables or disables the dimension fields. UpdateDialogData copies width, height and
 * segment count between the controls and the data in either direction, guarded by the
 * updatingDialogData flag. The preview panel paints the current shape type with the chosen brush
 * and pen, and a triangle's width and height editors recompute each other.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Dialogs;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.PlugIns.Graphics2D {
	/// <preliminary/>
	public class Filled2DPropertyPage : CyUserDialogPage {
		private System.Windows.Forms.GroupBox grpFillProps;
		private System.Windows.Forms.Panel previewPanel;
		private Torvolio.CyCore.Graphics2D.FillPropertiesPreview prvFillProperties;
		private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
		private System.Windows.Forms.Label lblFilling;
		private System.Windows.Forms.Label lblBorder;
		private System.Windows.Forms.GroupBox grpDimensions;
		private System.Windows.Forms.Label lblHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numWidth;
		private System.Windows.Forms.Label lblWidth;
		private System.Windows.Forms.Label lblSegments;
		private Torvolio.CyGUI.Controls.NumericEditor numSegments;
		private System.Windows.Forms.Label lblArea;
		private Torvolio.CyGUI.Controls.NumericEditor numArea;
		private readonly System.ComponentModel.Container components = null;
		/// <summary>
		/// Set in OnInitDialogPage; while it is null, UpdateDialogData returns Failed and the width
		/// and height handlers do nothing.
		/// </summary>
		private Filled2DProperties data;


		#region Construction & Destruction

		/// <exclude/>
		public Filled2DPropertyPage() {
			InitializeComponent();
		}

		/// <exclude/>
		protected override void Dispose( bool disposing ) {
			if( disposing && components != null ) {
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Overrides
		/// <exclude/>
		protected override void OnInitDialogPage( object sender, CyInitDialogEventArgs e ) {
			// If Data is not a Filled2DProperties, data becomes null and all setup below is
			// skipped.
			data = Data as Filled2DProperties;
			if( data != null ) {
				prvLineProperties.LineProperties = data.LineProps;
				prvFillProperties.FillProperties = data.FillProps;
			}
			base.OnInitDialogPage( sender, e );

			// Disable components based on type
			if( data != null ) {
				BaseCircle circ = data.Parent as BaseCircle;
				BasePoly bpoly = data.Parent as BasePoly;
				BaseRect brect = data.Parent as BaseRect;
				BaseEllipse bell = data.Parent as BaseEllipse;
				BaseTriangle btri = data.Parent as BaseTriangle;
				// Area stays 0.0 when the parent matches none of the shape types below, or is a
				// polygon with no Polygon; lblArea is then disabled.
				double area = 0.0;
				if( circ != null ) {
					// Above 15 segments the circle's exact area is used. With 15 or fewer, the
					// area is that of the polygon Discretize builds with that segment count.
					if( circ.Props2D.NumSegments > 15 ) {
						area = circ.Circle.Radius * circ.Circle.Radius * Math.PI;
					} else {
						area = circ.Circle.Discretize( circ.Props2D.NumSegments, true ).Area;
					}
				} else if( brect != null ) {
					// A null rounded rectangle falls back to plain width times height; for
					// example, 3 by 2 gives 6.
					Poly3 rounded_rect = brect.CreateRoundedRect();
					if( rounded_rect != null ) {
						area = rounded_rect.Area;
					} else {
						area = brect.Width * brect.Height;
					}
				} else if( bpoly != null && bpoly.Polygon != null ) {
					area = bpoly.Polygon.Area;
				} else if( btri != null ) {
					area = btri.Triangle.CreatePolygon().Area;
				} else if( bell != null ) {
					// Same threshold as for the circle, written as fewer than 16 rather than more
					// than 15.
					if( bell.Props2D.NumSegments < 16 ) {
						area = bell.Ellipse.Discretize( bell.Props2D.NumSegments, true ).Area;
					} else {
						area = bell.RadiusX * bell.RadiusY * Math.PI;
					}
				}

				// Filling is enabled for every non-polygon shape, but for a polygon only when it
				// exists and is closed.
				prvFillProperties.Enabled = ( bpoly == null || ( bpoly.Polygon != null && bpoly.Polygon.Closed ) );
				lblFilling.Enabled = ( bpoly == null || ( bpoly.Polygon != null && bpoly.Polygon.Closed ) );
				lblFilling.Enabled = ( bpoly == null || ( bpoly.Polygon != null && bpoly.Polygon.Closed ) );

				// Only the label is disabled for a near-zero area; numArea still receives the
				// value.
				lblArea.Enabled = !Util.NearEqual( area, 0.0 );
				numArea.Value = area;

				// Height is editable for every non-circle shape, and for a circle only when its
				// Filled2DType is Circle.
				numHeight.Enabled = ( circ == null || data.Filled2DType == Filled2DType.Circle );
				lblHeight.Enabled = ( circ == null || data.Filled2DType == Filled2DType.Circle );

				bool seg = ( data.Filled2DType == Filled2DType.Pie
					|| data.Filled2DType == Filled2DType.Circle
					|| data.Filled2DType == Filled2DType.Ellipse );

				numSegments.Enabled = seg;
				lblSegments.Enabled = seg;
				// When segments are not editable, a rectangle shows 4 and a polygon shows its edge
				// count. Any other shape keeps the previous value.
				if( !numSegments.Enabled ) {
					if( brect != null ) {
						numSegments.Value = 4.0;
					} else if( bpoly != null && bpoly.Polygon != null ) {
						numSegments.Value = bpoly.Polygon.EdgeCount;
					}
				}
			}
		}
		/// <exclude/>
		protected override UpdateDialogDataResult UpdateDialogData( bool updateDialogData ) {
			// Re-entrancy guard: while an update is in progress, nested calls report success
			// without touching anything. The width and height handlers check the same flag.
			if( updatingDialogData ) {
				return UpdateDialogDataResult.UpdatedOk;
			}
			if( data == null ) {
				return UpdateDialogDataResult.Failed;
			}
			updatingDialogData = true;
			UpdateDialogDataResult result;
			// False copies data into the controls, and true writes the controls back into data.
			// The segment count is truncated to int, so 7.9 becomes 7.
			if( updateDialogData == false ) {
				numWidth.Value = data.Width;
				numHeight.Value = data.Height;
				numSegments.Value = data.NumSegments;
				result = UpdateDialogDataResult.UpdateSuccessfulContinueUpdate;
			} else {
				data.Width = numWidth.Value;
				data.Height = numHeight.Value;
				data.NumSegments = ( int ) numSegments.Value;
				result = UpdateDialogDataResult.UpdateSuccessful;
			}
			updatingDialogData = false;

			return result;
		}
		/// <summary>
		/// Forwards the change, then invalidates the panel so previewPanel_Paint redraws with the
		/// new settings.
		/// </summary>
		private void prvFillProperties_NonVisualParamChanging( object sender, PropertiesPreviewEventArgs e ) {
			this.OnNonVisualParamChanged( sender, e );
			previewPanel.Invalidate();
		}
		private void prvLineProperties_NonVisualParamChanging( object sender, PropertiesPreviewEventArgs e ) {
			this.OnNonVisualParamChanged( sender, e );
			previewPanel.Invalidate();
		}
		private void previewPanel_Paint( object sender, PaintEventArgs e ) {
			// Reads Data again rather than the field, so painting works even before the field is
			// assigned.
			Filled2DProperties data = Data as Filled2DProperties;
			if( data == null ) {
				return;
			}
			Graphics g = e.Graphics;
			// The fill is inset 11 px and the border 10 px, so the fill sits just inside the
			// border. For a 200 x 100 panel the fill rectangle is (11, 11, 178, 78) and the border
			// (10, 10, 180, 80).
			RectangleF rect = previewPanel.ClientRectangle;
			// A null brush skips only the fill; the border is still drawn below.
			Brush brush = prvFillProperties.FillProperties.CreateBrush();
			if( brush != null ) {
				if( prvFillProperties.FillProperties.IsTransformableBrush( brush ) ) {
					// A transformable brush is fitted to the same 11 px inset rectangle the fill
					// uses.
					Rectangle clip_rect = new Rectangle( ( int ) rect.Left + 11, ( int ) rect.Top + 11, ( int ) rect.Width - 22, ( int ) rect.Height - 22 );
					prvFillProperties.FillProperties.TransformBrush( brush, clip_rect );
				}
				using( brush ) {
					switch( data.Filled2DType ) {
					case Filled2DType.Rectangle:
						Rectangle rect1 = new Rectangle( ( int ) rect.Left + 11, ( int ) rect.Top + 11, ( int ) rect.Width - 22, ( int ) rect.Height - 22 );
						g.FillRectangle( brush, rect1 );
						break;
					case Filled2DType.Polygon:
						int l = ( int ) rect.Left;
						int t = ( int ) rect.Top;
						int h = ( int ) rect.Height;
						int w = ( int ) rect.Width;
						// An L-shaped outline with six vertices. On a 200 by 100 panel at the
						// origin: (11,11), (11,89), (99,89), (99,49), (189,49), (189,11).
						Point[] points = new Point[] {
									new Point(l+11,t+11),
									new Point(l+11,t+h-11),
									new Point(l+w/2-1,t+h-11),
									new Point(l+w/2-1,t+h/2-1),
									new Point(l+w-11,t+h/2-1),
									new Point(l+w-11,t+11),
								};
						g.FillPolygon( brush, points );
						break;
					case Filled2DType.Circle:
						// The diameter is the shorter panel side minus 22, centred in the panel.
						// For 200 by 100, the diameter is 78, the centre is (100,50) and the
						// bounding square starts at (61,11).
						int rad = ( int ) rect.Width - 22;
						if( rect.Height < rect.Width ) {
							rad = ( int ) rect.Height - 22;
						}
						Point cent = new Point( ( int ) rect.Left + ( int ) rect.Width / 2, ( int ) rect.Top + ( int ) rect.Height / 2 );
						g.FillEllipse( brush, cent.X - rad / 2, cent.Y - rad / 2, rad, rad );
						break;
					case Filled2DType.Ellipse:
						g.FillEllipse( brush, rect.Left + 11f, rect.Top + 11f, rect.Width - 22f, rect.Height - 22f );
						break;
					case Filled2DType.Pie:
						// GDI+ angles run clockwise from the positive x-axis, so the slice starts
						// at 45 degrees and sweeps 145 degrees.
						g.FillPie( brush, rect.Left + 11f, rect.Top + 11f, rect.Width - 22f, rect.Height - 22f, 45f, 145f );
						break;
					case Filled2DType.Triangle:
					// Unlike the other shapes, the triangle's fill uses the 10 px border inset.
					// Its vertices are bottom-left, bottom-right and top-centre; for 200 by 100
					// they are (10,90), (190,90) and (100,10).
					int l2 = ( int ) rect.Left;
					int l3 = l2 + 10;
					int t2 = ( int ) rect.Top;
					int t3 = t2 + 10;
					int w2 = ( int ) rect.Width - 20;
					int h3 = ( int ) rect.Bottom - 10;
					g.FillPolygon( brush, new Point[]{
						new Point( l3, h3 ), new Point( l3+w2, h3 ), new Point( l3+w2/2, t3 )
						} );
						break;
					default:
						break;
					}
				}
			}

			// Without a pen, only the fill is shown.
			Pen pen = prvLineProperties.LineProperties.CreatePen( g );
			if( pen == null ) {
				return;
			}
			using( pen ) {
				switch( data.Filled2DType ) {
				case Filled2DType.Rectangle:
					// The border uses a 10 px inset, one pixel outside the 11 px fill edge.
					g.DrawRectangle( pen, rect.Left + 10f, rect.Top + 10f, rect.Width - 20f, rect.Height - 20f );
					break;
				case Filled2DType.Polygon:
					int l = ( int ) rect.Left;
					int t = ( int ) rect.Top;
					int h = ( int ) rect.Height;
					int w = ( int ) rect.Width;
					Point[] points = new Point[] {
								new Point(l+10,t+10),
								new Point(l+10,t+h-10),
								new Point(l+w/2,t+h-10),
								new Point(l+w/2,t+h/2),
								new Point(l+w-10,t+h/2),
								new Point(l+w-10,t+10),
							};
					g.DrawPolygon( pen, points );
					break;
				case Filled2DType.Circle:
					int rad = ( int ) rect.Width - 20;
					if( rect.Height < rect.Width ) {
						rad = ( int ) rect.Height - 20;
					}
					Point cent = new Point( ( int ) rect.Left + ( int ) rect.Width / 2, ( int ) rect.Top + ( int ) rect.Height / 2 );
					g.DrawEllipse( pen, cent.X - rad / 2, cent.Y - rad / 2, rad, rad );
					break;
				case Filled2DType.Ellipse:
					g.DrawEllipse( pen, rect.Left + 10f, rect.Top + 10f, rect.Width - 20f, rect.Height - 20f );
					break;
				case Filled2DType.Pie:
					g.DrawPie( pen, rect.Left + 10f, rect.Top + 10f, rect.Width - 20f, rect.Height - 20f, 45f, 145f );
					break;
					case Filled2DType.Triangle:
					int l2 = ( int ) rect.Left;
					int l3 = l2 + 10;
					int t2 = ( int ) rect.Top;
					int t3 = t2 + 10;
					int w2 = ( int ) rect.Width - 20;
					int h3 = ( int ) rect.Bottom - 10;
					g.DrawPolygon( pen, new Point[]{
						new Point( l3, h3 ), new Point( l3+w2, h3 ), new Point( l3+w2/2, t3 )
						} );
					break;
				default:
					break;
				}
			}
		}

		#endregion

		#region Windows Form Designer generated code
		/// <exclude/>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( Filled2DPropertyPage ) );
			this.grpFillProps = new System.Windows.Forms.GroupBox();
			this.previewPanel = new System.Windows.Forms.Panel();
			this.prvFillProperties = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
			this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.lblFilling = new System.Windows.Forms.Label();
			this.lblBorder = new System.Windows.Forms.Label();
			this.grpDimensions = new System.Windows.Forms.GroupBox();
			this.lblArea = new System.Windows.Forms.Label();
			this.numArea = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblSegments = new System.Windows.Forms.Label();
			this.numSegments = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHeight = new System.Windows.Forms.Label();
			this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblWidth = new System.Windows.Forms.Label();
			this.grpFillProps.SuspendLayout();
			this.grpDimensions.SuspendLayout();
			( ( System.ComponentModel.ISupportInitialize )( this.numArea ) ).BeginInit();
			( ( System.ComponentModel.ISupportInitialize )( this.numSegments ) ).BeginInit();
			( ( System.ComponentModel.ISupportInitialize )( this.numHeight ) ).BeginInit();
			( ( System.ComponentModel.ISupportInitialize )( this.numWidth ) ).BeginInit();
			( ( System.ComponentModel.ISupportInitialize )( this ) ).BeginInit();
			this.SuspendLayout();
			// 
			// grpFillProps
			// 
			this.grpFillProps.Controls.Add( this.previewPanel );
			this.grpFillProps.Controls.Add( this.prvFillProperties );
			this.grpFillProps.Controls.Add( this.prvLineProperties );
			this.grpFillProps.Controls.Add( this.lblFilling );
			this.grpFillProps.Controls.Add( this.lblBorder );
			resources.ApplyResources( this.grpFillProps, "grpFillProps" );
			this.grpFillProps.Name = "grpFillProps";
			this.grpFillProps.TabStop = false;
			// 
			// previewPanel
			// 
			this.previewPanel.BackColor = System.Drawing.Color.White;
			this.previewPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources( this.previewPanel, "previewPanel" );
			this.previewPanel.Name = "previewPanel";
			this.previewPanel.Paint += new System.Windows.Forms.PaintEventHandler( this.previewPanel_Paint );
			// 
			// prvFillProperties
			// 
			this.prvFillProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			this.prvFillProperties.FillProperties = null;
			resources.ApplyResources( this.prvFillProperties, "prvFillProperties" );
			this.prvFillProperties.Name = "prvFillProperties";
			// 
			// prvLineProperties
			// 
			this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources( this.prvLineProperties, "prvLineProperties" );
			this.prvLineProperties.Name = "prvLineProperties";
			// 
			// lblFilling
			// 
			resources.ApplyResources( this.lblFilling, "lblFilling" );
			this.lblFilling.Name = "lblFilling";
			// 
			// lblBorder
			// 
			resources.ApplyResources( this.lblBorder, "lblBorder" );
			this.lblBorder.Name = "lblBorder";
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add( this.lblArea );
			this.grpDimensions.Controls.Add( this.numArea );
			this.grpDimensions.Controls.Add( this.lblSegments );
			this.grpDimensions.Controls.Add( this.numSegments );
			this.grpDimensions.Controls.Add( this.lblHeight );
			this.grpDimensions.Controls.Add( this.numHeight );
			this.grpDimensions.Controls.Add( this.numWidth );
			this.grpDimensions.Controls.Add( this.lblWidth );
			resources.ApplyResources( this.grpDimensions, "grpDimensions" );
			this.grpDimensions.Name = "grpDimensions";
			this.grpDimensions.TabStop = false;
			// 
			// lblArea
			// 
			resources.ApplyResources( this.lblArea, "lblArea" );
			this.lblArea.Name = "lblArea";
			// 
			// numArea
			// 
			this.numArea.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources( this.numArea, "numArea" );
			this.numArea.MaxValue = 10000000000;
			this.numArea.MinValue = 0.0001;
			this.numArea.Name = "numArea";
			this.numArea.Value = 3;
			this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Area;
			// 
			// lblSegments
			// 
			resources.ApplyResources( this.lblSegments, "lblSegments" );
			this.lblSegments.Name = "lblSegments";
			// 
			// numSegments
			// 
			this.numSegments.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources( this.numSegments, "numSegments" );
			this.numSegments.MaxValue = 1024;
			this.numSegments.MinValue = 3;
			this.numSegments.Name = "numSegments";
			this.numSegments.Value = 3;
			// 
			// lblHeight
			// 
			resources.ApplyResources( this.lblHeight, "lblHeight" );
			this.lblHeight.Name = "lblHeight";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources( this.numHeight, "numHeight" );
			this.numHeight.MaxValue = 10000;
			this.numHeight.MinValue = 0.001;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			this.numHeight.ValueChanging += new System.EventHandler( this.numHeight_ValueChanged );
			this.numHeight.ValueChanged += new System.EventHandler( this.numHeight_ValueChanged );
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources( this.numWidth, "numWidth" );
			this.numWidth.MaxValue = 10000;
			this.numWidth.MinValue = 0.001;
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			this.numWidth.ValueChanged += new System.EventHandler( this.numWidth_ValueChanged );
			// 
			// lblWidth
			// 
			resources.ApplyResources( this.lblWidth, "lblWidth" );
			this.lblWidth.Name = "lblWidth";
			// 
			// Filled2DPropertyPage
			// 
			this.Controls.Add( this.grpDimensions );
			this.Controls.Add( this.grpFillProps );
			this.Name = "Filled2DPropertyPage";
			resources.ApplyResources( this, "$this" );
			this.grpFillProps.ResumeLayout( false );
			this.grpFillProps.PerformLayout();
			this.grpDimensions.ResumeLayout( false );
			this.grpDimensions.PerformLayout();
			( ( System.ComponentModel.ISupportInitialize )( this.numArea ) ).EndInit();
			( ( System.ComponentModel.ISupportInitialize )( this.numSegments ) ).EndInit();
			( ( System.ComponentModel.ISupportInitialize )( this.numHeight ) ).EndInit();
			( ( System.ComponentModel.ISupportInitialize )( this.numWidth ) ).EndInit();
			( ( System.ComponentModel.ISupportInitialize )( this ) ).EndInit();
			this.ResumeLayout( false );
		}
		#endregion

		/// <summary>
		/// Wired to both ValueChanging and ValueChanged of numHeight, so it runs while the value is
		/// being edited as well as when it is committed.
		/// </summary>
		private void numHeight_ValueChanged( object sender, EventArgs e ) {
			if( data == null || updatingDialogData == true ) {
				return;
			}
			BaseTriangle btri = data.Parent as BaseTriangle;
			if( btri != null ) {
				// Builds a Triangle3 from the shape's triangle and applies the new height. The
				// width it then reports is shown in numWidth.
				Triangle3 tri = new Triangle3( btri.Triangle );
				tri.SetHeight( numHeight.Value );
				numWidth.Value = tri.Width;
			}

			// Hands the change to the base page's update with true, the same direction that writes
			// controls into data.
			base.UpdateDialogData( true );
		}
		private void numWidth_ValueChanged( object sender, EventArgs e ) {
			if( data == null || updatingDialogData == true ) {
				return;
			}
			BaseTriangle btri = data.Parent as BaseTriangle;
			if( btri != null ) {
				// Mirror of the height handler: sets the width and shows the resulting height.
				Triangle3 tri = new Triangle3( btri.Triangle );
				tri.SetWidth( numWidth.Value );
				numHeight.Value = tri.Height;
			}

			base.UpdateDialogData( true );
		}
	}
}
