namespace Torvolio.PlugIns.ConstructionalParts.Layer
{
	using System;
	using System.Linq;
	using System.Windows.Forms;
	using System.Drawing;

	using Infragistics.Win;
	using Infragistics.Win.UltraWinEditors;

	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Layer;
	using Torvolio.CaltaRa.Materials;
	using Torvolio.CaltaRa.Controls;
	using Torvolio.CaltaRa.Controls.Layer;
	using Torvolio.CyCore.V2D;
	using Torvolio.PrilaZo.IO;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Drawing;
	using Torvolio.CyGUI.Controls;

	using Strings = Torvolio.PlugIns.ConstructionalParts.Resources.Strings;
	/// <summary>
	/// Allows to configure the layout of a wall dialog.
	/// </summary>
	public partial class LayoutPropertiesControl : UserControl
    {
		/// <summary>
		/// Image list used to load the images for the buttons of the dialog.
		/// </summary>
		private ImageList imageList;
		/// <summary>
		/// Layout properties controlled by this control.
		/// </summary>
		private BaseLayoutProperties layoutProperties;
		/// <summary>
		/// Index of the last selected layer.
		/// </summary>
		private int lastLayoutIndex;
		/// <summary>
		/// Determines whether the dialog data is currently updated.
		/// </summary>
		private bool updatingDialogData;
		/// <summary>
		/// The control which accepts the input by default.
		/// </summary>
		private Control defaultAcceptButton;
		/// <summary>
		/// Raised when the layout has been changed.
		/// </summary>
		public EventHandler LayoutChanged;
		/// <summary>
		/// The locked layer.
		/// </summary>
		private BaseLayer lockedLayer;
		/// <summary>
		/// Gets or sets the locked layer. This the layer which belongs to the element and is editable in the 
		/// parameter dialog of element.
		/// </summary>
		/// <value>The locked layer.</value>
		public BaseLayer LockedLayer
		{
			get { return lockedLayer; }
			set 
			{ 
				lockedLayer = value;
				updateLayoutPreview();
			}
		}
		/// <summary>
		/// Initializes the form
		/// </summary>
		public LayoutPropertiesControl()
		{
			InitializeComponent();
		}
		/// <summary>
		/// Initializes the dialog.
		/// </summary>
		/// <param name="props">The properties object.</param>
		public void Initialize(BaseLayoutProperties props)
		{
			// props must not be null: the list refill at the end of this method reads its layers
			// straight away. The instance is kept, and the preview and all later edits work on it.
			this.layoutProperties = props;
			imageList = new ImageList();
			// The order of these images fixes the ImageIndex values 0 to 4 used for the buttons
			// below.
			imageList.Images.Add(ResourceHelper.LoadBitmap("imgItemNewTop"));
			imageList.Images.Add(ResourceHelper.LoadBitmap("imgItemNewBottom"));
			imageList.Images.Add(ResourceHelper.LoadBitmap("imgItemDelete"));
			imageList.Images.Add(ResourceHelper.LoadBitmap("imgItemUp"));
			imageList.Images.Add(ResourceHelper.LoadBitmap("imgItemDown"));

			// Magenta pixels in the button bitmaps are drawn transparent.
			imageList.TransparentColor = Color.Magenta;
			this.btnNewTop.ImageList = imageList;
			this.btnNewTop.ImageIndex = 0;
			this.btnNewTop.ImageAlign = ContentAlignment.MiddleLeft;
			this.btnNewBottom.ImageList = imageList;
			this.btnNewBottom.ImageIndex = 1;
			this.btnNewBottom.ImageAlign = ContentAlignment.MiddleLeft;
			this.btnDelete.ImageList = imageList;
			this.btnDelete.ImageIndex = 2;
			this.btnDelete.ImageAlign = ContentAlignment.MiddleLeft;
			this.btnUp.ImageList = imageList;
			this.btnUp.ImageIndex = 3;
			this.btnUp.ImageAlign = ContentAlignment.MiddleLeft;
			this.btnDown.ImageList = imageList;
			this.btnDown.ImageIndex = 4;
			this.btnDown.ImageAlign = ContentAlignment.MiddleLeft;
			defaultAcceptButton = cboLayer;
			// Typing a layer name leaves the combo with no selected index, so on leaving the combo
			// the selection is put back on the layer that was being edited.
			cboLayer.LostFocus += new EventHandler(cboLayer_LostFocus);
			// Restricts the catalog selector to wall layout files.
			catalogLayoutSelector.FileTypeCategory = 
				IOManager.IOCategories[AECCategoryType.WallLayout];
			// Update the layout list
			UpdateDialogData(false);
			layoutPreview.LayoutProperties = layoutProperties;
		}
		/// <summary>
		/// Updates the dlg data.
		/// </summary>
		/// <param name="updateDialogData">if set to <c>true</c> [update dialog data].</param>
		/// <returns></returns>
		internal UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Setting the combo items or the editor values raises events that call back into this
			// method. The flag turns those nested calls into no-ops that return Undefined.
			if (updatingDialogData) return UpdateDialogDataResult.Undefined;

