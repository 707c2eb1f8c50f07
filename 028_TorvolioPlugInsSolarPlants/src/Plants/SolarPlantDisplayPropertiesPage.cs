/*
 * Dialog page that shows the eight line and fill settings of a BaseSolarPlantProperties object
 * through preview controls. A page is either built in full at once, or pre-initialized: then only
 * its size and caption come from resources, and PostInitialize builds the controls later.
 * OnInitDialogPage gives each preview the matching property object from Data. UpdateDialogData
 * transfers no values itself and only reports success, with updatingDialogData blocking re-entry.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Security.Permissions;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.RoofPanels;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
    public partial class SolarPlantDisplayPropertiesPage : CyUserDialogPage
    {
        #region Members

        #endregion

        #region Constructor

        public SolarPlantDisplayPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true the preview fields stay null until PostInitialize runs, so the
        /// page must not be initialized with data before that.
        /// </summary>
        public SolarPlantDisplayPropertiesPage(bool preInitialize)
        {
            if(preInitialize)
            {
                preInitialized = true;

                ResourceManager manager = new ResourceManager(typeof(SolarPlantDisplayPropertiesPage));
                // Reads the designer resource entries for size and caption, so both are known
                // without creating any control.
                preInitSize = (Size)manager.GetObject("$this.Size");
                preInitText = manager.GetString("$this.Text");
            }
            else
                InitDrawingPreview();
        }

        #endregion

        #region Events

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            BaseSolarPlantProperties properties = Data as BaseSolarPlantProperties;
            if(properties == null)
                return;
            
            // Each preview receives the data's own property object; nothing is copied here.
            prvElementLineProps.LineProperties = properties.ElementLineProps;
            prvMountingLineProps.LineProperties = properties.MountingLineProps;
            prvAnchorLineProps.LineProperties = properties.AnchorLineProps;
            prvElementFillProps.FillProperties = properties.ElementFillProps;
            prvAreaLineProps.LineProperties = properties.AreaLineProps;
            prvAreaFillProps.FillProperties = properties.AreaFillProps;
            prvHoleLineProps.LineProperties = properties.HoleLineProps;
            prvHoleFillProps.FillProperties = properties.HoleFillProps;

            // Cleared here so UpdateDialogData stops returning NoChange once data has been bound.
            updatingDialogData = false;
            
            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.NoChange;

            // Also taken when Data is null.
            if (!(Data is BaseSolarPlantProperties))
                return UpdateDialogDataResult.InvalidValue;

            UpdateDialogDataResult result = UpdateDialogDataResult.Error;

            updatingDialogData = true;

            try
            {
                // No values move in either direction; only the success code for the requested
                // direction is set.
                if (updateDialogData)
                    result = UpdateDialogDataResult.ApplyValueSuccess;
                else
                    result = UpdateDialogDataResult.GetValueSuccess;
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception);
            }
            finally
            {
                // Reset even on failure; after a logged exception the result stays Error.
                updatingDialogData = false;
            }

            return result;
        }

        /// <summary>
        /// Every change in any of the eight previews is routed to OnNonVisualParamChanged.
        /// </summary>
        void InitDrawingPreview()
        {
            InitializeComponent();

            prvElementLineProps.PropertiesChanged += OnNonVisualParamChanged;
            prvMountingLineProps.PropertiesChanged += OnNonVisualParamChanged;
            prvAnchorLineProps.PropertiesChanged += OnNonVisualParamChanged;
            prvElementFillProps.PropertiesChanged += OnNonVisualParamChanged;
            prvAreaLineProps.PropertiesChanged += OnNonVisualParamChanged;
            prvAreaFillProps.PropertiesChanged += OnNonVisualParamChanged;
            prvHoleLineProps.PropertiesChanged += OnNonVisualParamChanged;
            prvHoleFillProps.PropertiesChanged += OnNonVisualParamChanged;
        }

        /// <summary>
        /// Builds the controls that the preInitialize constructor deferred. On a page built without
        /// preInitialize, this would create the controls and attach the handlers a second time.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            this.InitDrawingPreview();
        }
        #endregion

        #region Destructor

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }
        #endregion

        #region Inner classes

        #endregion
    }
}
