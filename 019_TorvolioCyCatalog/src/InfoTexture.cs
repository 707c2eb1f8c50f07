using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Drawing;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCatalog;

/// <summary>
/// The information dialog for an texture file.
/// </summary>
public partial class InfoTexture : CyDialog
{
    #region Event

    /// <summary>
    /// Occurs when the associated <b>ImageData</b> object has been modified.
    /// </summary>
    [Description("Occurs when the associated 'ImageData' object has been modified.")]
    public event ImageDataEventHandler ImageDataChanged;

    #endregion

    #region Constructors and Destructor

    /// <summary>
    /// Initializes a new instance of the Torvolio.CyCatalog.InfoTexture class.
    /// </summary>
    public InfoTexture() : base(DialogCreateFlags.Cancel | DialogCreateFlags.Ok)
    {
        this.InitializeComponent();
        this.Icon = VersionResources.AppIcon;

        m_ImageFile = string.Empty;
    }

    /// <summary>
    /// Initializes a new instance of the Torvolio.CyCatalog.InfoTexture class.
    /// </summary>
    /// <param name="fileName">The filename to display.</param>
    /// <param name="internalName">The internal texture name (if there is one).</param>
    /// <param name="imageDatabaseObject">The image data object from which internal values (width, height...) shall be read.</param>
    /// <param name="itemCollection">The collection of all items to where the navigation buttons shall skip.</param>
    /// <param name="details">The product details to use in product details control.</param>
    public InfoTexture(string fileName, string internalName, ImageData imageDatabaseObject, List<CatalogListViewItem> itemCollection, IProductDetails details) : this(fileName, internalName, imageDatabaseObject, itemCollection)
    {
        productDetails.SetProductDetails(details);
    }

    /// <summary>
    /// Initializes a new instance of the Torvolio.CyCatalog.InfoTexture class.
    /// </summary>
    /// <param name="fileName">The filename to display.</param>
    /// <param name="internalName">The internal texture name (if there is one).</param>
    /// <param name="imageDatabaseObject">The image data object from which internal values (width, height...) shall be read.</param>
    /// <param name="itemCollection">The collection of all items to where the navigation buttons shall skip.</param>
    public InfoTexture(string fileName, string internalName, ImageData imageDatabaseObject, List<CatalogListViewItem> itemCollection = null) : base(DialogCreateFlags.Cancel | DialogCreateFlags.Ok)
    {
        var localFileName = fileName;

        this.InitializeComponent();
        this.Icon = VersionResources.AppIcon;

        // Initialize navigation buttons
        if (itemCollection != null)
        {
            m_ItemCollection = itemCollection;
            // The index is -1 when the file is not in the list or is only a directory entry.
            // Previous then stays disabled and Next is tested against item 0.
            m_ItemIndex = m_ItemCollection.FindIndex(it => !it.IsDir && it.FileName == localFileName);
            InitializeNavigation();
        }

        this.ReInitControls(localFileName, internalName, imageDatabaseObject);
    }

    /// <summary>
    /// Initializes a new instance of the Torvolio.CyCatalog.InfoTexture class.
    /// </summary>
    /// <param name="fileName">The filename to display.</param>
    /// <param name="details">The product details to use in product details control.</param>
    /// <param name="imageDatabaseObject">The image data object from which internal values (width, height...) shall be read.</param>
    public InfoTexture(string fileName, IProductDetails details, ImageData imageDatabaseObject) : this(fileName, string.Empty, imageDatabaseObject)
    {
        productDetails.SetProductDetails(details);
    }

