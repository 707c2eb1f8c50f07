/*
 * Edits a solar panel's width, height, depth, catalog object file and peak power on a dialog page
 * bound to the BaseSolarPanelProperties in Data. The constructor wires the numeric editors and the
 * file selector to the dialog's change notifications. UpdateDialogData copies values between the
 * properties and the controls in the direction its flag names, and refreshes the product, company
 * and PDF display. Picking a catalog file loads its scene node, which can overwrite the dimension
 * editors and peak power. The same pick can also set the roof plant's module article, either from
 * the parts list or as a newly built article.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.PartsList;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Windows.Forms;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
    public class SolarPanelPropertiesPage : CyUserDialogPage
    {
        private GroupBox grpDimensions;
        private Label lblHeight;
        private NumericEditor edtWidth;
        private NumericEditor edtHeight;
        private Label lblWidth;
        private NumericEditor edtDepth;
        private GroupBox grpElement;
        private Label lblFile;
        /// <summary>
        /// Supplies ObjectFile to the properties; its FileChanged event drives the scene-node
        /// loading in catalogFileSelector_FileChanged.
        /// </summary>
        private CatalogFileSelector catalogFileSelector;
        private Label lblDepth;
        private Label lblPeakPower;
        private NumericEditor numPeakPower;
        private Label lblProductValue;
        private Label lblProduct;
        private Label lblCompanyLink;
        private Label lblProductLink;
        private Label lblCompanyValue;
        private Label lblCompany;
        /// <summary>
        /// Both link labels are filled from the properties' FileInfo and are set to empty text when
        /// there is none.
        /// </summary>
        private CyLinkLabel lnkCompanyLink;
        private CyLinkLabel lnkProductLink;
        /// <summary>
        /// Shows the properties' PdfChunk, which UpdateDialogData assigns only when the reference
        /// differs.
        /// </summary>
        private PdfChunkButton btnPDF;


        /// <summary> 
        /// constructor
        /// </summary>
        public SolarPanelPropertiesPage()
        {
            InitializeComponent();

            // The width editor takes focus first when the page opens.
            this.initiallyFocusedControl = this.edtWidth;
            this.catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Plant];
            
            // Each editor reports committed values through OnVisualSubParamChanged and in-progress
            // edits through OnDialogPageChanging, so both kinds of change reach the dialog.
            this.edtWidth.ValueChanged += new EventHandler(this.OnVisualSubParamChanged);
            this.edtWidth.ValueChanging += new EventHandler(this.OnDialogPageChanging);
            this.edtHeight.ValueChanged += new EventHandler(this.OnVisualSubParamChanged);
            this.edtHeight.ValueChanging += new EventHandler(this.OnDialogPageChanging);
            this.edtDepth.ValueChanged += new EventHandler(this.OnVisualSubParamChanged);
            this.edtDepth.ValueChanging += new EventHandler(this.OnDialogPageChanging);
            this.catalogFileSelector.FileChanged += new FileChangedEventHandler(this.catalogFileSelector_FileChanged);
            this.numPeakPower.ValueChanged += new EventHandler(this.OnVisualSubParamChanged);
            this.numPeakPower.ValueChanging += new EventHandler(this.OnDialogPageChanging);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // The display filter is copied only when the whole chain holds: Data is panel
            // properties, its Parent is a BaseSolarPlant, and that plant's ExtendedProps are roof
            // plant properties. Otherwise the selector keeps the null filter it was built with.
            BaseSolarPanelProperties solarPanelProps = this.Data as BaseSolarPanelProperties;
            if (solarPanelProps != null)
            {
                BaseSolarPlant solarPlant = solarPanelProps.Parent as BaseSolarPlant;
                if (solarPlant != null)
                {
                    BaseRoofSolarPlantProperties roofProps = solarPlant.ExtendedProps as BaseRoofSolarPlantProperties;
                    if (roofProps != null)
                    {
                        this.catalogFileSelector.DisplayFilter = roofProps.DisplayFilter;
                    }
                }
            }

            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// here the SolarPanelProperties is transfered to the dialog controls and vice versa.
        /// <returns> Returns UpdateDialogDataResult.StoppedNoData if there is no SolarPanelProperties, StoppedChanged after writing the dialog data, otherwise StoppedNoChange </returns>
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Any call made while another update is running returns Ambigious, so values being
            // written below are not read back or overwritten mid-copy.
            if (this.updatingDialogData == true)
            {
                return UpdateDialogDataResult.Ambigious;
            }

            BaseSolarPanelProperties solarpanelProps = this.Data as BaseSolarPanelProperties;
            if (solarpanelProps == null)
            {
                return UpdateDialogDataResult.StoppedNoData;
            }

            // The flag is set only after the null check, so the StoppedNoData return cannot leave
            // it raised.
            this.updatingDialogData = true;

            UpdateDialogDataResult result;
            // A true flag writes the controls into the properties and reports StoppedChanged, even
            // when every value was already equal.
            if (updateDialogData == true)
            {
                solarpanelProps.Width = this.edtWidth.Value;
                solarpanelProps.Height = this.edtHeight.Value;
                solarpanelProps.Depth = this.edtDepth.Value;
                solarpanelProps.ObjectFile = this.catalogFileSelector.File;
                solarpanelProps.PeakPower = this.numPeakPower.Value;
                result = UpdateDialogDataResult.StoppedChanged;
            }
            else
            {
                this.edtWidth.Value = solarpanelProps.Width;
                this.edtHeight.Value = solarpanelProps.Height;
                this.edtDepth.Value = solarpanelProps.Depth;
                this.catalogFileSelector.File = solarpanelProps.ObjectFile;
                this.numPeakPower.Value = solarpanelProps.PeakPower;
                result = UpdateDialogDataResult.StoppedNoChange;
            }
            
            // The product and company display is refreshed in both directions and blanked when the
            // properties carry no file info.
            if (solarpanelProps.FileInfo != null)
            {
                this.lblProductValue.Text = solarpanelProps.FileInfo.Product;
                this.lnkProductLink.SetValues(solarpanelProps.FileInfo.ProductLink, solarpanelProps.FileInfo.ProductLinkText);
                this.lblCompanyValue.Text = solarpanelProps.FileInfo.Company;
                this.lnkCompanyLink.SetValues(solarpanelProps.FileInfo.CompanyLink, solarpanelProps.FileInfo.CompanyLinkText);
            }
            else
            {
                this.lblProductValue.Text = "";
                this.lnkProductLink.SetValues("", "");
                this.lblCompanyValue.Text = "";
                this.lnkCompanyLink.SetValues("", "");
            }
            if (solarpanelProps.PdfChunk != this.btnPDF.PdfChunk)
            {
                this.btnPDF.PdfChunk = solarpanelProps.PdfChunk;
            }
            this.updatingDialogData = false;

            return result;
        }


        private void catalogFileSelector_FileChanged(object sender, FileChangedEventArgs e)
        {
            // If the node fails to load, everything below is skipped except the final change
            // notification.
            ISceneNode newObject = SceneManager.LoadSceneNode(e.FileName);

            Vector3 extends = new Vector3();
            // The size is taken only when the selector asks for the object size and the node
            // loaded. Otherwise the editors keep their values, which the module built below takes.
            if (e.UseObjectSize == true && newObject != null)
            {
                extends.CopyValuesFrom(newObject.GetWorldExtends());
                this.edtWidth.Value = Torvolio.CyMath.Util.Round(extends.x, 4);
                this.edtHeight.Value = Torvolio.CyMath.Util.Round(extends.y, 4);
                this.edtDepth.Value = Torvolio.CyMath.Util.Round(extends.z, 4);
            }

            if (newObject != null)
            {
                // Without a roof panel chunk, panel type, peak power and module are left as they
                // were, but file info is still refreshed further down.
                BaseRoofPanelContour solarPanelChunk = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(newObject);
                if (solarPanelChunk != null)
                {
                    BaseSolarPanelProperties panelProperties = this.Data as BaseSolarPanelProperties;
                    if (panelProperties != null)
                    {
                        panelProperties.PanelType = solarPanelChunk.PanelType;
                        panelProperties.ObjectName = newObject.Name;
                    }
                    // This chunk value is overwritten by the article's nominal power when the
                    // parts list has a matching article.
                    this.numPeakPower.Value = solarPanelChunk.PeakPower;
                
                    BaseRoofSolarPlantProperties roofPlantProps = null;
                    if (this.Data != null && this.Data.DialogDataObjects != null)
                    {
                        // Only the first roof plant properties among the dialog data objects are
                        // used.
                        foreach (object obj in this.Data.DialogDataObjects)
                        {
                            roofPlantProps = obj as BaseRoofSolarPlantProperties;
                            if (roofPlantProps != null)
                            {
                                break;
                            }
                        }

                        // As a fallback, the same Parent and ExtendedProps chain used in
                        // OnInitDialogPage is followed.
                        if (roofPlantProps == null)
                        {
                            // dlgData must be from a solar plant
                            BaseSolarPlant solarPlant = panelProperties.Parent as BaseSolarPlant;
                            if (solarPlant != null)
                            {
                                roofPlantProps = solarPlant.ExtendedProps as BaseRoofSolarPlantProperties;
                            };
                        }
                        if (roofPlantProps != null)
                        {
                            // Find returns the first article whose ArticleName equals the node
                            // name exactly, using case-sensitive string equality, or null if none
                            // matches.
                            ModuleArticle plantsList = Torvolio.PlugIns.SolarPlants.PartsList.PartsListHandler.Panels.Find(delegate (Torvolio.PlugIns.SolarPlants.PartsList.ModuleArticle m)
                            {
                                return m.ArticleName == newObject.Name;
                            });
                            if (plantsList != null)
                            {
                                // The plant now holds the very article object kept in the parts
                                // list, not a copy, so later changes to the module also change
                                // that list entry.
                                roofPlantProps.SystemSettings.Module = plantsList;
                                this.numPeakPower.Value = roofPlantProps.SystemSettings.Module.NominalPower;
                            }
                            else
                            {
                                // The new article takes the current editor values. These are the
                                // node's extents when the object size was used, and otherwise
                                // whatever the user had entered.
                                roofPlantProps.SystemSettings.Module = new ModuleArticle(this.edtWidth.Value, this.edtHeight.Value, 100, false, e.FileName);
                                roofPlantProps.SystemSettings.Module.Depth = this.edtDepth.Value;
                                roofPlantProps.SystemSettings.Module.ArticleName = Path.GetFileNameWithoutExtension(e.FileName);
                                // For a file "modules/Panel60.obj", ArticleName becomes "Panel60"
                                // and ArticleNumber becomes "Panel60_1".
                                roofPlantProps.SystemSettings.Module.ArticleNumber = roofPlantProps.SystemSettings.Module.ArticleName + "_1";
                                roofPlantProps.SystemSettings.Module.Price = 99;
                                // Only in this branch are the panel's dimensions written directly,
                                // keeping them in step with the new article.
                                panelProperties.Width = this.edtWidth.Value;
                                panelProperties.Height = this.edtHeight.Value;
                                panelProperties.Depth = this.edtDepth.Value;
                            }
                        }
                    }
                }
                // This runs for every loaded node, even one without a chunk, and UpdateDialogData
                // later shows the resulting FileInfo as product and company text.
                BaseSolarPanelProperties props = this.Data as BaseSolarPanelProperties;
                if (props != null)
                {
                    props.UpdateObjectFileInfoFromSceneNode(newObject);
                }
            }

            // The dialog is told of a change on every file pick, including one whose node failed
            // to load.
            this.OnDialogPageChanged(this, null);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Creates the two group boxes and their controls. Layout and text come from the page's
        /// resources. The three dimension editors use Distance values, and the peak power editor
        /// uses CyPower values capped at 10000.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarPanelPropertiesPage));
            this.grpDimensions = new System.Windows.Forms.GroupBox();
            this.lblDepth = new System.Windows.Forms.Label();
            this.edtDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.grpElement = new System.Windows.Forms.GroupBox();
            this.lblPeakPower = new System.Windows.Forms.Label();
            this.numPeakPower = new Torvolio.CyGUI.Controls.NumericEditor();
            this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.lblFile = new System.Windows.Forms.Label();
            this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
            this.lnkCompanyLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
            this.lnkProductLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
            this.lblCompanyLink = new System.Windows.Forms.Label();
            this.lblProductLink = new System.Windows.Forms.Label();
            this.lblCompanyValue = new System.Windows.Forms.Label();
            this.lblCompany = new System.Windows.Forms.Label();
            this.lblProductValue = new System.Windows.Forms.Label();
            this.lblProduct = new System.Windows.Forms.Label();
            this.grpDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).BeginInit();
            this.grpElement.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpDimensions
            // 
            this.grpDimensions.Controls.Add(this.lblDepth);
            this.grpDimensions.Controls.Add(this.edtDepth);
            this.grpDimensions.Controls.Add(this.edtHeight);
            this.grpDimensions.Controls.Add(this.edtWidth);
            this.grpDimensions.Controls.Add(this.lblHeight);
            this.grpDimensions.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.grpDimensions, "grpDimensions");
            this.grpDimensions.Name = "grpDimensions";
            this.grpDimensions.TabStop = false;
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.Name = "lblDepth";
            // 
            // edtDepth
            // 
            this.edtDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtDepth, "edtDepth");
            this.edtDepth.LabelWidth = 36;
            this.edtDepth.Name = "edtDepth";
            this.edtDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // edtHeight
            // 
            this.edtHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtHeight, "edtHeight");
            this.edtHeight.LabelWidth = 36;
            this.edtHeight.Name = "edtHeight";
            this.edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // edtWidth
            // 
            this.edtWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtWidth, "edtWidth");
            this.edtWidth.LabelWidth = 36;
            this.edtWidth.Name = "edtWidth";
            this.edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // grpElement
            // 
            this.grpElement.Controls.Add(this.lblPeakPower);
            this.grpElement.Controls.Add(this.numPeakPower);
            this.grpElement.Controls.Add(this.catalogFileSelector);
            this.grpElement.Controls.Add(this.lblFile);
            this.grpElement.Controls.Add(this.btnPDF);
            this.grpElement.Controls.Add(this.lnkCompanyLink);
            this.grpElement.Controls.Add(this.lnkProductLink);
            this.grpElement.Controls.Add(this.lblCompanyLink);
            this.grpElement.Controls.Add(this.lblProductLink);
            this.grpElement.Controls.Add(this.lblCompanyValue);
            this.grpElement.Controls.Add(this.lblCompany);
            this.grpElement.Controls.Add(this.lblProductValue);
            this.grpElement.Controls.Add(this.lblProduct);
            resources.ApplyResources(this.grpElement, "grpElement");
            this.grpElement.Name = "grpElement";
            this.grpElement.TabStop = false;
            // 
            // lblPeakPower
            // 
            resources.ApplyResources(this.lblPeakPower, "lblPeakPower");
            this.lblPeakPower.Name = "lblPeakPower";
            // 
            // numPeakPower
            // 
            this.numPeakPower.BackColor = System.Drawing.Color.Transparent;
            this.numPeakPower.LabelWidth = 36;
            resources.ApplyResources(this.numPeakPower, "numPeakPower");
            this.numPeakPower.MaxValue = 10000;
            this.numPeakPower.Name = "numPeakPower";
            this.numPeakPower.ValueType = NumericValueType.CyPower;
            // 
            // catalogFileSelector
            // 
            this.catalogFileSelector.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.Modules;
            this.catalogFileSelector.DisplayFilter = null;
            resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
            this.catalogFileSelector.Name = "catalogFileSelector";
            this.catalogFileSelector.SplitButton = false;
            // 
            // lblFile
            // 
            resources.ApplyResources(this.lblFile, "lblFile");
            this.lblFile.Name = "lblFile";
            // 
            // btnPDF
            // 
            resources.ApplyResources(this.btnPDF, "btnPDF");
            this.btnPDF.Name = "btnPDF";
            // 
            // lnkCompanyLink
            // 
            resources.ApplyResources(this.lnkCompanyLink, "lnkCompanyLink");
            this.lnkCompanyLink.Name = "lnkCompanyLink";
            // 
            // lnkProductLink
            // 
            resources.ApplyResources(this.lnkProductLink, "lnkProductLink");
            this.lnkProductLink.Name = "lnkProductLink";
            // 
            // lblCompanyLink
            // 
            resources.ApplyResources(this.lblCompanyLink, "lblCompanyLink");
            this.lblCompanyLink.BackColor = System.Drawing.Color.Transparent;
            this.lblCompanyLink.Name = "lblCompanyLink";
            // 
            // lblProductLink
            // 
            resources.ApplyResources(this.lblProductLink, "lblProductLink");
            this.lblProductLink.BackColor = System.Drawing.Color.Transparent;
            this.lblProductLink.Name = "lblProductLink";
            // 
            // lblCompanyValue
            // 
            resources.ApplyResources(this.lblCompanyValue, "lblCompanyValue");
            this.lblCompanyValue.BackColor = System.Drawing.Color.Transparent;
            this.lblCompanyValue.Name = "lblCompanyValue";
            // 
            // lblCompany
            // 
            resources.ApplyResources(this.lblCompany, "lblCompany");
            this.lblCompany.BackColor = System.Drawing.Color.Transparent;
            this.lblCompany.Name = "lblCompany";
            // 
            // lblProductValue
            // 
            resources.ApplyResources(this.lblProductValue, "lblProductValue");
            this.lblProductValue.BackColor = System.Drawing.Color.Transparent;
            this.lblProductValue.Name = "lblProductValue";
            // 
            // lblProduct
            // 
            resources.ApplyResources(this.lblProduct, "lblProduct");
            this.lblProduct.BackColor = System.Drawing.Color.Transparent;
            this.lblProduct.Name = "lblProduct";
            // 
            // SolarPanelPropertiesPage
            // 
            this.Controls.Add(this.grpElement);
            this.Controls.Add(this.grpDimensions);
            this.Name = "SolarPanelPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.grpDimensions.ResumeLayout(false);
            this.grpDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).EndInit();
            this.grpElement.ResumeLayout(false);
            this.grpElement.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
