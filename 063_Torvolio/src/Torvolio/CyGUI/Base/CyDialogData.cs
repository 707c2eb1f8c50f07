namespace Torvolio.CyGUI.Base
{
    using System;
    using System.Collections;
    using System.Diagnostics;
    using System.Reflection;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Runtime.Serialization;

    using Infragistics.Win.UltraWinTabControl;

    using Torvolio.PrilaZo;
    using Torvolio.CyMath;
    using Torvolio.PrilaZo.Serialization;
    using Torvolio.PrilaZo.Configuration;

    /// <summary>
    /// Base class that holds the information to be modified.
    /// </summary>
    [Serializable]
    public abstract class CyDialogData : 
        ICloneable, IDisposable, ISerializable, IDeserializationCallback, 
        ICyDialogService, ICyConfigCategoryProvider, ICopyable<CyDialogData>
    {
        #region Structs...
        #endregion

        #region Delegates...
        #endregion

        #region Events...

        #endregion

        #region Fields...
        private object parent = null;

        private int dataIndex = 0;

        private bool changing = false;

        private bool changed = false;

        private bool validated = true;

        private IList dialogDataObjects = null;

        private int dataVersion = 0;

        private bool disposed = false;

        /// <summary>
        /// The prefered page dialog type.
        /// </summary>
        protected PageDialogType preferedPageDialog;
        #endregion

        #region Properties...

        #endregion

        #region Constants...
        #endregion

        #region Constructors and destructors...
        /// <summary>
        /// Constructs a new CyDialogData.
        /// </summary>
        public
        CyDialogData()
        {
            dataVersion = 0;
        }

        /// <summary>
        /// Constructs a new CyDialogData.
        /// </summary>
        public
        CyDialogData(CyDialogData source)
        {
            // This is a shallow copy: the parent reference and the dialogDataObjects list are
            // shared with the source, not duplicated. Adding to or removing from one list is seen
            // by both objects.
            parent = source.parent;
            dataIndex = source.dataIndex;
            changing = source.changing;
            changed = source.changed;
            validated = source.validated;
            dialogDataObjects = source.dialogDataObjects;
            preferedPageDialog = source.preferedPageDialog;
            dataVersion = source.dataVersion;
        }
        #endregion Constructors and destructors

        #region Methods...

        #region Serialization...
        /// <summary>
        /// Constructs a new CyDialogData.
        /// </summary>
        protected
        CyDialogData(SerializationInfo info, StreamingContext context)
        {
            // The key names must match those written in GetObjectData. Only these two fields are
            // restored here; parent, dataIndex, the flags and the contained objects keep their
            // field defaults.
            preferedPageDialog = (PageDialogType)info.GetValue("PreferedPageDialog", typeof(PageDialogType));
            dataVersion = (int)info.GetValue("DataVersion", typeof(int));
        }
        #endregion Serialization

        #region Base overrides...
        #endregion Base overrides

        #region Other methods...
        /// <summary>
        /// Gets a contained dialog data object by a specific type.
        /// </summary>
        /// <param name="dataType">The type of the requested object.</param>
        /// <returns>The requested object if found, otherwise null.</returns>
        public
        CyDialogData
        GetDialogDataByType(
            Type dataType
            )
        {
            if (dialogDataObjects != null)
            {
                foreach (object obj in dialogDataObjects)
                {
                    // Compares the exact runtime type, so a subclass of dataType does not match.
                    // The first match in list order is returned. Null entries in the list would
                    // throw here.
                    if (obj.GetType() == dataType)
                    {
                        return obj as CyDialogData;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Provides a mechanism to invoke a dialog data event.
        /// </summary>
        public
        void
        InvokeEvent(
            DialogDataEventType eventType,
            object target,
            EventArgs eventArgs
            )
        {
            // Event types not listed here are ignored without an error.
            switch (eventType)
            {
                case DialogDataEventType.AppliedToData:
                    FireAppliedToData();
                    break;
                case DialogDataEventType.AppliedToObject:
                // the window's grid, line width and guide toggles hand their changed settings on under this name
                case DialogDataEventType.UpdateSelectedValuesFromUI:
                    FireAppliedToObject(target);
                    break;
                case DialogDataEventType.DialogRequest:
                    // If the args are not CyDialogRequestEventArgs, the handlers receive null.
                    FireDialogRequest(eventArgs as CyDialogRequestEventArgs);
                    break;
                case DialogDataEventType.UpdateDialog:
                // the solar yield pages tell the pages of the dialog so after a new computation or plant section
                case DialogDataEventType.Update:
                case DialogDataEventType.PageChanged:
                    FireUpdateDialog(eventArgs);
                    break;
                case DialogDataEventType.UpdateDialogUI:
                    FireUpdateDialogUI();
                    break;
            }
        }

        /// <summary>
        /// May be implemented by derived classes to perform additional operations
        /// when some default values have been written to persistent storage.
        /// </summary>
        /// <param name="eventArgs">
        /// An instance containing the event data.
        /// </param>
        /// <summary>
        /// The dialog changed this data: it now differs from its object (Apply is enabled) and a
        /// preview shows the change.
        /// </summary>
        public
        void
        OnChanged(
            EventArgs e
            )
        {
            Changed = true;
            UpdatePreviewObject(e);
        }

        /// <summary>
        /// The values of the dialog were copied into this data (dialog closed with OK).
        /// </summary>
        public
        void
        UpdateDialogData()
        {
            FireAppliedToData();
        }

        /// <summary>
        /// This data was applied to its object (OK or Apply of the dialog).
        /// </summary>
        public
        void
        UpdateDialogData(
            object target
            )
        {
            FireAppliedToObject(target);
        }

        protected internal
        virtual
        void
        OnWrittenDefaults(
            CyDialogDefaultsEventArgs eventArgs
            )
        { }
        #endregion Other methods

        #region -- Events --
        #region UpdateDialog
        /// <summary>
        /// Occurs when the dialog needs to be updated after its data has been
        /// changed.
        /// </summary>
        [Category("CyDialogData")]
        [Description("Occurs when the dialog needs to be updated after its data has been changed.")]
        public
        event
        CyUpdateDialogEventHandler
        UpdateDialog;

        // No custom event arguments...
        #endregion UpdateDialog

        #region UpdateDialogUI
        /// <summary>
        /// Occurs when the dialog's UI needs to be updated.
        /// </summary>
        [Category("CyDialogData")]
        [Description("Occurs when the dialog's UI needs to be updated.")]
        public
        event
        CyUpdateDialogEventHandler
        UpdateDialogUI;

        // No custom event arguments...
        #endregion UpdateDialogUI

        #region AppliedToObject
        /// <summary>
        /// Occurs after this data object has been applied to its parent object.
        /// </summary>
        [Category("CyDialogData")]
        [Description("Occurs after this data object has been applied to its parent object.")]
        public
        event
        CyUpdateDialogEventHandler
        AppliedToObject;

        // No custom event arguments...
        #endregion AppliedToObject

        #region AppliedToData
        /// <summary>
        /// Occurs after this data object has been applied to itself.
        /// </summary>
        [Category("CyDialogData")]
        [Description("Occurs after this data object has been applied to itself.")]
        public
        event
        CyUpdateDialogEventHandler
        AppliedToData;

        // No custom event arguments...
        #endregion AppliedToData

        #region DialogRequest
        /// <summary>
        /// May be fired by this data object to perform different tasks on the
        /// parent page dialog.
        /// </summary>
        [Category("CyDialogData")]
        [Description("May be fired by this data object to perform different tasks on the parent page dialog.")]
        public
        event
        CyDialogRequestEventHandler
        DialogRequest;

        // No custom event arguments...
        #endregion DialogRequest
        #endregion -- Events --

        #region -- Raise event --
        /// <summary>
        /// Raises the UpdateDialog event.
        /// </summary>
        /// <param name="e"> An CyEventArgs containing the event data. </param>
        protected
        virtual
        void
        FireUpdateDialog(
            EventArgs e
            )
        {
            if (this.UpdateDialog != null)
            {
                // The handlers get null args whatever e holds. e is passed only to the preview
                // update that follows.
                this.UpdateDialog(
                    this,
                    null
                    );
            }

            // This runs even when no handler is attached, so every FireUpdateDialog marks the data
            // Changed and Validated.
            UpdatePreviewObject(e);
        }

        /// <summary>
        /// Raises the UpdateDialogUI event.
        /// </summary>
        protected
        virtual
        void
        FireUpdateDialogUI()
        {
            if (this.UpdateDialogUI != null)
            {
                this.UpdateDialogUI(
                    this,
                    null
                    );
            }
        }

        /// <summary>
        /// Raises the AppliedToObject event.
        /// </summary>
        internal
        void
        FireAppliedToObject(
            object target
            )
        {
            ICyDialogObject iObject = target as ICyDialogObject;
            if (iObject != null)
            {
                // The object's data list is matched by position. dataIndex picks the entry whose
                // AppliedToObject handlers run first, before this object's own handlers. An index
                // that is out of range skips that entry without an error.
                IList dataList = iObject.GetDataFromObject(false);
                if (dataIndex >= 0 &&
                    dataIndex < dataList.Count)
                {
                    // An entry that is not a CyDialogData, or has no subscribers, is skipped. The
                    // sender is this object, not the entry itself.
                    CyDialogData data = dataList[dataIndex] as CyDialogData;
                    if (data != null &&
                        data.AppliedToObject != null)
                    {
                        data.AppliedToObject(
                            this, 
                            new CyUpdateDialogEventArgs(target)
                            );
                    }
                }
            }

            if (this.AppliedToObject != null)
            {
                this.AppliedToObject(
                    this,
                    new CyUpdateDialogEventArgs(target)
                    );
            }
        }

        /// <summary>
        /// Raises the AppliedToData event.
        /// </summary>
        internal
        void
        FireAppliedToData()
        {
            if (this.AppliedToData != null)
            {
                this.AppliedToData(
                    this,
                    new CyUpdateDialogEventArgs()
                    );
            }
        }

        /// <summary>
        /// Raises the DialogRequest event.
        /// </summary>
        /// <param name="eventArgs"> An CyEventArgs containing the event data. </param>
        protected
        virtual
        void
        FireDialogRequest(
            CyDialogRequestEventArgs eventArgs
            )
        {
            if (DialogRequest != null)
            {
                DialogRequest(this, eventArgs);
            }
        }
        #endregion -- Raise event --

        #region -- Constants --
        #endregion -- Constants --
        #endregion Methods

        #region ICyDialogService Members...
        /// <summary>
        /// Gets an parent object of this object.
        /// </summary>
        public
        object
        Parent
        {
            get { return parent; }
            set { parent = value; }
        }

        /// <summary>
        /// Gets an indication whether a change is in progress.
        /// </summary>
        public
        bool
        Changing
        {
            get { return changing; }
            set { changing = value; }
        }

        /// <summary>
        /// Gets an indication whether the UI items have been changed.
        /// </summary>
        public
        bool
        Changed
        {
            get { return changed; }
            set 
            { 
                // The guard stops UpdateDialogUI from firing when the value is assigned again
                // unchanged.
                if (changed != value)
                {
                    changed = value;

                    FireUpdateDialogUI();
                }
            }
        }

        /// <summary>
        /// Gets an indication whether the UI items have been validated.
        /// </summary>
        public
        bool
        Validated
        {
            get { return validated; }
            set { validated = value; }
        }

        /// <summary>
        /// Gets the prefered page dialog type.
        /// </summary>
        public
        PageDialogType
        PreferedPageDialog
        {
            get
            {
                return preferedPageDialog;
            }
        }

        /// <summary>
        /// Gets the data object index of this object.
        /// </summary>
        public
        int
        DataIndex
        {
            get
            {
                return dataIndex;
            }
            set
            {
                dataIndex = value;
            }
        }

        /// <summary>
        /// Gets a collection of contained dialog data objects.
        /// </summary>
        public
        IList
        DialogDataObjects
        {
            get { return dialogDataObjects; }
            set { dialogDataObjects = value; }
        }

        /// <summary>
        /// Gets the version of the current object type.
        /// </summary>
        /// <remarks>
        /// In a constructor of a derived class, the DataVersion may be set in order
        /// to enable a generic de-serialization mechanism to do object conversions.
        /// 
        /// This property can be used in the OnDeserialization method to check
        /// the actual version of an object type and convert the members of the object
        /// in respect to this version.
        /// 
        /// If the actual version differs from the actual implementation version,
        /// then the object will be converted (upwards) before any exception is thrown.
        /// </remarks>
        protected
        int
        DataVersion
        {
            get
            {
                int result;

                try
                {
                    // Takes the version from the caller's declaring type, not from GetType(), so a
                    // base-class member of a derived object gets the base class's version. Frame 1
                    // is whatever called this getter; if the getter is inlined or reached through
                    // reflection, that frame can belong to another type.
                    result = Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(
                        new StackTrace().GetFrame(1).GetMethod().ReflectedType.FullName
                        );
                }
                catch (Exception e)
                {
                    // If the stack walk throws, the failure is logged and the version falls back
                    // to the runtime type of this object.
                    Logging.Log(this, e);

                    result = Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(GetType().FullName);
                }

                // A negative result is treated as no registered version for the class, and the
                // stored dataVersion is returned instead.
                if (result < 0)
                {
                    return dataVersion;
                }

                return result;
            }

            set
            {
                // The version only ever goes up: setting 2 after 5 leaves 5, and setting 7 after 5
                // gives 7. A derived constructor that sets a lower version cannot overwrite a
                // higher one kept from a copy or deserialization.
                dataVersion = Torvolio.CyMath.Util.Max(dataVersion, value);
            }
        }

        /// <summary>
        /// Gets the type of the dialog class.
        /// </summary>
        public
        virtual
        Type
        DialogType
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Gets the title of the dialog.
        /// </summary>
        public
        virtual
        string
        DialogTitle
        {
            get
            {
                return ResourceHelper.GetString("strDataObjectDialogTitle");
            }
        }

        /// <summary>
        /// Shows the associated dialog.
        /// </summary>
        /// <returns> A DialogResult. </returns>
        public
        virtual
        DialogResult
        ShowDialog()
        {
            return ShowDialog(null);
        }

        /// <summary>
        /// Shows the associated dialog.
        /// </summary>
        /// <param name="owner"> Parent window which owns the modal dialog (Owner). </param>
        /// <returns> A DialogResult. </returns>
        public
        DialogResult
        ShowDialog(
            IWin32Window owner
            )
        {
            // This overload enables all of these buttons. Call the flags overload to show fewer.
            return ShowDialog(
                owner,
                DialogCreateFlags.ApplyButton |
                DialogCreateFlags.DefaultButton |
                DialogCreateFlags.HelpButton |
                DialogCreateFlags.PresetNewButton |
                DialogCreateFlags.PresetOpenButton |
                DialogCreateFlags.PresetSaveButton |
                DialogCreateFlags.Preview3DButton
                );
        }

        /// <summary>
        /// Shows the associated dialog.
        /// </summary>
        /// <param name="owner"> Parent window which owns the modal dialog (Owner). </param>
        /// <param name="createFlags"> A bitwise combination of the enumeration values. </param>
        /// <returns> A DialogResult. </returns>
        public
        DialogResult
        ShowDialog(
            IWin32Window owner,
            DialogCreateFlags createFlags
            )
        {
            DialogResult result = DialogResult.None;

            // Page providers always get a page dialog, and DialogType is ignored for them. Any
            // PageDialogType other than TreeDialog, including an unset value, falls back to the
            // list dialog.
            if (this is ICyDialogPageProvider)
            {
                CyPageDialog pageDialog = null;

                switch (preferedPageDialog)
                {
                    case PageDialogType.TreeDialog:

                        pageDialog = new CyTreeDialog(createFlags);

                        break;
                    case PageDialogType.ListDialog:
                    default:

                        pageDialog = new CyListDialog(createFlags);

                        break;
                }

                result = pageDialog.ShowDialog(owner, this);
            }
            else if (DialogType != null)
            {
                // DialogType must have a public parameterless constructor and derive from
                // CyDialog. Otherwise the cast gives null and the next line throws.
                CyDialog dialog = Activator.CreateInstance(DialogType) as CyDialog;

                result = dialog.ShowDialog(owner, this);
            }
            else
            {
                // Abort signals that there is no dialog to show. It is not a user cancel.
                result = DialogResult.Abort;
            }

            return result;
        }
        #endregion ICyDialogService Members

        #region ICyConfigCategoryProvider Members...
        /// <summary>
        /// Gets the name of a registry category of a given type.
        /// </summary>
        public
        virtual
        string
        GetCategoryName(
            CyConfigCategoryType categoryType
            )
        {
            return GlobalConfig.GetCategoryName(categoryType, this);
        }
        #endregion ICyConfigCategoryProvider Members

        #region ICopyable<CyDialogData> Members...
        /// <summary>
        /// Copies the values from the given data object.
        /// </summary>
        public
        virtual
        void
        CopyValuesFrom(
            CyDialogData source
            )
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            // Copying onto itself is a no-op, which also keeps CopyValuesTo from reading a
            // destination it is overwriting.
            if (source == this)
            {
                return;
            }

            // The copy is delegated to the source's CopyValuesTo, so the source's runtime type
            // decides which fields are copied.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Copies the values to the given data object.
        /// </summary>
        public
        abstract
        void
        CopyValuesTo(
            CyDialogData destination
            );
        #endregion ICopyable<CyDialogData> Members

        #region ICloneable Members...
        /// <summary>
        /// Makes a deep copy of this object.
        /// </summary>
        public
        abstract
        object
        Clone();
        #endregion ICloneable Members

        #region IDisposable Members...
        internal
        void
        UpdatePreviewObject(
            EventArgs e
            )
        {
            ICyDialogPreviewProvider previewProvider = this as ICyDialogPreviewProvider;
            if (previewProvider != null)
            {
                // Only CyDialogChangeEventArgs is passed through. Any other argument, including
                // null, becomes null, and the preview providers treat that as a general update.
                if (e != null && e is CyDialogChangeEventArgs)
                {
                    previewProvider.UpdatePreviewObject(e as CyDialogChangeEventArgs);
                }
                else
                {
                    previewProvider.UpdatePreviewObject(null);
                }
            }

            // An object that implements both preview interfaces is updated twice, provider first,
            // then updater.
            ICyDialogPreviewUpdater previewUpdater = this as ICyDialogPreviewUpdater;
            if (previewUpdater != null)
            {
                if (e != null && e is CyDialogChangeEventArgs)
                {
                    previewUpdater.UpdatePreviewObject(e as CyDialogChangeEventArgs);
                }
                else
                {
                    previewUpdater.UpdatePreviewObject(null);
                }
            }

            // Setting Changed raises UpdateDialogUI only when the value actually flips, so
            // repeated updates raise it at most once until Changed is cleared.
            Changed = true;

            Validated = true;
        }

        #region Dispose...
        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        protected
        virtual
        void
        Dispose(
            bool disposing
            )
        {
            if (!this.disposed)
            {
                if (disposing)
                {
                    // Dispose managed resources...
                }

                // Release unmanaged resources...
            }
            // disposed is set outside the check, so repeated Dispose calls do no extra work.
            this.disposed = true;
        }

        /// <summary>
        /// Releases all resources used by this object.
        /// </summary>
        public
        void
        Dispose()
        {
            // The finalizer is not suppressed here. The class declares no finalizer in the code
            // shown.
            Dispose(true);
        }
        #endregion Dispose
        #endregion IDisposable Members

        #region ISerializable Members...
        /// <summary>
        /// Gets object data for serialization.
        /// </summary>
        public
        virtual
        void
        GetObjectData(
            SerializationInfo info,
            StreamingContext context
            )
        {
            info.AddValue("PreferedPageDialog", preferedPageDialog);
            // This writes the stored field, not the DataVersion property, so the version read back
            // is the highest value that was set on this object.
            info.AddValue("DataVersion", dataVersion);
        }
        #endregion ISerializable Members

        #region IDeserializationCallback Members...
        /// <summary>
        /// Runs when the entire object graph has been de-serialized.
        /// </summary>
        public
        virtual
        void
        OnDeserialization(
            object sender
            )
        { }
        #endregion IDeserializationCallback Members
    }
}