    /// <summary>
    /// Releases all resources used by the System.ComponentModel.Component.
    /// </summary>
    /// <param name="disposing">True to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            if (components != null)
            {
                components.Dispose();
            }
            m_ShownPreviewImage?.Dispose();
        }
        base.Dispose(disposing);
    }

    #endregion

    #region Methods

    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
        // Guards against re-entry, since assigning to txtName and the numeric editors can raise
        // change events that call back into this method.
        if (updatingDialogData)
        {
            return UpdateDialogDataResult.None;
        }
        updatingDialogData = true;

        UpdateDialogDataResult updateDialogDataResult;
        if (updateDialogData)
        {
            // Pass true copies control values into the edit copy and pass false fills the controls
            // from it. Both passes do nothing to the data when there is no edit copy.
            if (m_EditImageData != null)
            {
                m_EditImageData.Name = txtName.Text;
                m_EditImageData.Height = numHeight.Value;
                m_EditImageData.Width = numWidth.Value;
            }

            updateDialogDataResult = UpdateDialogDataResult.Saved;
        }
        else
        {
            if (m_EditImageData != null)
            {
                txtName.Text = m_EditImageData.Name;
                numHeight.Value = m_EditImageData.Height;
                numWidth.Value = m_EditImageData.Width;
            }

            updateDialogDataResult = UpdateDialogDataResult.Initialized;
        }

        updatingDialogData = false;

        return updateDialogDataResult;
    }

    protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
    {
        base.OnFinishingDialog(sender, e);

        // Only raise event if user clicked Cancel or OK button
        if (e.Result != DialogResult.OK && e.Cancel == false)
        {
            return;
        }

        // Update data
        UpdateDialogData(true);

        // Raise event if values have been changed
        if (m_EditImageData != null && (m_OriginalImageData == null || m_EditImageData != m_OriginalImageData))
        {
            ImageDataChanged?.Invoke(this, new ImageDataEventArgs(m_ImageFile, m_EditImageData));
        }
    }

    protected override void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
    {
        base.OnFinishedDialog(sender, e);

        // Remove temporary GUID for name translation
        if (m_EditImageData != null)
        {
            // Removes the translation entry added in ReInitControls. When the user stepped through
            // several items, entries of earlier items were removed while navigating.
            Dictionary.RemoveEntry(m_EditImageData.NameGuid);
        }
    }

    #region Navigation

    private void OnNext(object sender, EventArgs e)
    {
        // Stepping never moves onto a directory entry. A directory next to the current item ends
        // navigation in that direction.
        if (m_ItemCollection != null && m_ItemIndex + 1 <= m_ItemCollection.Count - 1 && !m_ItemCollection[m_ItemIndex + 1].IsDir)
        {
            m_ItemIndex++;
            // Navigation rereads the image data from the file, so the product name is cleared and
            // unsaved edits to the previous item are dropped.
            ReInitControls(m_ItemCollection[m_ItemIndex].FileName, string.Empty, ImageData.ReadImageData(m_ItemCollection[m_ItemIndex].FileName, false));

            // ReInitControls replaces only the edit copy, so this pass is needed to show the new
            // item's values in the controls.
            UpdateDialogData(false);

            InitializeNavigation();
        }
    }

    private void OnPrevious(object sender, EventArgs e)
    {
        if (m_ItemCollection != null && m_ItemIndex - 1 >= 0 && !m_ItemCollection[m_ItemIndex - 1].IsDir)
        {
            m_ItemIndex--;
            ReInitControls(m_ItemCollection[m_ItemIndex].FileName, string.Empty, ImageData.ReadImageData(m_ItemCollection[m_ItemIndex].FileName, false));

            UpdateDialogData(false);

            InitializeNavigation();
        }
    }

    private void InitializeNavigation()
    {
        if (m_ItemCollection != null)
        {
            // Uses the same conditions as OnNext and OnPrevious, so a button is enabled exactly
            // when its click will move.
            this.btnPrevious.Enabled = m_ItemIndex - 1 >= 0 && !m_ItemCollection[m_ItemIndex - 1].IsDir;
            this.btnNext.Enabled = m_ItemIndex + 1 <= m_ItemCollection.Count - 1 && !m_ItemCollection[m_ItemIndex + 1].IsDir;
        }
    }

    #endregion

    private void ReInitControls(string fileName, string internalName, ImageData imageDataObject)
    {
        m_ImageFile = fileName;

        // Product
        this.productDetails.Product = internalName;

        var previousPreviewImage = m_ShownPreviewImage;
        m_ShownPreviewImage = IconUtils.ReadImageFromFile(fileName);
        if (m_ShownPreviewImage != null)
        {
            var temp = m_ShownPreviewImage;
            // Copy the loaded image into a new Bitmap and dispose the original, so the preview
            // holds no reference to the source file or stream and the file stays free while the
            // dialog is open.
            m_ShownPreviewImage = new Bitmap(m_ShownPreviewImage);
            temp.Dispose();
        }

        this.picPreview.PreviewImage = m_ShownPreviewImage;
        previousPreviewImage?.Dispose();

        // Set preview name
        if (IOManager.FindLoaderByExtension(fileName) is ITextureLoader loader && ((ILoaderPreviewProvider)loader).CreatePreviewInfo(fileName) is { } info)
        {
            this.picPreview.PreviewName = info.Name;
            this.picPreview.PreviewDescription = info.Description;
        }

        // Set file details labels
        this.lblDetailsValue.Text = this.picPreview.PreviewDescription;
        this.lblPathValue.Text = fileName;

        // Set Tooltip
        this.ToolTips.SetToolTip(this.lblPathValue, this.lblPathValue.Text);

        if (m_EditImageData != null)
        {
            Dictionary.RemoveEntry(m_EditImageData.NameGuid);
        }

        if (imageDataObject != null)
        {
            // Edits go to a clone, so the caller's object is untouched until the ImageDataChanged
            // event carries the edited copy. A fresh NameGuid gives this copy its own translation
            // entry, which the next ReInitControls or OnFinishedDialog removes again.
            m_EditImageData = (ImageData)imageDataObject.Clone();
            m_EditImageData.NameGuid = Guid.NewGuid();
            Dictionary.AddEntry(m_EditImageData.NameGuid, imageDataObject.Name);
        }
        else
        {
            // With no image data object, a new ImageData is created and its name entry is seeded
            // from internalName, which is empty when stepping through the list.
            m_EditImageData = new ImageData();
            Dictionary.AddEntry(m_EditImageData.NameGuid, internalName);
        }

        // The original may be null. OnFinishingDialog then treats the edited data as changed and
        // raises the event.
        m_OriginalImageData = imageDataObject;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Index of the current item in the list the navigation buttons skip through.
    /// </summary>
    public int ItemIndex
    {
        get => m_ItemIndex;
        set => m_ItemIndex = value;
    }

    #endregion
}
