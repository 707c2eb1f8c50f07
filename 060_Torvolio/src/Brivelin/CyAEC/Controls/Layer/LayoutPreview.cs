using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Elements.Layer;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.V2D;
using Brivelin.CyMath;
using Brivelin.PrilaZo;

namespace Brivelin.CyAEC.Controls.Layer
{
	/// <summary> <metadata locale="de-DE">Scrollbare Vorschau einer Schicht</metadata> </summary> <remarks>Scrollbares Vorschau-Control für eine Schicht</remarks>
	public class LayoutPreview : View2DControl
	{
		#region Event Accessor

		/// <summary> <metadata locale="de-DE">Schicht gewählt</metadata> </summary> <remarks>Schicht gewählt</remarks>
		public event EventHandler LayerSelected;

		#endregion

		#region Fields
		/// <summary> <metadata locale="de-DE">Schichteigenschaften, die als Vorschau dienen sollen</metadata> </summary> <remarks>Schichteigenschaften, die als Vorschau dienen sollen</remarks>
		private BaseLayoutProperties m_LayoutPreview;

		#endregion

		#region Constructors / Destructor

		/// <summary>
		/// Standard constructor
		/// </summary>
		public LayoutPreview()
		{
			InitializeComponent();
		}
		#endregion

		#region Properties

		/// <summary>
		/// Setter for the layout properties, setting the layout properties triggers the reload of the layer preview
		/// </summary>
		[Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public BaseLayoutProperties LayoutProperties
		{
			set
			{
				m_LayoutPreview = value;
				// Setting the properties rebuilds the preview at once; a null value leaves the
				// current preview displayed.
				LoadPreview();
			}
		}
		#endregion

		#region Event Handling

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			// The handler is added on every load, so loading the control more than once would
			// raise LayerSelected several times per click.
			MouseDown += LayoutPreviewMouseDown;
			LoadPreview();
		}
		private void LayoutPreviewMouseDown(object sender, MouseEventArgs e)
		{
			if (viewMap == null)
				return;

			// The click is converted from device to view coordinates before the layer at that
			// point is looked up.
			Vector2 mousePoint = viewMap.DCtoViewManC(new Point(e.X, e.Y));

			if (m_LayoutPreview != null)
			{
				BaseLayer layer = m_LayoutPreview.GetPreviewLayerByPos(mousePoint);
				// The selected layer is passed as sender, not this control.
				if (layer != null && LayerSelected != null)
					LayerSelected(layer, e);
			}
		}


		#endregion


		#region Methods

		/// <summary>
		/// Builds the preview of the stored layer properties
		/// </summary>
		private void LoadPreview()
		{
			if (m_LayoutPreview == null)
				return;

			// Updates are suspended while the view is rebuilt, and the finally block always
			// enables them again, even after an error.
			DisableUpdate();

			try
			{
				ClearView();

				// Get the visible elements of the layer properties
				V2DObjectList layerObjects = m_LayoutPreview.GetPreviewV2DObjects();

				// Copy them to the preview control
				Add(layerObjects, false);

				// Finally, a zoom to the entire layer preview
				if(viewMap != null)
					viewMap.ZoomRect(layerObjects.GetBoundingBox());
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
			finally
			{
				EnableUpdate();
			}
		}

		/// <summary>
		/// Initialize the control
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LayoutPreview));
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// LayoutPreview
			// 
			this.Cursor = System.Windows.Forms.Cursors.Hand;
			this.Name = "LayoutPreview";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region Overrides

		/// <summary>
		/// Draws the preview with unrotated hatchings
		/// </summary>
		/// <param name="g">Target graphics</param>
		/// <param name="clipRectangle">Clip rectangle</param>
		protected override void DrawToGraphics(Graphics g, Rectangle clipRectangle)
		{
			// Manipulate hatching patterns for a smaller hatching scale
			foreach (BaseObjectV2DObjectListPair kvp in viewMap.ViewMan2D.ObjectV2DDictionary)
			{
				foreach (V2DObject obj in kvp.Value)
				{
					if (obj.FillProps != null)
					{
						// Fill properties are replaced with copies before changing them, so the
						// shared hatch settings of the source layers are not altered.
						obj.FillProps = new CyCore.Hatchures.HatchFillProperties(obj.FillProps);
						// Rotation is reset each time the preview is drawn, so hatchings always
						// appear unrotated here.
						obj.FillProps.Rotation = 0;
						obj.FillProps.SymbolAsHatchure = false;
					}
				}
			}

			base.DrawToGraphics(g, clipRectangle);
		}
		#endregion
	}
}
