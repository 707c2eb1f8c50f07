/*
 * Runs an edit dialog over a CyDialogData object that is bound through a ShowDialog overload or,
 * for a modeless dialog, at load. At init the data is written into the controls. Control edits
 * raise DialogChanging, which only marks the data as changing. DialogMayChanged, Apply or an OK
 * close then commits that mark through DialogChanged, which reads the controls back through the
 * overridable UpdateDialogData and flags invalid data. Provider interfaces on the data decide
 * which defaults, options, preview and preset buttons appear and act. CyDialogChangeEventArgs
 * carries the reason and payload of a change.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyVisu;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyGUI.Base
{
    /// <summary>
    /// Base for data-editing dialogs: subclasses override UpdateDialogData to move values between
    /// controls and the bound data, and this class handles binding, change tracking, validation on
    /// OK, and the optional function buttons.
    /// </summary>
    public class CyDialog : CyBaseDialog
    {
        #region Fields

        /// <summary>
        /// Bound data; set only by the ShowDialog overloads, and in the CyDialogData overload it is
        /// a clone of the caller's object, so edits stay private until OK.
        /// </summary>
        private CyDialogData data;
        private readonly IContainer components;
        /// <summary>
        /// While true, the three change handlers return at once, so no change is tracked, read back
        /// or validated.
        /// </summary>
        protected bool updatingDialogData;

        #endregion

        #region Construction and Destruction

        public CyDialog()
            : this(DialogCreateFlags.None)
        {
        }

        /// <summary>
        /// The dialog listens to its own events, so a derived dialog only has to raise
        /// DialogChanging, DialogChanged or DialogMayChanged from its controls to get change
        /// tracking.
        /// </summary>
        public CyDialog(DialogCreateFlags createFlags)
            : base(createFlags)
        {
            InitializeComponent();
            InitDialog       += new CyInitDialogEventHandler(OnInitDialog);
            FinishingDialog  += new CyFinishDialogEventHandler(OnFinishingDialog);
            FinishedDialog   += new CyFinishDialogEventHandler(OnFinishedDialog);
            DialogChanging   += new System.EventHandler(this.OnDialogChanging);
            DialogChanged    += new System.EventHandler(this.OnDialogChanged);
            DialogMayChanged += new System.EventHandler(this.OnDialogMayChanged);
            // local events
            if (btnApply != null)
                btnApply.Click += new EventHandler(btnApply_Click);
            if (btnDefault != null)
                btnDefault.Click += new EventHandler(btnDefault_Click);
            if (btnOptions != null)
                btnOptions.Click += new EventHandler(btnOptions_Click);
            if (btnPreview3D != null)
                btnPreview3D.Click += new EventHandler(btnPreview3D_Click);
            if (btnPresetNew != null)
                btnPresetNew.Click += new EventHandler(btnPresetNew_Click);
            if (btnPresetOpen != null)
                btnPresetOpen.Click += new EventHandler(btnPresetOpen_Click);
            if (btnPresetSave != null)
                btnPresetSave.Click += new EventHandler(btnPresetSave_Click);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) components.Dispose();
                // A new delegate built from the same target and method compares equal to the one
                // added in the constructor, so these removals detach the original handlers.
                InitDialog       -= new CyInitDialogEventHandler(OnInitDialog);
                FinishingDialog  -= new CyFinishDialogEventHandler(OnFinishingDialog);
                FinishedDialog   -= new CyFinishDialogEventHandler(OnFinishedDialog);
                DialogChanging   -= new System.EventHandler(this.OnDialogChanging);
                DialogChanged    -= new System.EventHandler(this.OnDialogChanged);
                DialogMayChanged -= new System.EventHandler(this.OnDialogMayChanged);
                // local events
                if (btnApply != null)
                    btnApply.Click -= new EventHandler(btnApply_Click);
                if (btnDefault != null)
                    btnDefault.Click -= new EventHandler(btnDefault_Click);
                if (btnOptions != null)
                    btnOptions.Click -= new EventHandler(btnOptions_Click);
                if (btnPreview3D != null)
                    btnPreview3D.Click -= new EventHandler(btnPreview3D_Click);
                if (btnPresetNew != null)
                    btnPresetNew.Click -= new EventHandler(btnPresetNew_Click);
                if (btnPresetOpen != null)
                    btnPresetOpen.Click -= new EventHandler(btnPresetOpen_Click);
                if (btnPresetSave != null)
                    btnPresetSave.Click -= new EventHandler(btnPresetSave_Click);
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CyDialog));
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
            this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
            this.Name = "CyDialog";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
            this.Text = resources.GetString("$this.Text");
        }
        #endregion

        #region Properties

        public CyDialogData Data
        {
            get
            {
                return data;
            }
        }

        #endregion

        #region Events

        [Description("Should be fired when a dialog's control-value is changing.")]
        [Category("CyDialog")]
        public event EventHandler DialogChanging;
        [Category("CyDialog")]
        [Description("Should be fired when a dialog's control-value has changed.")]
        public event EventHandler DialogChanged;
        [Category("CyDialog")]
        [Description("Should be fired when a dialog's control-value may have changed.")]
        public event EventHandler DialogMayChanged;
        #endregion

        #region Event Handlers

        /// <summary>
        /// Styles every control tree first, then calls UpdateDialogData(false) to fill the controls
        /// from the data.
        /// </summary>
        protected virtual void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            foreach (Control ctrl in Controls)
            {
                SetBorderStyle(ctrl);
            }
            UpdateDialogData(false);
        }

        protected virtual void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            // Only an OK close is checked; Cancel and other results close without reading or
            // validating the controls.
            if (e.Result != DialogResult.OK) return;
            // Commits any pending edit first; if that readback marks the data invalid, the check
            // below cancels the close and the dialog stays open.
            OnDialogMayChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.FinishingDialog, e));
            // check data validation
            if (data != null)
            {
                if (!data.Validated)
                {
                    // cancel close: values are invalid
                    e.Cancel = true;
                }
            }
        }

        protected virtual void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
        {
        }

        /// <summary>
        /// First half of a two-step commit: an edit only sets Changing here, and OnDialogMayChanged
        /// later does the costly readback once.
        /// </summary>
        protected void OnDialogChanging(object sender, EventArgs e)
        {
            if (data == null)
                return;
            if (updatingDialogData)
                return;
            data.Changing = true;
        }

        /// <summary>
        /// Reads the controls back with UpdateDialogData(true); valid data raises its Changed
        /// notification with the incoming args, invalid data is marked so an OK close is cancelled,
        /// and any other outcome leaves the data untouched.
        /// </summary>
        protected virtual void OnDialogChanged(object sender, EventArgs e)
        {
            if (data == null)
                return;
            if (updatingDialogData)
                return;
            switch (CyDialogPage.Outcome(UpdateDialogData(true)))
            {
                case UpdateDialogDataResult.DataValidated:
                    data.OnChanged(e);
                    break;
                case UpdateDialogDataResult.DataInvalid:
                    data.Validated = false;
                    break;
            }
        }

        /// <summary>
        /// Commits only when an edit is pending. Example: typing sets Changing; pressing Apply
        /// calls this, which runs OnDialogChanged once and clears Changing, so a second call with
        /// no new edit does nothing.
        /// </summary>
        protected void OnDialogMayChanged(object sender, EventArgs e)
        {
            if (data == null)
                return;
            if (updatingDialogData)
                return;
            if (data.Changing)
            {
                OnDialogChanged(sender, e);
                // Cleared after the readback, so an invalid readback still clears the flag while
                // leaving Validated false.
                data.Changing = false;
            }
        }

        /// <summary>
        /// A modeless dialog never passes through the ShowDialog overloads, so the title, init and
        /// data subscriptions they perform are repeated here at load.
        /// </summary>
        protected override void CyBaseDialog_Load(object sender, EventArgs e)
        {
            base.CyBaseDialog_Load(sender, e);
            if (!Modal)
            {
                if (data != null)
                    Text = data.DialogTitle;
                // A customized title wins over the data's own title.
                if (CustomizedDialogTitle != null)
                    Text = CustomizedDialogTitle;
                initDialogArgs = new CyInitDialogEventArgs(data);
                OnInitDialog(initDialogArgs);
                finishDialogArgs = new CyFinishDialogEventArgs(data, DialogResult.Cancel);
                // Subscribing lets the data push refreshes into the controls and button states
                // while the dialog is open; Closing removes them again.
                if (data != null)
                {
                    data.UpdateDialog += new CyUpdateDialogEventHandler(OnUpdateDialog);
                    data.UpdateDialogUI += new CyUpdateDialogEventHandler(OnUpdateDialogUI);
                }
            }
        }

        protected override void CyBaseDialog_Closing(object sender, CancelEventArgs e)
        {
            base.CyBaseDialog_Closing(sender, e);
            // Unsubscribes only when the close goes ahead; a cancelled close keeps the dialog
            // bound.
            if (!Modal && !e.Cancel && data != null)
            {
                data.UpdateDialog -= new CyUpdateDialogEventHandler(OnUpdateDialog);
                data.UpdateDialogUI -= new CyUpdateDialogEventHandler(OnUpdateDialogUI);
            }
        }

        private void btnApply_Click(object sender, EventArgs e)
        {
            try
            {
                // Pending edits are read back before applying, so Apply uses what the controls
                // currently show.
                OnDialogMayChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.ApplyData, e));
                ApplyDialogData(true);
            }
            catch (Exception ex)
            {
                // Exceptions from readback or apply are logged, not rethrown, and the dialog stays
                // open.
                Logging.Log(this, "btnApply_Click", ex.Message, LoggingType.Error);
            }
        }

        /// <summary>
        /// Acts only when the data implements ICyDialogDefaultsProvider; otherwise the click does
        /// nothing.
        /// </summary>
        private void btnDefault_Click(object sender, EventArgs e)
        {
            ICyDialogDefaultsProvider defaultsProvider = data as ICyDialogDefaultsProvider;
            if (defaultsProvider != null)
            {
                try
                {
                    // Persistence is held off while defaults are written, so the writes are
                    // persisted together once in the finally block, which also runs and persists
                    // when writing throws.
                    GlobalConfig.UserConfig.SuppressPersistence = true;
                    CyDialogDefaultsEventArgs eventArgs = new CyDialogDefaultsEventArgs();
                    eventArgs.ConfigCategory = GlobalConfig.Categories[data.GetCategoryName(CyConfigCategoryType.DefaultDialogData), true];
                    defaultsProvider.WriteDefaults(eventArgs);
                    // The data is told after the provider has written the defaults, with the same
                    // args and category.
                    data.OnWrittenDefaults(eventArgs);
                }
                finally
                {
                    GlobalConfig.UserConfig.SuppressPersistence = false;
                    if(GlobalConfig.UserConfig.HasUnpersistedChanges)
                        GlobalConfig.UserConfig.PersistChanges();
                }
            }
        }
        
        private void btnOptions_Click(object sender, EventArgs e)
        {
            // The data takes precedence; the dialog itself is the fallback options provider.
            ICyDialogOptionsProvider optionsProvider = data as ICyDialogOptionsProvider;
            if (optionsProvider == null)
                optionsProvider = this as ICyDialogOptionsProvider;
            if (optionsProvider != null)
            {
                // The options window is created once and reused until it closes; the Closed
                // handler drops it so the next click builds a new one.
                if (optionsWindow == null)
                {
                    // create and initialize the window, if it doesn't exist yet
                    optionsWindow = new OptionsToolWindow(this);
                    optionsWindow.SlideDirection = CySlideDialog.SlideDirectionType.Right;
                    optionsWindow.OptionChanged += new OptionsEventHandler(optionsWindow_OptionChanged);
                    optionsWindow.Closed += new EventHandler(optionsWindow_Closed);
                }
                // only update the window, if it isn't expanded at the moment
                if (!optionsWindow.IsExpanded)
                {
                    optionsWindow.PropertyGrid.SelectedObject = optionsProvider.Options;
                }
                // Slide runs on every click, whether the window was just created or reused.
                optionsWindow.Slide();
            }
        }

        /// <summary>
        /// Detaches from the closed window and clears the field so it can be collected and
        /// recreated on demand.
        /// </summary>
        private void optionsWindow_Closed(object sender, EventArgs e)
        {
            optionsWindow.OptionChanged -= new OptionsEventHandler(optionsWindow_OptionChanged);
            optionsWindow.Closed -= new EventHandler(optionsWindow_Closed);
            optionsWindow = null;
        }


        /// <summary>
        /// Same lazy pattern as the options window, but the provider must be the data.
        /// </summary>
        private void btnPreview3D_Click(object sender, EventArgs e)
        {
            ICyDialogPreviewProvider previewProvider = data as ICyDialogPreviewProvider;
            if (previewProvider != null)
            {
                if (previewWindow == null)
                {
                    // create and initialize the window, if it doesn't exist yet
                    previewWindow = new PreviewToolWindow(this);
                    previewWindow.SlideDirection = CySlideDialog.SlideDirectionType.Right;
                    previewWindow.Closed += new EventHandler(previewWindow_Closed);
                }
                // only update the window, if it isn't expanded at the moment
                if (!previewWindow.IsExpanded)
                { 
                    // Order matters: the provider gets the preview control before it creates its
                    // preview object, and only then is it handed to the window.
                    previewProvider.Preview3D = previewWindow.PreviewControl;
                    previewProvider.CreatePreviewObject();
                    previewWindow.PreviewProvider = previewProvider;
                }
                previewWindow.Slide();
            }
        }

        /// <summary>
        /// The provider's link to the closed window's control is cleared so it does not keep
        /// drawing into a disposed control.
        /// </summary>
        private void previewWindow_Closed(object sender, EventArgs e)
        {
            previewWindow.Closed -= new EventHandler(previewWindow_Closed);
            previewWindow = null;
            ICyDialogPreviewProvider previewProvider = data as ICyDialogPreviewProvider;
            if (previewProvider != null)
            {
                previewProvider.Preview3D = null;
            }
        }


        /// <summary>
        /// The three preset buttons forward to the data's preset provider and do nothing if the
        /// data does not implement it.
        /// </summary>
        private void btnPresetNew_Click(object sender, EventArgs e)
        {
            ICyDialogPresetProvider presetProvider = data as ICyDialogPresetProvider;
            if (presetProvider != null)
            {
                presetProvider.InitPresetData();
            }
        }

        private void btnPresetOpen_Click(object sender, EventArgs e)
        {
            ICyDialogPresetProvider presetProvider = data as ICyDialogPresetProvider;
            if (presetProvider != null)
            {
                presetProvider.LoadPresetData();
            }
        }

        private void btnPresetSave_Click(object sender, EventArgs e)
        {
            ICyDialogPresetProvider presetProvider = data as ICyDialogPresetProvider;
            if (presetProvider != null)
            {
                presetProvider.SavePresetData();
            }
        }

        #endregion

        #region Virtual Functions

        internal override void AdaptMinimumDialogHeight()
        {
            AdaptDialogHeight();
        }

        /// <summary>
        /// Only grows the dialog. Example: minimum 300 and height 250 gives 300; height 400 stays
        /// 400.
        /// </summary>
        internal override void AdaptDialogHeight()
        {
            Height = Math.Max(minimumDialogHeight, Height);
        }

        internal override void ActivateInitiallyFocusedControl()
        {
            ActivateInitiallyFocusedControl(initiallyFocusedControl);
        }

        /// <summary>
        /// Shows only the buttons whose provider interface is implemented, then lets the base
        /// rearrange the visible ones.
        /// </summary>
        internal override void UpdateDynamicFunctionButtonsVisibility(CyDialogUpdateEventArgs e)
        {
            // Hidden dialogs skip the update and keep their current button states.
            if (!this.Visible) return;
            if (btnDefault != null)
                btnDefault.Visible = (data is ICyDialogDefaultsProvider);
            // && binds tighter than ||, so the button shows when the data is an options provider
            // or the dialog itself is one, even with no data.
            if (btnOptions != null)
                btnOptions.Visible = (data != null && data is ICyDialogOptionsProvider || this is ICyDialogOptionsProvider);
            // With no data these buttons keep their current visibility instead of being hidden.
            if (btnPreview3D != null && data != null)
                btnPreview3D.Visible = (data is ICyDialogPreviewProvider);
            if (btnHtmlHelp != null && data != null)
                btnHtmlHelp.Visible = (data is ICyDialogPreviewProvider);
            if ((btnPresetNew != null) && (data != null))
                btnPresetNew.Visible = (data is ICyDialogPresetProvider);
            if ((btnPresetOpen != null) && (data != null))
                btnPresetOpen.Visible = (data is ICyDialogPresetProvider);
            if ((btnPresetSave != null) && (data != null))
                btnPresetSave.Visible = (data is ICyDialogPresetProvider);
            RelocateDynamicButtons();
        }

        /// <summary>
        /// Apply is enabled only while the data reports unapplied changes.
        /// </summary>
        internal override void UpdateContextButtonsStatus()
        {
            if (btnApply != null)
                btnApply.Enabled = data.Changed;
        }
        #endregion

        #region Show the Dialog

        public DialogResult ShowDialog()
        {
            return ShowDialog(null, (CyDialogData)null);
        }

        public DialogResult ShowDialog(IWin32Window owner)
        {
            return ShowDialog(owner, (CyDialogData)null);
        }

        public DialogResult ShowDialog(CyDialogData dataObject)
        {
            return ShowDialog(null, dataObject);
        }

        /// <summary>
        /// Runs the dialog on a clone of dataObject: the caller's object changes only on OK,
        /// through CopyValuesFrom. With a null dataObject the dialog keeps whatever data is already
        /// bound.
        /// </summary>
        public DialogResult ShowDialog(IWin32Window owner, CyDialogData dataObject)
        {
            if (dataObject != null)
            {
                data = (CyDialogData)dataObject.Clone();
            }
            if (data != null)
                Text = data.DialogTitle;
            if (CustomizedDialogTitle != null)
                Text = CustomizedDialogTitle;
            initDialogArgs = new CyInitDialogEventArgs(data);
            OnInitDialog(initDialogArgs);
            finishDialogArgs = new CyFinishDialogEventArgs(data, DialogResult.Cancel);
            // Data events are wired only for the modal loop and unwired right after it, so the
            // data does not call into the closed dialog.
            if (data != null)
            {
                data.UpdateDialog += new CyUpdateDialogEventHandler(OnUpdateDialog);
                data.UpdateDialogUI += new CyUpdateDialogEventHandler(OnUpdateDialogUI);
            }
            DialogResult result = base.ShowDialog(owner);
            if (data != null)
            {
                data.UpdateDialog -= new CyUpdateDialogEventHandler(OnUpdateDialog);
                data.UpdateDialogUI -= new CyUpdateDialogEventHandler(OnUpdateDialogUI);
            }
            // Both conditions are needed: Cancel leaves the caller's object as it was, and with no
            // dataObject there is nothing to copy into.
            if (result == DialogResult.OK && dataObject != null)
            {
                // Apply changes
                dataObject.CopyValuesFrom(data);
                dataObject.UpdateDialogData();
            }
            // as the page dialog does after its modal loop (the base raises it only for a modeless dialog)
            OnFinishedDialog();
            // The preview window and link are removed before the data is disposed.
            RemovePreviewObjectsFromDisplay();
            // The clone is owned by the dialog, so it is disposed here and the field cleared for
            // the next show.
            if (data != null)
            {
                data.Dispose();
                data = null;
            }
            return result;
        }

        public DialogResult ShowDialog(ICyDialogObject dialogObject)
        {
            return ShowDialog(null, dialogObject);
        }

        public DialogResult ShowDialog(IWin32Window owner, ICyDialogObject dialogObject)
        {
            return ShowDialog(owner, dialogObject, 0);
        }

        /// <summary>
        /// Edits the item at dataIndex of the list the dialog object returns, and applies it back
        /// to that object on OK; every list item is disposed afterwards.
        /// </summary>
        public DialogResult ShowDialog(IWin32Window owner, ICyDialogObject dialogObject, int dataIndex)
        {
            IList data = null;
            if (dialogObject != null)
            {
                data = dialogObject.GetDataFromObject(true);
            }
            // If the list is null or too short for the index, no item is bound and the field keeps
            // its previous value; with an empty list and index 0 nothing is picked.
            if (data != null && data.Count > dataIndex)
            {
                this.data = data[dataIndex] as CyDialogData;
                this.data.DataIndex = dataIndex;
            }
            if (this.data != null)
                Text = this.data.DialogTitle;
            if (CustomizedDialogTitle != null)
                Text = CustomizedDialogTitle;
            initDialogArgs = new CyInitDialogEventArgs(this.data);
            OnInitDialog(initDialogArgs);
            finishDialogArgs = new CyFinishDialogEventArgs(this.data, DialogResult.Cancel);
            if (this.data != null)
            {
                this.data.UpdateDialog += new CyUpdateDialogEventHandler(OnUpdateDialog);
                this.data.UpdateDialogUI += new CyUpdateDialogEventHandler(OnUpdateDialogUI);
            }
            // Data events are wired only for the modal loop, as in the other ShowDialog overload.
            DialogResult result = base.ShowDialog(owner);
            if (this.data != null)
            {
                this.data.UpdateDialog -= new CyUpdateDialogEventHandler(OnUpdateDialog);
                this.data.UpdateDialogUI -= new CyUpdateDialogEventHandler(OnUpdateDialogUI);
            }
            // InitializeUpdate and FinalizeUpdate bracket the apply, with the flag from the first
            // passed to the second.
            if (dialogObject != null && result == DialogResult.OK)
            {
                // Apply changes
                bool updating = dialogObject.InitializeUpdate();
                dialogObject.ApplyDataToObject(this.data, null);
                // This uses the field, not the list; if no item was picked at the index the field
                // may be null here, and there is nothing to notify.
                if (this.data != null)
                    this.data.UpdateDialogData(dialogObject);
                dialogObject.FinalizeUpdate(updating);
            }
            // After the modal loop this overload also removes preview objects and then disposes
            // every CyDialogData item in the list.
            OnFinishedDialog();
            RemovePreviewObjectsFromDisplay();
            if (data != null)
            {
                foreach (object item in data)
                {
                    CyDialogData dlgData = item as CyDialogData;
                    if (dlgData != null)
                    {
                        dlgData.Dispose();
                    }
                }
            }
            return result;
        }

        #endregion

        #region Data Update

        /// <summary>
        /// Writes the bound data into its parent dialog object. It expects bound data, and does
        /// nothing when the parent is not an ICyDialogObject.
        /// </summary>
        protected void ApplyDialogData(bool updateHost)
        {
            ICyDialogObject dialogObject = data.Parent as ICyDialogObject;
            if (dialogObject != null)
            {
                // Without updateHost the bracket calls are skipped and this value is never used.
                bool updating = true; 
                if (updateHost)
                {
                    updating = dialogObject.InitializeUpdate();
                }
                // Change flags are reset and the data is notified only when the object reports the
                // apply succeeded; otherwise Apply stays enabled.
                if (dialogObject.ApplyDataToObject(data, null))
                {
                    data.Changing = false;
                    data.Changed = false;
                    data.UpdateDialogData(dialogObject);
                }
                if (updateHost)
                {
                    dialogObject.FinalizeUpdate(updating);
                }
            }
        }

        /// <summary>
        /// Derived dialogs override this: with true it reads the controls into the data, with false
        /// it writes the data to the controls.
        /// </summary>
        /// <summary>
        /// The dialog is closed: its preview window goes and the data no longer shows its preview
        /// object there.
        /// </summary>
        private void RemovePreviewObjectsFromDisplay()
        {
            // Closing the window also runs previewWindow_Closed, which clears the field.
            if (previewWindow != null)
                previewWindow.Close();
            ICyDialogPreviewProvider previewProvider = data as ICyDialogPreviewProvider;
            if (previewProvider != null)
                previewProvider.Preview3D = null;
        }

        /// <summary>
        /// The base does no transfer and returns NoOperation, which leaves OnDialogChanged with
        /// nothing to commit.
        /// </summary>
        protected virtual UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            return UpdateDialogDataResult.NoOperation;
        }

        /// <summary>
        /// A refresh pushed by the data rewrites the controls from the data.
        /// </summary>
        protected virtual void OnUpdateDialog(object sender, CyUpdateDialogEventArgs e)
        {
            UpdateDialogData(false);
        }

        protected virtual void OnUpdateDialogUI(object sender, CyUpdateDialogEventArgs e)
        {
            UpdateContextButtonsStatus();
        }

        /// <summary>
        /// Recursive and static: walks the control tree depth first and gives standard controls a
        /// flat or system look.
        /// </summary>
        public static void SetBorderStyle(Control control)
        {
            // A transparent control is left as it is, and so are all its children, because this
            // return comes before the recursion.
            if (control.BackColor == Color.Transparent) return;
            // set the radio buttons and check boxes to flat style
            Button button = control as Button;
            if (button != null)
            {
                // Only untouched Standard buttons are changed; a button with an image gets Flat,
                // because System style leaves drawing to the OS, which does not show the button's
                // image.
                if (button.FlatStyle == FlatStyle.Standard)
                    button.FlatStyle = button.Image != null ? FlatStyle.Flat : FlatStyle.System;
            }
            GroupBox groupBox = control as GroupBox;
            if (groupBox != null)
            {
                // Group boxes and radio buttons are set whatever their current style; the other
                // types only when still Standard.
                groupBox.FlatStyle = FlatStyle.System;
            }
            ComboBox comboBox = control as ComboBox;
            if (comboBox != null)
            {
                if (comboBox.FlatStyle == FlatStyle.Standard)
                    comboBox.FlatStyle = FlatStyle.Flat;
            }
            CheckBox checkBox = control as CheckBox;
            if (checkBox != null)
            {
                if (checkBox.FlatStyle == FlatStyle.Standard)
                    checkBox.FlatStyle = FlatStyle.System;
            }
            RadioButton radioButton = control as RadioButton;
            if (radioButton != null)
            {
                radioButton.FlatStyle = FlatStyle.Flat;
            }
            foreach (Control child in control.Controls)
            {
                SetBorderStyle(child);
            }
        }
        #endregion
    }

    /// <summary>
    /// Event args for dialog changes: the reason, an update level, optional payloads and, when a
    /// click or finish event caused the change, that event's args.
    /// </summary>
    public class CyDialogChangeEventArgs : EventArgs
    {
        #region Fields

        // additional dialog-specific data associated with this change
        private object data;

        // additional user-specific data added to the dialog-change event
        private object tag;

        // indicates, if the update operation is allowed to translate elements:
        //   0 (unspecified) allows full update
        //   100 (low)       optimizes according to translation of indices
        //   300 (medium)    optimizes according to translation of elements
        //   500 (high)      optimizes according to known information in context
        // ensure @UpdateLevelUnspecified < @UpdateLevelLow
        //    and @UpdateLevelLow < @UpdateLevelMedium
        //    and @UpdateLevelMedium < @UpdateLevelHigh
        public const int UpdateLevelUnspecified = 0;
        public const int UpdateLevelLow = 100;
        public const int UpdateLevelMedium = 300;
        public const int UpdateLevelHigh = 500;
        /// <summary>
        /// Set through UpdateLevel; all constructors start at UpdateLevelUnspecified.
        /// </summary>
        private int updateLevel;

        // indicates, which reason causes this update operation
        private DialogChangeReason reason;

        // contains arguments of the dialog that has been finished
        private readonly EventArgs innerEventArgs;

        #endregion

        #region Construction and Destruction

        /// <summary>
        /// All fields start empty and the reason is Unknown.
        /// </summary>
        public CyDialogChangeEventArgs()
        {
            this.reason = DialogChangeReason.Unknown;
            this.updateLevel = UpdateLevelUnspecified;
            this.data = null;
            this.tag = null;
            this.innerEventArgs = null;
        }

        /// <summary>
        /// For a change carrying its own payload; InnerEventArgs stays null.
        /// </summary>
        public CyDialogChangeEventArgs(DialogChangeReason reason, object data)
        {
            this.reason = reason;
            this.updateLevel = UpdateLevelUnspecified;
            this.data = data;
            this.tag = null;
            this.innerEventArgs = null;
        }

        /// <summary>
        /// Wraps the event that caused the change, such as the finish args on OK or the Apply click
        /// args, which reach the data's Changed notification unchanged.
        /// </summary>
        public CyDialogChangeEventArgs(DialogChangeReason reason, EventArgs embeddedDialogEventArgs)
        {
            this.reason = reason;
            this.updateLevel = UpdateLevelUnspecified;
            this.data = null;
            this.tag = null;
            this.innerEventArgs = embeddedDialogEventArgs;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// <q>Reason</q> indicates why the event has been added to the event queue,
        /// e.g. FinishingDialog or ApplyData.
        /// </summary>
        public DialogChangeReason Reason
        {
            // Settable, so a handler can relabel the change.
            get
            {
                return reason;
            }
            set
            {
                reason = value;
            }
        }

        /// <summary>
        /// Indicates, if the update operation is allowed to translate elements.
        ///   0 (unspecified) allows full update
        /// 100 (low)       optimizes according to translation of indices
        /// 300 (medium)    optimizes according to translation of elements
        /// 500 (high)      optimizes according to known information in context
        /// </summary>
        public int UpdateLevel
        {
            get
            {
                return updateLevel;
            }
            set
            {
                updateLevel = value;
            }
        }

        /// <summary>
        /// Custom event argument data which can be specified by the object owning the event.
        /// </summary>
        public object Data
        {
            get
            {
                return data;
            }
            set
            {
                data = value;
            }
        }

        /// <summary>
        /// Custom event argument tag which can be specified by the dialog owning the event.
        /// </summary>
        public object Tag
        {
            get
            {
                return tag;
            }
            set
            {
                tag = value;
            }
        }
        /// <summary>
        /// Contains arguments of the dialog that has been finished.
        /// </summary>
        public EventArgs InnerEventArgs
        {
            // Read-only: the wrapped args are fixed by the constructor.
            get
            {
                return innerEventArgs;
            }
        }
        #endregion
    }
}
