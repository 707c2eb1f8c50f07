/*
 * A WinForms user control that edits a roof solar plant's mounting: the module grid, the module
 * size and power, and the layering of the mounting profiles. SetProperties stores the plant,
 * panel, mounting-system and parts-list objects, and SetValues copies them into the editors.
 * Editor change events go through contentMountingType_ValueChanged to UpdateMountingProps, which
 * writes the values back and raises MountingSystemChanged. The shared ignoreEvents flag stops that
 * write-back while the control fills its own editors. Picking a catalog file loads the scene
 * object and either reuses a matching module article or creates a new one. The calculation dialog
 * may edit parts-list prices, and they are put back if it is cancelled.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.PartsList;
#pragma warning disable 1591

namespace Torvolio.PlugIns.SolarPlants.Plants
{
    public class MountingOptionsControl : UserControl
    {
        /// <summary>
        /// Public delegate field rather than an event. UpdateMountingProps invokes it with a boxed
        /// false as sender and null arguments, after the plant and mounting data have been written.
        /// </summary>
        public EventHandler MountingSystemChanged;

        /// <summary>
        /// These three references are assigned only by SetProperties. SetValues and the file
        /// handler read them without null checks, so SetProperties must run before either is used.
        /// </summary>
        BaseSolarPlantProperties mSolarPlant;
        BaseSolarPanelProperties mSolarPanel;
        RoofMountingProfileSystemProperties mSystemProps;

        /// <summary>
        /// Re-entrancy guard. While it is true, the handlers wired to editor changes return at
        /// once, so values the control assigns itself are not written back.
        /// </summary>
        bool ignoreEvents = false;

        /// <summary>
        /// Parts-list price data, used by the file handler, the defaults writer and the calculation
        /// dialog.
        /// </summary>
        SolarPlantPartsListProperties mPartsListProps;

        /// <summary>
        /// Assigned only by the five-argument SetProperties. When it is true, the module group is
        /// hidden and module size and power are neither read from nor written to the module
        /// article.
        /// </summary>
        bool isExtension = false;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox grpProfiles;
        private System.Windows.Forms.GroupBox grpModuleProperties;
        private System.Windows.Forms.CheckBox chkModuleHorizontalAlignment;
        private System.Windows.Forms.Label lblAreaBorder;
        private Torvolio.CyGUI.Controls.NumericEditor numAreaBorder;
        private System.Windows.Forms.Label lblDistance;
        private Torvolio.CyGUI.Controls.NumericEditor numDistanceY;
        private Torvolio.CyGUI.Controls.NumericEditor numDistanceX;
        private System.Windows.Forms.GroupBox grpModules;
        private System.Windows.Forms.Panel pnlModulesGrid;
        private System.Windows.Forms.Label lblCountXy;
        private Torvolio.CyGUI.Controls.NumericEditor numCountX;
        private Torvolio.CyGUI.Controls.NumericEditor numCountY;
        private System.Windows.Forms.CheckBox chkMaximumModules;
        private System.Windows.Forms.Label label1;
        private Infragistics.Win.UltraWinEditors.UltraOptionSet optLayerType;
        private Torvolio.CyGUI.Controls.NumericEditor numMaxAnchorDistanceBottom;
        private System.Windows.Forms.CheckBox chkVerticalTopLayer;
        private Torvolio.CyGUI.Controls.NumericEditor numMaxAnchorDistanceTop;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label lblMaxAnchorDistance;
        private Torvolio.CyGUI.Controls.NumericEditor numModuleLength;
        private Torvolio.CyGUI.Controls.NumericEditor numModuleHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numPeakPower;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label lblModuleWidth;
        private System.Windows.Forms.Label lblModuleHeight;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lblNumberVertical;
        private System.Windows.Forms.Panel pnlUserModule;
        private Torvolio.CyGUI.Controls.CatalogFileSelector catalogFileSelector;
        private Torvolio.CyGUI.Controls.NumericEditor numMaxOverhangTop;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label4;
        private Torvolio.CyGUI.Controls.NumericEditor numMaxOverHangBottom;
        private System.Windows.Forms.Label lblModule;
        private System.Windows.Forms.Button btnCalculation;

        /// <summary>
        /// Exposes the mounting-system properties through their base type. The result is null until
        /// SetProperties has run.
        /// </summary>
        public BaseRoofSolarPlantProperties SystemProps
        {
            get
            {
                return mSystemProps;
            }
        }

        public MountingOptionsControl()
        {
            InitializeComponent();
            // Restricts the catalog selector to the solar panel file category. The FileChanged
            // handler is attached here, in code, rather than in InitializeComponent.
            catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.CATEGORY_SOLARPANEL];

            catalogFileSelector.FileChanged += fileSelector_FileChanged;
        }

        /// <summary>
        /// Sets del mounting specific options a los controles del editor.
        /// </summary>
        internal void SetValues(bool setContentOnly = false)
        {
            // Also stops the fill from re-entering when it is reached through a handler while a
            // fill is already running.
            if (ignoreEvents)
                return;

            // Past the guard, the saved state is always false. Setting the flag makes each editor
            // assignment below raise its change event harmlessly, instead of calling
            // UpdateMountingProps with half-filled editors.
            bool bIgnoreEventsState = ignoreEvents;
            ignoreEvents = true;

            chkMaximumModules.Checked = mSolarPlant.MaxModules;
            numCountX.Value = mSolarPlant.CountX;
            numCountY.Value = mSolarPlant.CountY;
            numDistanceX.Value = mSolarPlant.DistanceX;
            numDistanceY.Value = mSolarPlant.DistanceY;
            numAreaBorder.Value = mSolarPlant.AreaBorder;

            pnlModulesGrid.Enabled = !chkMaximumModules.Checked;

            // The checkbox is checked for any orientation other than Horizontal.
            // UpdateMountingProps maps checked back to Vertical, so the round trip turns any
            // non-horizontal value into Vertical.
            chkModuleHorizontalAlignment.Checked = (mSolarPanel.Orientation != PanelOrientation.Horizontal) ? true : false;

            mSystemProps.SystemSettings.Orientation = mSolarPanel.Orientation;

            pnlModulesGrid.Enabled = !chkMaximumModules.Checked;


            //If called from an extension and there is a "default module" for this mounting type, do NOT take
            //the values in the document, but use the default values
            if ((mSystemProps.SystemSettings.Module != null) && (!isExtension))
            {
                numModuleHeight.Value = mSystemProps.SystemSettings.Module.Height;
                numModuleLength.Value = mSystemProps.SystemSettings.Module.Length;
                numPeakPower.Value = mSystemProps.SystemSettings.Module.NominalPower;
            }


            // Option index 0 means a single horizontal profile layer; index 1 covers both
            // two-layer setups. The branch below sets the index again for each case.
            optLayerType.CheckedIndex = (mSystemProps.ProfileDirection == MountingDirection.Horizontal && mSystemProps.CrossProfileDirection == MountingDirection.None) ? 0 : 1;

            // The "bottom" editors show the main profile direction and the "top" editors show the
            // cross layer. For horizontal profiles, bottom maps to the Hori values and top to the
            // Vert values; for vertical profiles the mapping is swapped.
            if (mSystemProps.ProfileDirection == MountingDirection.Horizontal)
            {
                chkVerticalTopLayer.Checked = mSystemProps.CrossProfileDirection == MountingDirection.Vertical;
                optLayerType.CheckedIndex = mSystemProps.CrossProfileDirection == MountingDirection.None ? 0 : 1;
                numMaxAnchorDistanceBottom.Value = mSolarPlant.MountingData.MaxAnchorDistanceHori;
                numMaxAnchorDistanceTop.Value = mSolarPlant.MountingData.MaxAnchorDistanceVert;
                numMaxOverHangBottom.Value = mSolarPlant.MountingData.MaxExtensionHori;
                numMaxOverhangTop.Value = mSolarPlant.MountingData.MaxExtensionVert;
            }
            else
            {
                chkVerticalTopLayer.Checked = false;
                optLayerType.CheckedIndex = 1;
                numMaxAnchorDistanceBottom.Value = mSolarPlant.MountingData.MaxAnchorDistanceVert;
                // With no cross layer, the top anchor editor shows 0 rather than the stored
                // horizontal distance.
                numMaxAnchorDistanceTop.Value = mSystemProps.CrossProfileDirection == MountingDirection.None ? 0 : mSolarPlant.MountingData.MaxAnchorDistanceHori;
                numMaxOverHangBottom.Value = mSolarPlant.MountingData.MaxExtensionVert;
                numMaxOverhangTop.Value = mSolarPlant.MountingData.MaxExtensionHori;
            }

            // The flag is restored before the parts list is refreshed, so the refresh runs with
            // normal event handling.
            ignoreEvents = bIgnoreEventsState;
            // Rebuilds the parts list of the owning plant through the shared handler. The as-cast
            // yields null when Parent is not a BaseSolarPlant.
            SolarPlants.partsListHandlingControl.PartsListHandler.UpdatePartsList(mSolarPlant.Parent as BaseSolarPlant, false);

            numDistanceX.Enabled = true;
            return;
        }


        /// <summary>
        /// Writes the values of the editor controls back to the plant and mounting properties
        /// </summary>
        public void UpdateMountingProps()
        {

            // Nothing is written while the control is filling its editors, or before SetProperties
            // has supplied the mounting properties.
            if (ignoreEvents || (mSystemProps == null))
                return;

            bool bIgnoreEventsState = ignoreEvents;
            ignoreEvents = true;

            // The casts truncate the editor values, so 3.7 becomes 3. Both count editors have a
            // minimum of 1.
            mSolarPlant.CountX = (int)numCountX.Value;
            mSolarPlant.CountY =   (int)numCountY.Value;
            
            mSystemProps.DistanceX = numDistanceX.Value;
            mSystemProps.DistanceY = numDistanceY.Value;
            mSolarPlant.AreaBorder = numAreaBorder.Value;
            mSolarPlant.MaxModules = chkMaximumModules.Checked;

            chkModuleHorizontalAlignment.Enabled = true;

            // Inverse of the mapping in SetValues: checked gives Vertical, unchecked gives
            // Horizontal.
            mSolarPanel.Orientation = chkModuleHorizontalAlignment.Checked ? PanelOrientation.Vertical : PanelOrientation.Horizontal;


            // The layer pair is rebuilt from scratch. Index 0 gives Horizontal/None; index 1 with
            // the top-layer box checked gives Horizontal/Vertical; index 1 with it unchecked gives
            // Vertical/Horizontal.
            mSystemProps.CrossProfileDirection = MountingDirection.None;
            
            if(optLayerType.CheckedIndex == 0)
            {
                mSystemProps.ProfileDirection = MountingDirection.Horizontal;

            }
            else
            {
                if(chkVerticalTopLayer.Checked)
                {
                    mSystemProps.ProfileDirection = MountingDirection.Horizontal;
                    mSystemProps.CrossProfileDirection = MountingDirection.Vertical;
                }
                else
                {
                    mSystemProps.ProfileDirection = MountingDirection.Vertical;
                    mSystemProps.CrossProfileDirection = MountingDirection.Horizontal;
                }
            }


            // Mirrors the editor-to-data mapping in SetValues. The top values are written only
            // when a cross layer exists, so the stored values for that layer survive a switch to a
            // single layer and reappear if it is switched back.
            if (mSystemProps.ProfileDirection == MountingDirection.Horizontal)
            {

                mSolarPlant.MountingData.MaxAnchorDistanceHori = numMaxAnchorDistanceBottom.Value;
                mSolarPlant.MountingData.MaxExtensionHori = numMaxOverHangBottom.Value;
                if(mSystemProps.CrossProfileDirection == MountingDirection.Vertical)
                {
                    mSolarPlant.MountingData.MaxAnchorDistanceVert = numMaxAnchorDistanceTop.Value;
                    mSolarPlant.MountingData.MaxExtensionVert = numMaxOverhangTop.Value;
                }
            }
            else
            {

                mSolarPlant.MountingData.MaxAnchorDistanceVert = numMaxAnchorDistanceBottom.Value;

                mSolarPlant.MountingData.MaxExtensionVert = numMaxOverHangBottom.Value;
                if(mSystemProps.CrossProfileDirection == MountingDirection.Horizontal)
                {
                    mSolarPlant.MountingData.MaxExtensionHori = numMaxOverhangTop.Value;
                    mSolarPlant.MountingData.MaxAnchorDistanceHori = numMaxAnchorDistanceTop.Value;
                }
            }
            // Row and column counts can be edited only when the maximum-modules option is off.
            pnlModulesGrid.Enabled = !mSolarPlant.MaxModules;






            // Raised while ignoreEvents is still true, so any editor changes made by subscribers
            // do not re-enter this method.
            if (this.MountingSystemChanged != null)
                this.MountingSystemChanged(false, null);




            ignoreEvents = bIgnoreEventsState;
            // The top editors and the vertical-top checkbox are enabled only when a cross layer
            // exists, for example after Vertical/Horizontal but not after Horizontal/None.
            numMaxAnchorDistanceTop.Enabled = mSystemProps.CrossProfileDirection != MountingDirection.None;
            numMaxOverhangTop.Enabled = numMaxAnchorDistanceTop.Enabled;
            chkVerticalTopLayer.Enabled = numMaxAnchorDistanceTop.Enabled;
            


            // Module size and power go back into the shared module article only outside
            // extensions, matching the condition under which SetValues loaded them.
            if (!isExtension)
            {

                if (mSystemProps.SystemSettings.Module != null)
                {

                    mSystemProps.SystemSettings.Module.NominalPower = numPeakPower.Value;
                    mSystemProps.SystemSettings.Module.Length = numModuleLength.Value;
                    mSystemProps.SystemSettings.Module.Height = numModuleHeight.Value;

                    
                }

            }

            // Runs last, so the mounting properties update from every plant, panel and layer value
            // written above.
            mSystemProps.UpdateProperties(mSolarPanel, mSolarPlant, true);

            numDistanceX.Enabled = true;
            return;
        }


        /// <summary>
        /// Sets the plant's module and mounting properties and updates the UI.
        /// </summary>
        /// <param name="SolarPlant"></param>
        /// <param name="MountingSystemProps"></param>
        /// <param name="SolarPanel"></param>
        internal void SetProperties(BaseSolarPlantProperties SolarPlant, RoofMountingProfileSystemProperties MountingSystemProps, BaseSolarPanelProperties SolarPanel, SolarPlantPartsListProperties PartsListProps)
        {
            // A four-argument call binds to this overload because C# prefers the candidate that
            // needs no optional parameter. isExtension therefore keeps its previous value here.
            mPartsListProps = PartsListProps;
            
            mSolarPlant = SolarPlant;
            mSystemProps = MountingSystemProps;
            mSolarPanel = SolarPanel;

            // Editability and group visibility are set before the fill. Unlike the other overload,
            // this one also shows the module article's object file in the catalog selector.
            mMountingType_Validated();
            SetValues();
            
            //Put the current settings of the mounting into the UI
            if (mSystemProps.SystemSettings.Module != null)
                catalogFileSelector.File = mSystemProps.SystemSettings.Module.ObjectFile;
        }

        /// <summary>
        /// Sets the plant's module and mounting properties and updates the UI, while UI events
        /// are ignored during the validation of the mounting type.
        /// </summary>
        /// <param name="SolarPlant"></param>
        /// <param name="MountingSystemProps"></param>
        /// <param name="SolarPanel"></param>
        internal void SetProperties(BaseSolarPlantProperties SolarPlant, RoofMountingProfileSystemProperties MountingSystemProps, BaseSolarPanelProperties SolarPanel, SolarPlantPartsListProperties PartsListProps, bool IsExtension = false)
        {
            // The flag is held only around the validation step and restored before SetValues.
            // SetValues returns at once while the flag is set, so leaving it set would skip the
            // fill.
            bool bIgnoreEventsState = ignoreEvents;
            ignoreEvents = true;


            mPartsListProps = PartsListProps;

            mSolarPlant = SolarPlant;
            mSystemProps = MountingSystemProps;
            mSolarPanel = SolarPanel;
            isExtension = IsExtension;

            mMountingType_Validated();

            ignoreEvents = bIgnoreEventsState;
            SetValues();
        }

        /// <summary>
        /// Shows the mounting configuration for the roof cladding under the plant.
        /// </summary>
        internal void CladdingRoofType(bool trapezCladding)
        {
            // The cladding type is already stored in the system settings; the editors are filled
            // again so they show the mounting configuration for it.
            if (mSystemProps != null)
                SetValues();
        }

        /// <summary>
        /// Sets the mounting type of the mounting system.
        /// </summary>
        internal void SetMountingType(bool bothAxes)
        {
            if (!bothAxes)
            {
                // Without both axes, the crease-axis type is NONE; otherwise it is BOTH. This
                // requires SetProperties to have run first.
                mSystemProps.MountingType = eRoofCreaseAxisType.NONE;
                return;
            }
            mSystemProps.MountingType = eRoofCreaseAxisType.BOTH;
        }

        /// <summary>
        /// Sets the editability of the distances and the section visibilities
        /// depending on the mounting system
        /// </summary>
        void mMountingType_Validated()
        {
            // Distances flagged as frozen by the mounting system become read-only in the editor.
            numDistanceX.Editable = !mSystemProps.FreezeDistancX;

            numDistanceY.Editable = !mSystemProps.FreezeDistancY;

            grpModuleProperties.Visible = !isExtension;
        }

        /// <summary>
        /// Handles the selection of a file for usage as module object.
        /// </summary>
        private void fileSelector_FileChanged(object sender, FileChangedEventArgs e)
        {
            // The guard also stops the catalog File assignment in the new-article branch from
            // re-entering this handler.
            if (ignoreEvents)
                return;

            // This default size is kept when the file does not load or object size is not
            // requested. In that case the length and height editors later receive 1 and 1.
            Vector3 vecObjSize = new Vector3(1.0, 1.0, 0.05);

            // Every later step depends on this load; when it returns null, the handler makes no
            // changes.
            ISceneNode newObject = SceneManager.LoadSceneNode(e.FileName);

            if (e.UseObjectSize && newObject != null)
            {
                vecObjSize = newObject.GetWorldExtends();
                if (vecObjSize != null)
                {
                    numModuleLength.Value = Util.Round(vecObjSize.x, 4);
                    numModuleHeight.Value = Util.Round(vecObjSize.y, 4);
                }
            }


            if (newObject != null)
            {
                // When the scene node carries panel chunk data, its panel type and peak power are
                // used; otherwise the panel defaults to a solar module.
                BaseRoofPanelContour chunkData = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(newObject);

                if (chunkData != null)
                {
                    mSolarPanel.PanelType = chunkData.PanelType;
                    mSolarPanel.ObjectName = newObject.Name;
                    numPeakPower.Value = chunkData.PeakPower;
                }
                else
                {
                    mSolarPanel.PanelType = BaseRoofPanelProperties.RoofPanelType.SolarModule;
                }

                if (vecObjSize != null)
                {
                    numModuleLength.Value = Util.Round(vecObjSize.x, 4);
                    numModuleHeight.Value = Util.Round(vecObjSize.y, 4);
                }
                // The panel's peak power follows the editor, which holds the chunk value or the
                // user's earlier entry.
                mSolarPanel.PeakPower = numPeakPower.Value;


                // A module article is reused when its article name equals the scene node's name;
                // Find returns null when none matches.
                ModuleArticle selectedModule = PartsListHandler.Panels.Find(delegate (ModuleArticle module) { return module.ArticleName == newObject.Name; });

                if (selectedModule != null)
                {
                    mSystemProps.SystemSettings.Module = selectedModule;
                }
                else
                {
                    // Set so that the File assignment below cannot trigger this handler again. It
                    // is reset to false afterwards, its value on entry.
                    ignoreEvents = true;


                    mSystemProps.SystemSettings.Module = new ModuleArticle(vecObjSize.x, vecObjSize.y, 100, false, e.FileName);
                    mSystemProps.SystemSettings.Module.Depth = vecObjSize.z;

                    // The article name is the file name without its extension, and the article
                    // number adds "_1", so "panelA.obj" gives "panelA" and "panelA_1".
                    mSystemProps.SystemSettings.Module.ArticleName = Path.GetFileNameWithoutExtension(e.FileName);
                    mSystemProps.SystemSettings.Module.ArticleNumber = mSystemProps.SystemSettings.Module.ArticleName + "_1";
                    mSystemProps.SystemSettings.Module.Price = 99;

                    // Keeps the parts-list module price equal to the new article's price.
                    mPartsListProps.ModulePrice = mSystemProps.SystemSettings.Module.Price;

                    catalogFileSelector.File = mSystemProps.SystemSettings.Module.ObjectFile;

                    ignoreEvents = false;

                    mSolarPanel.Width = vecObjSize.x;
                    mSolarPanel.Height = vecObjSize.y;
                    mSolarPanel.Depth = vecObjSize.z;
                    // A newly created article skips the relative-path and object-info steps below;
                    // the panel takes its size directly from the object size instead.
                    return;
                }


                string sFilePath = e.FileName;
                IFileTypeCategory FileTypeCategory = IOManager.IOCategories[AECCategoryType.CATEGORY_SOLARPANEL];
                // For a matched article, the object file is stored relative to the solar panel
                // category's default paths.
                mSystemProps.SystemSettings.Module.ObjectFile = FileTypeCategory.DefaultPaths.GetRelativePath(sFilePath);
                mSolarPanel.UpdateObjectFileInfoFromSceneNode(newObject);

            }
        }


        /// <summary>
        /// Shared handler for nearly every editor's change events, including ValueChanging, so
        /// values are written back while the user is still editing.
        /// </summary>
        private void contentMountingType_ValueChanged(object sender, EventArgs e)
        {
            if (ignoreEvents)
                return;

            UpdateMountingProps();
        }

        //Writes the parts list properties as defaults into the configuration
        private void btnAddRmProfileBottom_Click(object sender, EventArgs e)
        {
            // Writes the current parts-list values as configuration defaults under the
            // list-prototype category derived from them.
            CyDialogDefaultsEventArgs eConfig = new CyDialogDefaultsEventArgs();

            eConfig.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.LIST_PROTOTYPE, mPartsListProps), true];

            mPartsListProps.WriteDefaults(eConfig);



        }

        /// <summary>
        /// Attached to ValueChanging of the module height and length editors. It forwards only
        /// while the height is at least 0.1, the editors' minimum; an intermediate 0.05 is ignored.
        /// </summary>
        private void numModulePeakPower_ValueChanging(object sender, EventArgs e)
        {
            if(numModuleHeight.Value >= .1)
            {
                contentMountingType_ValueChanged(sender, e);
            }
        }

        private void btnCalculation_Click(object sender, EventArgs e)
        {
            //We need to save the values, in case the user presses cancel
            double dModulePrice = mPartsListProps.ModulePrice;
            // The dialog edits these seven prices on the shared parts-list object. They are
            // captured first so that any result other than OK restores them.
            double dAnchorPrice = mPartsListProps.AnchorPrice;
            double dProfileRmPrice = mPartsListProps.ProfileRmPrice;
            double dUpperProfilePrice = mPartsListProps.UpperProfileRmPrice;
            double dMidClampPrice = mPartsListProps.MidClampPrice;
            double dEndClampPrice = mPartsListProps.EndClampPrice;
            double dCrossClampPrice = mPartsListProps.CrossClampPrice;

            PlantCalculationDialog PlantCalc = new PlantCalculationDialog();
            // The dialog is filled before being shown modally with this control as owner.
            PlantCalc.UpdateDialog(mSolarPlant, mSystemProps, mPartsListProps, isExtension);
            DialogResult Result = PlantCalc.ShowDialog(this);
            if (Result != DialogResult.OK)
            {
                mPartsListProps.ModulePrice = dModulePrice;
                mPartsListProps.AnchorPrice = dAnchorPrice;
                mPartsListProps.ProfileRmPrice = dProfileRmPrice;
                mPartsListProps.UpperProfileRmPrice = dUpperProfilePrice;
                mPartsListProps.MidClampPrice = dMidClampPrice;
                mPartsListProps.EndClampPrice = dEndClampPrice;
                mPartsListProps.CrossClampPrice = dCrossClampPrice;
            }
        }

        /// <summary>
        /// Disposes the designer container before the base control is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout from the resource file and attaches the handlers. Most numeric editors
        /// send both ValueChanging and ValueChanged to contentMountingType_ValueChanged. The height
        /// and length editors send ValueChanging through the 0.1 filter instead. The two layer
        /// option items become option indexes 0 and 1.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MountingOptionsControl));
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            this.grpProfiles = new System.Windows.Forms.GroupBox();
            this.numMaxOverhangTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label2 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.numMaxOverHangBottom = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkVerticalTopLayer = new System.Windows.Forms.CheckBox();
            this.numMaxAnchorDistanceTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label3 = new System.Windows.Forms.Label();
            this.lblMaxAnchorDistance = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.optLayerType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.numMaxAnchorDistanceBottom = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpModuleProperties = new System.Windows.Forms.GroupBox();
            this.lblModule = new System.Windows.Forms.Label();
            this.pnlUserModule = new System.Windows.Forms.Panel();
            this.numPeakPower = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numModuleHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label6 = new System.Windows.Forms.Label();
            this.numModuleLength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblModuleWidth = new System.Windows.Forms.Label();
            this.lblModuleHeight = new System.Windows.Forms.Label();
            this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.chkModuleHorizontalAlignment = new System.Windows.Forms.CheckBox();
            this.lblAreaBorder = new System.Windows.Forms.Label();
            this.numAreaBorder = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDistance = new System.Windows.Forms.Label();
            this.numDistanceY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDistanceX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpModules = new System.Windows.Forms.GroupBox();
            this.label5 = new System.Windows.Forms.Label();
            this.pnlModulesGrid = new System.Windows.Forms.Panel();
            this.lblNumberVertical = new System.Windows.Forms.Label();
            this.lblCountXy = new System.Windows.Forms.Label();
            this.numCountX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numCountY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkMaximumModules = new System.Windows.Forms.CheckBox();
            this.btnCalculation = new System.Windows.Forms.Button();
            this.grpProfiles.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxOverhangTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxOverHangBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxAnchorDistanceTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.optLayerType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxAnchorDistanceBottom)).BeginInit();
            this.grpModuleProperties.SuspendLayout();
            this.pnlUserModule.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numModuleHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numModuleLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numAreaBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).BeginInit();
            this.grpModules.SuspendLayout();
            this.pnlModulesGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numCountX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCountY)).BeginInit();
            this.SuspendLayout();
            // 
            // grpProfiles
            // 
            this.grpProfiles.BackColor = System.Drawing.Color.Transparent;
            this.grpProfiles.Controls.Add(this.numMaxOverhangTop);
            this.grpProfiles.Controls.Add(this.label2);
            this.grpProfiles.Controls.Add(this.label4);
            this.grpProfiles.Controls.Add(this.numMaxOverHangBottom);
            this.grpProfiles.Controls.Add(this.chkVerticalTopLayer);
            this.grpProfiles.Controls.Add(this.numMaxAnchorDistanceTop);
            this.grpProfiles.Controls.Add(this.label3);
            this.grpProfiles.Controls.Add(this.lblMaxAnchorDistance);
            this.grpProfiles.Controls.Add(this.label1);
            this.grpProfiles.Controls.Add(this.optLayerType);
            this.grpProfiles.Controls.Add(this.numMaxAnchorDistanceBottom);
            resources.ApplyResources(this.grpProfiles, "grpProfiles");
            this.grpProfiles.Name = "grpProfiles";
            this.grpProfiles.TabStop = false;
            // 
            // numMaxOverhangTop
            // 
            this.numMaxOverhangTop.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numMaxOverhangTop, "numMaxOverhangTop");
            this.numMaxOverhangTop.MinValue = 0.001D;
            this.numMaxOverhangTop.Name = "numMaxOverhangTop";
            this.numMaxOverhangTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numMaxOverhangTop.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numMaxOverhangTop.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // numMaxOverHangBottom
            // 
            this.numMaxOverHangBottom.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numMaxOverHangBottom, "numMaxOverHangBottom");
            this.numMaxOverHangBottom.MinValue = 0.001D;
            this.numMaxOverHangBottom.Name = "numMaxOverHangBottom";
            this.numMaxOverHangBottom.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numMaxOverHangBottom.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numMaxOverHangBottom.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // chkVerticalTopLayer
            // 
            resources.ApplyResources(this.chkVerticalTopLayer, "chkVerticalTopLayer");
            this.chkVerticalTopLayer.Name = "chkVerticalTopLayer";
            this.chkVerticalTopLayer.UseVisualStyleBackColor = true;
            this.chkVerticalTopLayer.CheckedChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // numMaxAnchorDistanceTop
            // 
            this.numMaxAnchorDistanceTop.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numMaxAnchorDistanceTop, "numMaxAnchorDistanceTop");
            this.numMaxAnchorDistanceTop.MinValue = 0.001D;
            this.numMaxAnchorDistanceTop.Name = "numMaxAnchorDistanceTop";
            this.numMaxAnchorDistanceTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numMaxAnchorDistanceTop.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numMaxAnchorDistanceTop.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // lblMaxAnchorDistance
            // 
            resources.ApplyResources(this.lblMaxAnchorDistance, "lblMaxAnchorDistance");
            this.lblMaxAnchorDistance.Name = "lblMaxAnchorDistance";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // optLayerType
            // 
            this.optLayerType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            appearance1.Image = resources.GetObject("appearance1.Image");
            valueListItem3.Appearance = appearance1;
            valueListItem3.DataValue = "ValueListItem0";
            resources.ApplyResources(valueListItem3, "valueListItem3");
            valueListItem3.ForceApplyResources = "";
            appearance2.Image = resources.GetObject("appearance2.Image");
            valueListItem5.Appearance = appearance2;
            valueListItem5.DataValue = "ValueListItem2";
            resources.ApplyResources(valueListItem5, "valueListItem5");
            valueListItem5.ForceApplyResources = "";
            this.optLayerType.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem3,
            valueListItem5});
            this.optLayerType.ItemSpacingHorizontal = 5;
            resources.ApplyResources(this.optLayerType, "optLayerType");
            this.optLayerType.Name = "optLayerType";
            this.optLayerType.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // numMaxAnchorDistanceBottom
            // 
            this.numMaxAnchorDistanceBottom.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numMaxAnchorDistanceBottom, "numMaxAnchorDistanceBottom");
            this.numMaxAnchorDistanceBottom.MinValue = 0.001D;
            this.numMaxAnchorDistanceBottom.Name = "numMaxAnchorDistanceBottom";
            this.numMaxAnchorDistanceBottom.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numMaxAnchorDistanceBottom.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numMaxAnchorDistanceBottom.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // grpModuleProperties
            // 
            this.grpModuleProperties.BackColor = System.Drawing.Color.Transparent;
            this.grpModuleProperties.Controls.Add(this.lblModule);
            this.grpModuleProperties.Controls.Add(this.pnlUserModule);
            this.grpModuleProperties.Controls.Add(this.catalogFileSelector);
            resources.ApplyResources(this.grpModuleProperties, "grpModuleProperties");
            this.grpModuleProperties.Name = "grpModuleProperties";
            this.grpModuleProperties.TabStop = false;
            // 
            // lblModule
            // 
            resources.ApplyResources(this.lblModule, "lblModule");
            this.lblModule.Name = "lblModule";
            // 
            // pnlUserModule
            // 
            this.pnlUserModule.Controls.Add(this.numPeakPower);
            this.pnlUserModule.Controls.Add(this.numModuleHeight);
            this.pnlUserModule.Controls.Add(this.label6);
            this.pnlUserModule.Controls.Add(this.numModuleLength);
            this.pnlUserModule.Controls.Add(this.lblModuleWidth);
            this.pnlUserModule.Controls.Add(this.lblModuleHeight);
            resources.ApplyResources(this.pnlUserModule, "pnlUserModule");
            this.pnlUserModule.Name = "pnlUserModule";
            // 
            // numPeakPower
            // 
            this.numPeakPower.BackColor = System.Drawing.Color.Transparent;
            this.numPeakPower.LabelWidth = 24;
            resources.ApplyResources(this.numPeakPower, "numPeakPower");
            this.numPeakPower.MaxValue = 100000D;
            this.numPeakPower.Name = "numPeakPower";
            this.numPeakPower.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Power;
            this.numPeakPower.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numPeakPower.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // numModuleHeight
            // 
            this.numModuleHeight.BackColor = System.Drawing.Color.Transparent;
            this.numModuleHeight.LabelWidth = 24;
            resources.ApplyResources(this.numModuleHeight, "numModuleHeight");
            this.numModuleHeight.MaxValue = 1000D;
            this.numModuleHeight.MinValue = 0.1D;
            this.numModuleHeight.Name = "numModuleHeight";
            this.numModuleHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numModuleHeight.ValueChanging += new System.EventHandler(this.numModulePeakPower_ValueChanging);
            this.numModuleHeight.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // numModuleLength
            // 
            this.numModuleLength.BackColor = System.Drawing.Color.Transparent;
            this.numModuleLength.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.numModuleLength.LabelWidth = 24;
            resources.ApplyResources(this.numModuleLength, "numModuleLength");
            this.numModuleLength.MaxValue = 1000D;
            this.numModuleLength.MinValue = 0.1D;
            this.numModuleLength.Name = "numModuleLength";
            this.numModuleLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numModuleLength.ValueChanging += new System.EventHandler(this.numModulePeakPower_ValueChanging);
            this.numModuleLength.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // lblModuleWidth
            // 
            resources.ApplyResources(this.lblModuleWidth, "lblModuleWidth");
            this.lblModuleWidth.Name = "lblModuleWidth";
            // 
            // lblModuleHeight
            // 
            resources.ApplyResources(this.lblModuleHeight, "lblModuleHeight");
            this.lblModuleHeight.Name = "lblModuleHeight";
            // 
            // catalogFileSelector
            // 
            this.catalogFileSelector.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.SolarPanel;
            this.catalogFileSelector.DisplayFilter = null;
            resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
            this.catalogFileSelector.Name = "catalogFileSelector";
            this.catalogFileSelector.SplitButton = false;
            // 
            // chkModuleHorizontalAlignment
            // 
            resources.ApplyResources(this.chkModuleHorizontalAlignment, "chkModuleHorizontalAlignment");
            this.chkModuleHorizontalAlignment.Name = "chkModuleHorizontalAlignment";
            this.chkModuleHorizontalAlignment.UseVisualStyleBackColor = true;
            this.chkModuleHorizontalAlignment.CheckedChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // lblAreaBorder
            // 
            resources.ApplyResources(this.lblAreaBorder, "lblAreaBorder");
            this.lblAreaBorder.Name = "lblAreaBorder";
            // 
            // numAreaBorder
            // 
            this.numAreaBorder.BackColor = System.Drawing.Color.Transparent;
            this.numAreaBorder.LabelWidth = 24;
            resources.ApplyResources(this.numAreaBorder, "numAreaBorder");
            this.numAreaBorder.Name = "numAreaBorder";
            this.numAreaBorder.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numAreaBorder.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numAreaBorder.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // lblDistance
            // 
            resources.ApplyResources(this.lblDistance, "lblDistance");
            this.lblDistance.Name = "lblDistance";
            // 
            // numDistanceY
            // 
            this.numDistanceY.BackColor = System.Drawing.Color.Transparent;
            this.numDistanceY.LabelWidth = 24;
            resources.ApplyResources(this.numDistanceY, "numDistanceY");
            this.numDistanceY.MaxValue = 1000D;
            this.numDistanceY.Name = "numDistanceY";
            this.numDistanceY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDistanceY.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numDistanceY.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // numDistanceX
            // 
            this.numDistanceX.BackColor = System.Drawing.Color.Transparent;
            this.numDistanceX.LabelWidth = 24;
            resources.ApplyResources(this.numDistanceX, "numDistanceX");
            this.numDistanceX.MaxValue = 1000D;
            this.numDistanceX.Name = "numDistanceX";
            this.numDistanceX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDistanceX.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numDistanceX.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // grpModules
            // 
            this.grpModules.BackColor = System.Drawing.Color.Transparent;
            this.grpModules.Controls.Add(this.label5);
            this.grpModules.Controls.Add(this.lblDistance);
            this.grpModules.Controls.Add(this.numDistanceY);
            this.grpModules.Controls.Add(this.lblAreaBorder);
            this.grpModules.Controls.Add(this.numDistanceX);
            this.grpModules.Controls.Add(this.numAreaBorder);
            this.grpModules.Controls.Add(this.chkModuleHorizontalAlignment);
            this.grpModules.Controls.Add(this.pnlModulesGrid);
            this.grpModules.Controls.Add(this.chkMaximumModules);
            resources.ApplyResources(this.grpModules, "grpModules");
            this.grpModules.Name = "grpModules";
            this.grpModules.TabStop = false;
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // pnlModulesGrid
            // 
            this.pnlModulesGrid.Controls.Add(this.lblNumberVertical);
            this.pnlModulesGrid.Controls.Add(this.lblCountXy);
            this.pnlModulesGrid.Controls.Add(this.numCountX);
            this.pnlModulesGrid.Controls.Add(this.numCountY);
            resources.ApplyResources(this.pnlModulesGrid, "pnlModulesGrid");
            this.pnlModulesGrid.Name = "pnlModulesGrid";
            // 
            // lblNumberVertical
            // 
            resources.ApplyResources(this.lblNumberVertical, "lblNumberVertical");
            this.lblNumberVertical.Name = "lblNumberVertical";
            // 
            // lblCountXy
            // 
            resources.ApplyResources(this.lblCountXy, "lblCountXy");
            this.lblCountXy.Name = "lblCountXy";
            // 
            // numCountX
            // 
            this.numCountX.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numCountX, "numCountX");
            this.numCountX.MinValue = 1D;
            this.numCountX.Name = "numCountX";
            this.numCountX.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numCountX.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // numCountY
            // 
            this.numCountY.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numCountY, "numCountY");
            this.numCountY.MinValue = 1D;
            this.numCountY.Name = "numCountY";
            this.numCountY.ValueChanging += new System.EventHandler(this.contentMountingType_ValueChanged);
            this.numCountY.ValueChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // chkMaximumModules
            // 
            resources.ApplyResources(this.chkMaximumModules, "chkMaximumModules");
            this.chkMaximumModules.Name = "chkMaximumModules";
            this.chkMaximumModules.UseVisualStyleBackColor = true;
            this.chkMaximumModules.CheckedChanged += new System.EventHandler(this.contentMountingType_ValueChanged);
            // 
            // btnCalculation
            // 
            resources.ApplyResources(this.btnCalculation, "btnCalculation");
            this.btnCalculation.Name = "btnCalculation";
            this.btnCalculation.UseVisualStyleBackColor = true;
            this.btnCalculation.Click += new System.EventHandler(this.btnCalculation_Click);
            // 
            // MountingOptionsControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnCalculation);
            this.Controls.Add(this.grpModules);
            this.Controls.Add(this.grpProfiles);
            this.Controls.Add(this.grpModuleProperties);
            this.Name = "MountingOptionsControl";
            this.grpProfiles.ResumeLayout(false);
            this.grpProfiles.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxOverhangTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxOverHangBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxAnchorDistanceTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.optLayerType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMaxAnchorDistanceBottom)).EndInit();
            this.grpModuleProperties.ResumeLayout(false);
            this.grpModuleProperties.PerformLayout();
            this.pnlUserModule.ResumeLayout(false);
            this.pnlUserModule.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numModuleHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numModuleLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numAreaBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).EndInit();
            this.grpModules.ResumeLayout(false);
            this.grpModules.PerformLayout();
            this.pnlModulesGrid.ResumeLayout(false);
            this.pnlModulesGrid.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numCountX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCountY)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
