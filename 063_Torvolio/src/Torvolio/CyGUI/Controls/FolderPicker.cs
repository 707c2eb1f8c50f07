/*
 * Shows a folder path as a clickable label and lets the user change it. A left click, or the
 * "choose folder" menu entry, opens a folder browser that starts at the current path, or at
 * GlobalConfig.CatalogPath when that path is empty or no longer exists. The "remove" menu entry
 * clears the path. Every change goes through the Path setter, which updates the label text and
 * tooltip and then raises PathChanged.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Drawing;

#endregion // Using Directives

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// This is an control that lets the user can select a folder.
    /// </summary>
    [ToolboxItem(true)]
    public class FolderPicker : PathLabel
    {
        #region Ctor and Dispose

        /// <summary>
        /// Displays an instance.
        /// </summary>
        public FolderPicker()
        {
            // This must run first, because it creates the context menu, the dialog and the tooltip
            // that the lines below and the Path setter use.
            InitializeComponent();

            // Right clicks are left to the ContextMenuStrip assigned in InitializeComponent, so
            // this handler only reacts to the left button.
            MouseDown += new MouseEventHandler(OnFolderPickerMouseDown);
            ctxmFolderPicker.Items.Add(
                ResourceHelper.GetString("mnuChooseFolder"),
                ResourceHelper.LoadBitmap("imgFolderAdd"),
                new EventHandler(OnOpenFolderBrowserClick));
            ctxmFolderPicker.Items.Add(
                ResourceHelper.GetString("mnuRemoveFile"),
                ResourceHelper.LoadBitmap("imgFolderRemove"),
                new EventHandler(OnRemoveFileClick));
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // The tooltip and the context menu were created with this container, so disposing it
            // releases them.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose( disposing );
        }

        #endregion

        #region Events

        /// <summary>
        /// Occurs when the property 'Path' has changed.
        /// </summary>
        [Description("Occurs when the property 'Path' has changed.")]
        public event System.EventHandler PathChanged;

        #endregion // Events

        #region Public Properties

        #region Path

        /// <summary>
        /// The current path selected by this control.
        /// </summary>
        [DefaultValue(""),
         Browsable(false)]
        public string Path
        {
            get 
            { 
                return this.path;
            }
            set
            {
                // There is no equality check, so assigning the same value raises PathChanged
                // again. The label shows the raw path, and an empty path gives an empty label.
                this.path = value;
                this.Text = this.path;
                this.toolTip.SetToolTip(this, this.Text);
                // Handlers receive null as the EventArgs, not EventArgs.Empty.
                FirePathChanged(null);
            }
        }

        #endregion // Path

        #region New properties

        /// <summary>
        /// Color of backcolor. Default: White
        /// </summary>
        [DefaultValue(typeof(Color), "White")]
        public override System.Drawing.Color BackColor
        {
            // These overrides only add DefaultValue attributes that match the values
            // InitializeComponent assigns, so the designer treats those values as defaults and
            // does not write them out.
            get
            {
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
            }
        }

        /// <summary>
        /// The border style for this button.
        /// </summary>
        [DefaultValue(typeof(BorderStyle), "FixedSingle")]
        public override System.Windows.Forms.BorderStyle BorderStyle
        {
            get
            {
                return base.BorderStyle;
            }
            set
            {
                base.BorderStyle = value;
            }
        }

        /// <summary>
        /// Cursor of this control. Default: Cursors.Hand
        /// </summary>
        [DefaultValue(typeof(Cursor), "Hand")]
        public override System.Windows.Forms.Cursor Cursor
        {
            get
            {
                return base.Cursor;
            }
            set
            {
                base.Cursor = value;
            }
        }
        #endregion // New properties

        #endregion // Public properties

        #region Protected methods - Event calling

        /// <summary>
        /// PathChanged event can be fired using this method.
        /// </summary>
        /// <remarks>Inheriting controls should use this method to fire the event</remarks>
        protected virtual void FirePathChanged(System.EventArgs e) 
        {
            // This check avoids a null delegate call when nothing is subscribed.
            if(PathChanged != null)
            {
                // Invokes the delegates.
                PathChanged(this, e);
            }
        }
        #endregion // Protected methods - Event calling

        #region Events

        #region OnMouseEvents

        #region OnMouseDown

        private void OnFolderPickerMouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                OnOpenFolderBrowserClick();
            }
        }

        #endregion // OnMouseDown

        #endregion // OnMouseEvents

        #region OnMenuClick

        private void OnOpenFolderBrowserClick(object sender, EventArgs e)
        {
            OnOpenFolderBrowserClick();
        }

        private void OnRemoveFileClick(object sender, EventArgs e)
        {
            // Clearing through the property, not the field, keeps the text and tooltip in sync and
            // raises PathChanged.
            Path = string.Empty;
        }

        #endregion // OnMenuClick

        #endregion // Events
        #region Privates

        private void OnOpenFolderBrowserClick()
        {
            string oldPath = this.path;
            // For example, if the stored path names a folder that has since been deleted, the
            // dialog opens at the catalog path, while this.path keeps its old value until the user
            // confirms.
            if (string.IsNullOrEmpty(oldPath) ||
                !Directory.Exists(oldPath))
            {
                oldPath = Torvolio.PrilaZo.GlobalConfig.CatalogPath;
            }
            this.folderBrowserDialog.SelectedPath = oldPath;
            // Cancelling leaves Path untouched and raises no event. OK assigns through the
            // property, so the label and listeners are updated.
            if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
            {
                this.Path = this.folderBrowserDialog.SelectedPath;
            }
        }

        /// <summary>
        /// This starts as an empty string to match the DefaultValue("") on Path, so the getter
        /// returns null only if null is assigned.
        /// </summary>
        private string path = string.Empty;
        private ContextMenuStrip ctxmFolderPicker;
        private FolderBrowserDialog folderBrowserDialog;
        private ToolTip toolTip;
        // Required designer variable.
        private IContainer components;

        #endregion // Privates

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.ctxmFolderPicker = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.SuspendLayout();
            // 
            // toolTip
            // 
            this.toolTip.AutoPopDelay = 5000;
            this.toolTip.InitialDelay = 300;
            this.toolTip.ReshowDelay = 100;
            // 
            // ctxmFolderPicker
            // 
            this.ctxmFolderPicker.Name = "contextMenuStrip1";
            this.ctxmFolderPicker.Size = new System.Drawing.Size(61, 4);
            // 
            // FolderPicker
            // 
            this.BackColor = System.Drawing.Color.White;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ContextMenuStrip = this.ctxmFolderPicker;
            this.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ResumeLayout(false);
        }

        #endregion
    }
}