			updatingDialogData = true;
			UpdateDialogDataResult returnCode;
			try
			{
				// true writes the editor values into the selected layer; false rebuilds the layer
				// list from the layout.
				if (updateDialogData)
				{
					int index = cboLayer.SelectedIndex;

					BaseLayer layer = null;
					// While a name is being typed the index is -1, so nothing is written, yet the
					// result is still Success.
					if (layoutProperties != null && index >= 0 && index < layoutProperties.Layers.Count)
						layer = layoutProperties.Layers[index];
					if (layer != null)
					{
						layer.Width = (double)numWidth.Value;
						layer.LoadBearing = chkLoadBearing.Checked;
						layoutProperties.UpdateLayoutChanges();
						// The nested UpdateDialogData(false) inside updateAll returns at once
						// because the flag is still set. Only the buttons, the preview and
						// LayoutChanged take effect here.
						updateAll();
					}
					returnCode = UpdateDialogDataResult.Success;
				}
				else
				{
					// Clamps the remembered index into 0..Count-1. For example, deleting layer 0
					// leaves -1, which becomes 0. With no layers the upper clamp gives -1, which
					// clears the selection.
					if (lastLayoutIndex < 0)
						lastLayoutIndex = 0;
					cboLayer.Items.Clear();
					foreach (BaseLayer layer in layoutProperties.Layers)
					{
						cboLayer.Items.Add(layer.Name);
					}
					if (lastLayoutIndex > cboLayer.Items.Count - 1)
						lastLayoutIndex = cboLayer.Items.Count - 1;
					// Setting the index raises SelectedIndexChanged, which loads the chosen layer
					// into the editors.
					cboLayer.SelectedIndex = lastLayoutIndex;
					returnCode = UpdateDialogDataResult.User;
				}
				layoutProperties.UpdateLayoutChanges();
				updateLayoutPreview();
			}
			finally
			{
				// Reset in finally so an exception cannot leave the control ignoring all later
				// edits.
				updatingDialogData = false;
			}
			return returnCode;
		}
		/// <summary>
		/// Handles the UltraValueChanged event of the control objects.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void validElement_UltraValueChanged(object sender, EventArgs e)
		{
			// Shared by the width editor and the load-bearing check box. Changes made while the
			// editors are being filled hit the guard and are not written back.
			UpdateDialogData(true);
		}
		/// <summary>
		/// Handles the LostFocus event of the cboLayer control.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void cboLayer_LostFocus(object sender, EventArgs e)
		{
			if (cboLayer.Items.Count > lastLayoutIndex)
				cboLayer.SelectedIndex = lastLayoutIndex;
		}
		/// <summary>
		/// Updates the layout buttons.
		/// </summary>
		void updateLayoutButtons()
		{
			// Delete needs at least two layers, so one layer always remains. Up is blocked on the
			// first layer, Down on the last.
			btnDelete.Enabled = layoutProperties.Layers.Count > 1;
			btnUp.Enabled = layoutProperties.Layers.Count > 1 && cboLayer.SelectedIndex > 0;
			btnDown.Enabled = layoutProperties.Layers.Count > 1 && cboLayer.SelectedIndex < layoutProperties.Layers.Count - 1;
		}
		/// <summary>
		/// Updates the layout preview.
		/// </summary>
		void updateLayoutPreview()
		{
			layoutPreview.LayoutProperties = layoutProperties;
		}
		/// <summary>
		/// Handles the UltraClick event of the newTop control.
		/// Inserts a new layer on the top of the selected layer.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void btnNewTop_UltraClick(object sender, EventArgs e)
		{
			int index = cboLayer.SelectedIndex;
			if (layoutProperties == null || index < 0 || index > layoutProperties.Layers.Count)
				return;
			// Set before updateAll so the rebuilt list selects the new layer, which takes the
			// selected position and pushes the old one down.
			lastLayoutIndex = index;
			layoutProperties.InsertLayerFromIndex(index, index);
			updateAll();
		}
		/// <summary>
		/// Updates all except fo the dialog data.
		/// </summary>
		void updateAll()
		{
			UpdateDialogData(false);
			updateLayoutButtons();
			updateLayoutPreview();
			if (LayoutChanged != null)
				LayoutChanged(this, null);
		}
		/// <summary>
		/// Handles the UltraClick event of the newBottom control.
		/// Inserts a new layer at the bottom of the selected layer.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void btnNewBottom_UltraClick(object sender, EventArgs e)
		{
			int index = cboLayer.SelectedIndex;
			if (layoutProperties == null || index < 0 || index > layoutProperties.Layers.Count)
				return;
			// The new layer goes below the selected one and becomes selected. For example, with
			// layer 2 selected the new layer is 3.
			lastLayoutIndex = index + 1;
			layoutProperties.InsertLayerFromIndex(index, index + 1);
			updateAll();
		}
		/// <summary>
		/// Handles the UltraClick event of the up control.
		/// Swaps the selected layer with the layer above.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void btnUp_UltraClick(object sender, EventArgs e)
		{
			int index = cboLayer.SelectedIndex;
			if (layoutProperties == null || index < 0 || index > layoutProperties.Layers.Count)
				return;
			// The selection follows the moved layer. For example, moving layer 2 up selects 1.
			lastLayoutIndex = index - 1;
			layoutProperties.SwapLayer(index, index - 1);
			updateAll();
		}
		/// <summary>
		/// Handles the UltraClick event of the down control.
		/// Swaps the selected layer with the layer of the bottom.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void btnDown_UltraClick(object sender, EventArgs e)
		{
			int index = cboLayer.SelectedIndex;
			if (layoutProperties == null || index < 0 || index > layoutProperties.Layers.Count)
				return;
			lastLayoutIndex = index + 1;
			layoutProperties.SwapLayer(index, index + 1);
			updateAll();
		}
		/// <summary>
		/// Handles the UltraClick event of the delete control.
		/// Removes the selected layer.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void btnDelete_UltraClick(object sender, EventArgs e)
		{
			int index = cboLayer.SelectedIndex;
			if (layoutProperties == null || index < 0 || index > layoutProperties.Layers.Count)
				return;
			// Selects the layer above the deleted one. Deleting layer 0 gives -1, which the refill
			// clamps to 0.
			lastLayoutIndex = index - 1;
			layoutProperties.RemoveLayer(index);
			updateAll();
		}
		/// <summary>
		/// Handles the SelectedIndexChanged event of the cboLayer control.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void cboLayer_SelectedIndexChanged(object sender, EventArgs e)
		{
			int index = cboLayer.SelectedIndex;
			if (layoutProperties == null || index < 0 || index > layoutProperties.Layers.Count)
				return;
			BaseLayer layer = layoutProperties.Layers[index];
			if (layer == null) return;
			lastLayoutIndex = index;
			// This handler also runs from inside UpdateDialogData when the refill sets the index.
			// The old flag value is restored rather than cleared so that outer call stays guarded.
			// The flag also stops the editors from writing back while they are being filled.
			bool oldUpdate = updatingDialogData;
			updatingDialogData = true;
			// Update edit controls
			numWidth.Value = layer.Width;
			// Materials are held in the layout's list and chosen by the layer's index.
			acmsMaterial.InitializeSelection(layoutProperties.Materials, index);
			prvLineProperties.LineProperties = layer.Separator;
			chkLoadBearing.Checked = layer.LoadBearing;
			updatingDialogData = oldUpdate;
			updateLayoutButtons();
		}
		/// <summary>
		/// Handles the TextChange event of the cboLayer control.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void cboLayer_TextChange(object sender, EventArgs e)
		{
			// Acts only on typed text, when no item is selected, and never while the list is being
			// rebuilt. The layer renamed is the one last selected.
			if (updatingDialogData || cboLayer.SelectedIndex >= 0)
				return;
			int index = lastLayoutIndex;
			if (layoutProperties == null || index < 0 || index > layoutProperties.Layers.Count)
				return;
			BaseLayer layer = layoutProperties.Layers[index];
			if (layer == null) return;
			// Update name.
			layer.Name = cboLayer.Text;
			cboLayer.Items[index] = layer.Name;
			layoutProperties.Changed = true;
			if (LayoutChanged != null)
				LayoutChanged(this, null);
		}
		/// <summary>
		/// Handles the PropertiesChanged event of the prvLineProperties control.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The <see cref="Torvolio.CyGUI.Drawing.PropertiesPreviewEventArgs"/> instance containing the event data.</param>
		void prvLineProperties_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			if (layoutProperties == null) return;
			updateLayoutPreview();
			// Set before updateAll so LayoutChanged listeners already see the layout marked as
			// changed.
			layoutProperties.Changed = true;
			// Raise the layout changed event
			updateAll();
		}
		/// <summary>
		/// Handles the MaterialChanged event of the selMaterial control.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void selMaterial_MaterialChanged(object sender, EventArgs e)
		{
			if (layoutProperties == null) return;
			updateLayoutPreview();
			layoutProperties.Changed = true;
			// Raise the layout changed event
			updateAll();
		}
		/// <summary>
		/// Handles the LayerSelected event of the layoutPreview control.
		/// </summary>
		/// <param name="sender">The sender which caused the event.</param>
		/// <param name="e">The event parameters.</param>
		void layoutPreview_LayerSelected(object sender, EventArgs e)
		{
			// The preview passes the clicked layer as sender, not itself.
			BaseLayer layer = sender as BaseLayer;

			if (null != this.layoutProperties && layer != null)
			{
				int index = layoutProperties.Layers.IndexOf( layer );
				if (index >= 0 && index < this.cboLayer.Items.Count)
				{
					this.cboLayer.SelectedIndex = index;
				}
			}
			// The editing controls are disabled when the clicked layer is the locked one. If no
			// layer is passed and none is locked, the comparison is false and they are disabled as
			// well.
			this.btnDelete.Enabled = this.numWidth.Enabled = this.acmsMaterial.Enabled = this.btnDown.Enabled = this.btnUp.Enabled = 
				( LockedLayer != layer );
			this.UpdateDialogData( false );
		}

		void catalogLayoutSelector_FileChanged(object sender, FileChangedEventArgs e)
		{
			if (lockedLayer != null)
			{
				// The user is asked first because loading a layout drops the locked layer.
				if (MessageBox.Show(Strings.msgLockedLayerLoadNewLayout, Strings.strLoadLayout, MessageBoxButtons.YesNo) == DialogResult.No)
					return;
			}
			IORegister ioRegister = IOManager.IORegistry[AECManager.CustomLayoutFileTypeID];
			// The field is set directly, so the property's preview refresh is skipped here.
			lockedLayer = null;
			// Create it from the file
			if (ioRegister == null)
				return;
			// The loader is chosen by the file's extension. Anything that is not a layout loader
			// is ignored.
			ILayoutLoader loader = ioRegister.FindLoaderByExtension(e.FileName) as ILayoutLoader;
			if (loader == null)
				return;

			BaseLayoutProperties props = loader.Load(e.FileName);

			// Values are copied into the held instance rather than replacing it, so the object
			// given to Initialize and to the preview stays the one being edited.
			layoutProperties.CopyValuesFrom(props);
			layoutProperties.UpdateLayoutChanges();
			updateLayoutPreview();
			updateAll();
		}

		void btnSaveLayer_Click(object sender, EventArgs e)
		{
			layoutProperties.SavePresetData();
		}
	}
}
