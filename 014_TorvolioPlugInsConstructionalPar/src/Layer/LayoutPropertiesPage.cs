/*
 * Shows a LayoutPropertiesControl that edits the BaseLayoutProperties object held in the page's
 * Data. The page is built either in the constructor or, when pre-initialized, only later in
 * PostInitialize, after just its size and caption have been read from resources. When the page
 * opens, the control is filled from Data. When the page finishes, the control is called with true.
 * A call to UpdateDialogData(false) passes false on to the control and then asks the layout object
 * to apply its changes. Layout changes in the control are reported as page changes.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using System.ComponentModel;
using System;

using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.ConstructionalParts.Layer
{
    public partial class LayoutPropertiesPage : CyUserDialogPage
    {
        private ImageList imageList1;

        /// <summary>
        /// Set from Data on every UpdateDialogData call that gets past the re-entry guard.
        /// </summary>
        private BaseLayoutProperties layoutPropertiesObject;

        /// <summary>
        /// Null until InitializeComponent runs, so in pre-initialized mode any use before
        /// PostInitialize finds no control.
        /// </summary>
        private LayoutPropertiesControl layoutControl;
        

        public LayoutPropertiesPage()
            : this(false)
        {
            
        }

        /// <summary>
        /// With preInitialize set, no controls are created here: only the flag, size and caption
        /// are stored, and InitializePage is left to PostInitialize.
        /// </summary>
        public LayoutPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                preInitialized = true;
                ResourceManager resources = new ResourceManager(typeof(LayoutPropertiesPage));
                preInitSize = ((Size)(resources.GetObject("$this.Size")));
                preInitText = resources.GetString("$this.Text");
            }
            else
            {
                InitializePage();
            }
        }

        #region Event handlers
        public override void PostInitialize()
        {
            base.PostInitialize();
            // Builds the controls that the pre-initializing constructor deferred.
            InitializePage();
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // The control is filled only when Data holds a BaseLayoutProperties; the base handler
            // runs in either case.
            BaseLayoutProperties layoutProps = Data as BaseLayoutProperties;
            if (layoutProps != null) 
                layoutControl.Initialize(layoutProps);
            base.OnInitDialogPage(sender, e);
        }
        #endregion

        #region Overrides
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A nested call made while an update is in progress does nothing.
            if (updatingDialogData) 
                return UpdateDialogDataResult.NoAction;
            layoutPropertiesObject = Data as BaseLayoutProperties;
            if (layoutPropertiesObject == null) 
                return UpdateDialogDataResult.Failed;
            // The flag is cleared in the finally block, so an exception in the control or the
            // layout object cannot leave the page blocked.
            updatingDialogData = true;
            UpdateDialogDataResult updateDialogDataResult;
            try
            {
                // With true, nothing is read or written here and Updated is returned; with false,
                // the control is called first, then the layout object.
                if (updateDialogData)
                {
                    updateDialogDataResult = UpdateDialogDataResult.Updated;
                    return updateDialogDataResult;
                }
                updateDialogDataResult = UpdateDialogDataResult.Changed;
                layoutControl.UpdateDialogData(false);
                layoutPropertiesObject.UpdateLayoutChanges();
                return updateDialogDataResult;
            }
            finally
            {
                updatingDialogData = false;
            }
        }
        #endregion

        /// <summary>
        /// Builds the control; a change of the layout in it is a change of the page.
        /// </summary>
        private void InitializePage()
        {
            InitializeComponent();
            // Must follow InitializeComponent, which creates layoutControl.
            layoutControl.LayoutChanged += new EventHandler(OnDialogPageChanged);
        }

        #region Generated Methods
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(LayoutPropertiesPage));
            layoutControl = new LayoutPropertiesControl();
            ((ISupportInitialize)(this)).BeginInit();
            SuspendLayout();
            // 
            // layoutControl
            // 
            resources.ApplyResources(layoutControl, "layoutControl");
            layoutControl.LockedLayer = null;
            layoutControl.Name = "layoutControl";
            // 
            // LayoutPropertiesPage
            // 
            Controls.Add(layoutControl);
            Name = "LayoutPropertiesPage";
            resources.ApplyResources(this, "$this");
            FinishingDialogPage += LayoutPropertiesPage_FinishingDialogPage;
            ((ISupportInitialize)(this)).EndInit();
            ResumeLayout(false);
        }
        #endregion

        protected override void OnDialogPageChanged(object sender, EventArgs e)
        {
            base.OnDialogPageChanged(sender, e);
        }

        private void LayoutPropertiesPage_FinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            // The control is handed true when the page finishes; the page's own true branch
            // touches no data.
            layoutControl.UpdateDialogData(true);
        }
    }
}
