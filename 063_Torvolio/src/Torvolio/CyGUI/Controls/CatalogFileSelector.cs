#region Using Directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

#endregion // Using Directives

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// Displays a ComboBox that contains all files of the GlobalConfig.CatalogPath folder.
    /// </summary>
    [ToolboxItem(true), DefaultEvent("FileChanged")]
    public class CatalogFileSelector : DropDownSplitButton
    {
        #region Static Ctor
        
        /// <summary>
        /// The images are loaded once and shared by every instance, so they must never be disposed
        /// by a single control.
        /// </summary>
        private static readonly Image imgFileSelectOk
            = ResourceHelper.LoadBitmap("imgFileSelectOk");
        private static readonly Image imgFileSelectWarn
            = ResourceHelper.LoadBitmap("imgFileSelectWarn");


		#endregion // Static Ctor

		#region Privates

		private string m_file;
		private CatalogCategoryType m_category = CatalogCategoryType.Textures;
        private IFileTypeCategory m_transparentFileTypeCategory = null;
        private CatalogFileSelectionControl m_control = null;
        private bool m_allowUseObjectSize = true;
        private readonly ToolTip toolTip;
        private ICatalogFilter displayFilter;
        private string dir;
        #endregion // Privates

        #region Ctor and Dispose

        /// <summary>
        /// Displays an instance.
        /// </summary>
        public CatalogFileSelector()
        {
            this.InitializeComponent();
            this.toolTip = new ToolTip();
            this.toolTip.InitialDelay = 300;
            // Long names end with an ellipsis instead of being clipped.
            this.textFormatFlags = TextFormatFlags.EndEllipsis;
        }

        /// <summary>
        /// Releases the tooltip owned by this instance. The shared images are left alone.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.toolTip.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion // Ctor and Dispose

        #region Overrides

        /// <summary>
        /// Occurs when the ContorContainer is shown.
        /// </summary>
        protected override void ShowDropDown()
        {
            // The drop-down content is built lazily on first open and reused afterwards. Settings
            // changed later only reach it through the Category and FileTypeCategory setters.
            if (this.controlContainer == null)
            {
                this.m_control = new CatalogFileSelectionControl();
                this.m_control.CategoryListView.DisplayFilter = this.DisplayFilter;
                // AutoUpdate is off while the filter, file type and category are applied, so the
                // list is loaded only once in InitialUpdate instead of after each setting.
                this.m_control.CategoryListView.AutoUpdate     = false;
                this.m_control.CategoryListView.FileTypeCategory = this.m_transparentFileTypeCategory;
                this.m_control.Category = m_category;
                this.m_control.CategoryListView.AutoUpdate     = true;
                this.m_control.CategoryListView.InitialUpdate();
                // The directory from SetDir only counts here, so calling it after the first
                // drop-down has no effect.
                this.m_control.CategoryListView.CurrentPath = this.dir;
                

                this.m_control.CategoryListView.KeyDown     += this.OnListViewKeyDown;
                this.m_control.CategoryListView.DoubleClick += this.OnDoubleClick;
                // AllowUseObjectSize is copied only at creation, so later changes to the property
                // do not reach the open control.
                this.m_control.AllowUseObjectSize = this.m_allowUseObjectSize;

                this.ControlContainer                       = new DropDownControlContainer(m_control);
                this.controlContainer.Opened += new EventHandler(OnControlContainerOpened);
            }
            base.ShowDropDown();
        }
        #endregion // Ovrrides

        #region Pulic Events
        
        /// <summary>
		/// Occurs when the user selected a file.
		/// </summary>
		[Description("Occurs when the user selected a file.")]
		public event Torvolio.CyGUI.Controls.FileChangedEventHandler FileChanged;
        
        #endregion // Public Events

        #region Public Properties

        /// <summary>
        /// Gets or set the FileNameValidator for this control.
        /// </summary>
        /// <remarks>Changing the filter at the runtime won't notify
        /// the currently used file, even if is now filtered out.</remarks>
        public ICatalogFilter DisplayFilter
        {
            get
            {
                return this.displayFilter;
            }

            set
            {
                // The filter is read only when the drop-down is first built.
                this.displayFilter = value;
            }
        }

        /// <summary>
		/// Current file selected by this control.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string File
        {
            get { return m_file; }
            
            set
            {
                // Null or empty means no selection, which shows a localized placeholder and the
                // warning image.
                m_file = value;
                if (!string.IsNullOrEmpty(m_file))
                {
                    IORegister register
                        = CatalogCategoryListView.GetIORegister(
                            this.m_category,
                            this.m_transparentFileTypeCategory);

                    // The preview name is preferred. The preview object is disposed right after
                    // its name is read, since only the name is kept.
                    PreviewInfo previewInfo = TorvolioFile.CreatePreviewInfo(m_file, register);
                    if(previewInfo != null)
                    {
                        Text = previewInfo.Name;
                        previewInfo.Dispose();
                    }
                    else
                    {
                        Text = System.IO.Path.GetFileNameWithoutExtension(m_file);
                    }
                    // A file that no longer exists keeps its name but shows the warning image.
                    base.Image = System.IO.File.Exists(m_file) ? imgFileSelectOk : imgFileSelectWarn;
                }
                else
                {
                    Text = ResourceHelper.GetString("strNoFileSelection");
                    base.Image = imgFileSelectWarn;
                }
                this.toolTip.SetToolTip(this, this.Text);

                // Inform all listeners that the file has changed
                if (this.m_control != null)
                {
                    // FileChanged is raised only after the drop-down has been opened once, so
                    // setting File earlier updates the display silently.
                    FileChangedEventArgs args = new FileChangedEventArgs(m_file, this.m_control.UseObjectSize);
                    FireFileChanged(args);
                }
            }
        }

        /// <summary>
        /// The current catetory shown by this control.
        /// </summary>
        [DefaultValue(CatalogCategoryType.Textures),
         Browsable(true),
         Description("The current category shown by this control.")]
        public CatalogCategoryType Category
        {
            get
            {
                return this.m_category;
            }
            set
            {
                this.m_category = value;
                if (this.m_control != null)
                {
                    // Category is passed on to an existing drop-down; before the first open it is
                    // applied when the drop-down is built.
                    this.m_control.Category = this.m_category;
                }
            }
        }

        /// <summary>
        /// The current <see cref="IFileTypeCategory"/> shown by this file selector.
        /// </summary>
        /// <remarks>
        /// For explanation see <see cref="CatalogCategoryListView.FileTypeCategory"/>.
        /// </remarks>
        [Browsable(false),
         Description( "The current file-type-category shown by this file selector." ),
         DefaultValue((string)null)]
        public Torvolio.PrilaZo.IO.IFileTypeCategory FileTypeCategory
        {
            get
            {
                return this.m_transparentFileTypeCategory;
            }
            set
            {
                this.m_transparentFileTypeCategory = value;
                if (this.m_control != null)
                {
                    this.m_control.CategoryListView.FileTypeCategory = value;
                }
            }
        }

        /// <summary>
        /// Allows the user to use the size of the preview object,
        /// when creating a new object of the TorvolioSystem.
        /// </summary>
        public bool AllowUseObjectSize
        {
            get 
            {
                return m_allowUseObjectSize;
            }
            set
            {
                m_allowUseObjectSize = value;
            }
        }

        #endregion // Public Properties

        #region Public methods

        /// <summary>
        /// Sets the directory to use for the next initial update.
        /// </summary>
        public void SetDir(string path)
        {
            dir = path;
        }

        /// <summary>
        /// Updates the content of the dropping-down list box,
        /// </summary>
        /// <remarks>
        /// Normally this method will not be needed, but let's review a scenario
        /// where you need it: If you switch the application language while your
        /// <see cref="CatalogFileSelector"/> is connected with an <see cref="IFileTypeCategory"/>, the
        /// ported strings (#DescriptionTag#) of each runtime created TransparentFile could not
        /// be accessed, because you switched the language after the updated the list box with
        /// </remarks>
        public void InitiateListViewUpdate()
        {
            if (this.m_control != null)
            {
                this.m_control.CategoryListView.UpdateListView();
            }
        }

        #endregion // Public methods

        #region Event Handler
        
        #region OnEvent

        private void OnControlContainerOpened(object c, EventArgs  e)
        {
            // The current file is selected and focused each time the drop-down opens, so keyboard
            // navigation starts from it.
            if (this.m_control != null && !string.IsNullOrEmpty(m_file))
            {
                this.m_control.CategoryListView.SelectItem(this.m_file);
                this.m_control.CategoryListView.Focus();
            }
        }

        private void OnDoubleClick(object c, EventArgs  e)
        {
            if (m_control.CategoryListView.SelectedItems.Count > 0)
            {
                CatalogListViewItem lvi = 
                    m_control.CategoryListView.SelectedItems[0] as CatalogListViewItem;
                // Double-clicking a folder entry is ignored here, so only a file can close the
                // drop-down with a choice.
                if (lvi != null && !lvi.IsDir)
                {
                    // Setting File raises FileChanged before the drop-down closes, so
                    // UseObjectSize still reflects the open control.
                    File = lvi.FileName;
                    this.controlContainer.Close();
                }
            }
        }

        private void OnListViewKeyDown(object c, KeyEventArgs  e)
        {
            if(e.KeyCode == Keys.Escape)
            {
                this.controlContainer.Close();
            }
        }
        #endregion // OnEvent

        #endregion // Event Handler
        
        #region Invoking events

        /// <summary>
		/// FileChanged event can be fired using this methods.
		/// </summary>
		/// <remarks>Inheriting controls should use this method to fire the event</remarks>
		protected virtual void FireFileChanged(FileChangedEventArgs e) 
		{
			if(FileChanged != null)
			{ FileChanged(this, e); }
		}

		#endregion

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(CatalogFileSelector));
            this.SuspendLayout();
            // 
            // CatalogFileSelector
            // 
            resources.ApplyResources(this, "$this");
            this.SplitButton = false;
            this.ResumeLayout(false);
        }

        #endregion
    }
}
