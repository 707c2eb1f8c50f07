/*
 * Provides an owner-drawn drop-down list for picking materials, where each MaterialComboBoxItem is
 * shown as its preview image with its text to the right. OnMeasureItem gives each row the image
 * height plus spacing, and OnDrawItem paints the image and then the text centred against it. Rows
 * without an image, or too short for it, show text only. PreviewParams holds the size and 3D flag
 * that MaterialComboBoxItem reads when it builds a preview, which happens when the item is created
 * or its Material changes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Represents the preview rendering parameters.
	/// </summary>
	public struct MaterialComboBoxPreviewParams
	{
		readonly bool								preview3D;
		readonly int								previewWidth;
		readonly int								previewHeight;

		public MaterialComboBoxPreviewParams(bool preview3D, int previewWidth, int previewHeight)
			: this()
		{
			this.preview3D = preview3D;
			this.previewWidth = previewWidth;
			this.previewHeight = previewHeight;
		}

		#region Properties

		/// <summary>
		/// Gets a value indicating whether to show the preview in 3D.
		/// </summary>
		public bool Preview3D
		{
			get { return this.preview3D; }
		}

		/// <summary>
		/// Gets the preview width.
		/// </summary>
		public int PreviewWidth
		{
			get { return this.previewWidth; }
		}

		/// <summary>
		/// Gets the preview height.
		/// </summary>
		public int PreviewHeight
		{
			get { return this.previewHeight; }
		}

		#endregion
	}

	/// <summary>
	/// Represents a <see cref="System.Windows.Forms.ComboBox"/> for material selection.
	/// </summary>
	[SuppressMessage( "Microsoft.Design", "CA1036:OverrideMethodsOnComparableTypes" )]
	[ToolboxItem( true )]
	public class MaterialComboBox : ComboBox
	{
		/// <summary>
		/// Default previews are flat 48x48 images; changing this later does not redraw images
		/// already built or already cached on a material's Tag.
		/// </summary>
		private MaterialComboBoxPreviewParams previewParams = new MaterialComboBoxPreviewParams(false, 48, 48);
		/// <summary>
		/// The gap around the image and between the image and the text, in pixels.
		/// </summary>
		const int spacing							= 2;
		const int padding							= 2;

		public MaterialComboBox()
		{
			InitializeComponent();
		}

		#region Methods

		#region Overridden methods

		/// <summary>
		/// See <see cref="System.Windows.Forms.ComboBox.OnMeasureItem(MeasureItemEventArgs)"/>.
		/// </summary>
		protected override void OnMeasureItem( MeasureItemEventArgs e )
		{
			base.OnMeasureItem( e );

			MaterialComboBoxItem item				= null;
			// An index of -1 occurs when there is no item; any entry that is not a
			// MaterialComboBoxItem yields null and keeps the default height.
			if ( ( e.Index >= 0 ) && ( e.Index < this.Items.Count ) )
			{
				item								= this.Items[ e.Index ] as MaterialComboBoxItem;
			}
			if ( ( item != null ) && ( item.Image != null ) )
			{
				// For example, a 48-pixel image gives 2*2 + 48 = 52 pixels.
				e.ItemHeight						= 2 * spacing + item.Image.Height;
			}
		}

		/// <summary>
		/// See <see cref="System.Windows.Forms.ComboBox.OnDrawItem(DrawItemEventArgs)"/>.
		/// </summary>
		protected override void OnDrawItem( DrawItemEventArgs e )
		{
			// The background is painted first so the selection highlight lies under the image and
			// text.
			e.DrawBackground();

			MaterialComboBoxItem item				= null;
			if ( ( e.Index >= 0 ) && ( e.Index < this.Items.Count ) )
			{
				item								= this.Items[ e.Index ] as MaterialComboBoxItem;
			}

			if ( item != null )
			{
				Rectangle rc						= new Rectangle( e.Bounds.Location, e.Bounds.Size );

				// If the row is shorter than the image, only the text is drawn, at the row's
				// top-left.
				if ( ( item.Image != null ) && ( rc.Height >= item.Image.Height ) )
				{
					rc.Offset( spacing, spacing );
					e.Graphics.DrawImageUnscaled( ( (MaterialComboBoxItem)this.Items[ e.Index ] ).Image, rc );

					SizeF size							= e.Graphics.MeasureString( ( (MaterialComboBoxItem)this.Items[ e.Index ] ).Text, e.Font );
					// With a 48-pixel image and 14-pixel text: 24 - 7 = 17, so the text top sits
					// 17 pixels below the image top.
					int center							= (int)( ( 0.5f * ( (MaterialComboBoxItem)this.Items[ e.Index ] ).Image.Height ) - ( 0.5f * size.Height ) );

					// Moves right past the image plus one gap, and down by the centring offset.
					rc.Offset( ( (MaterialComboBoxItem)this.Items[ e.Index ] ).Image.Width + spacing, center );

					using ( Brush brush					= new SolidBrush( e.ForeColor ) )
					{
						e.Graphics.DrawString( ( (MaterialComboBoxItem)this.Items[ e.Index ] ).Text, e.Font, brush, rc );
					}
				}
				else
				{
					using ( Brush brush					= new SolidBrush( e.ForeColor ) )
					{
						e.Graphics.DrawString( ( (MaterialComboBoxItem)this.Items[ e.Index ] ).Text, e.Font, brush, rc );
					}
				}
			}

			// Called last, so DrawItem handlers paint over the default drawing.
			base.OnDrawItem( e );
		}

		#endregion

		#endregion

		#region Properties

		public MaterialComboBoxPreviewParams PreviewParams
		{
			get
			{
				return this.previewParams;
			}
			set
			{
				this.previewParams = value;
			}
		}

		#endregion


		#region InitializeComponent

		/// <summary>
		/// OwnerDrawVariable is what makes OnMeasureItem run for each item; DropDownList stops the
		/// user from typing free text.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MaterialComboBox));
			this.SuspendLayout();
			// 
			// MaterialComboBox
			// 
			this.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.DropDownHeight = 274;
			this.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.DropDownWidth = 180;
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);
		}

		#endregion
	}
}
