/*
 * Holds the settings for a parts-list export and shows them on a dialog page with check lists of
 * plants and views. PartsListExportProps carries the full plant and view lists plus the chosen
 * subsets. It copies them into another instance through one shared helper, which both cloning and
 * CopyValuesTo use. AddDialogPages creates a PartsListDataPage bound to the props.
 * OnInitDialogPage fills the check lists from the props, and UpdateDialogData with true writes the
 * checked items back into PlantsToExport and ViewsToExport. A flag on the page stops
 * UpdateDialogData from doing any work while the lists are being filled.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Export
{
    /// <summary>
    /// Export settings for the parts list: the plant lists, view lists and the file-selection
    /// switch are copied here field by field, while the remaining report settings are handled by
    /// ReportData.
    /// </summary>
    internal sealed class PartsListExportProps : ReportData
    {
        #region Constructor / Destructor

        /// <summary>
        ///  Dialoginformationen für die Parts List
        /// </summary>
        internal PartsListExportProps()
        {
            // Loads saved defaults from the configuration category registered for this settings
            // type.
            var dos = new CyDialogDefaultsEventArgs();
            dos.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.SettingType, this)];
            //Defaults übergeben und evtl. vorsichtshalber Dialogdaten initialisieren, wenn es keine Default gibt
            if (!ReadDefaults(dos))
            {
                InitializeTemplateFile(Strings.strRequestTemplateFile);
            }
            
            // A fresh instance always asks for the target file; PartsListWriter.Write checks this
            // switch before calling GetExportFile.
            _selectExportFile = true;
        }

        /// <summary>
        /// Copy-Konstruktor
        /// </summary>
        /// <param name="partsListExportProps"></param>
        private PartsListExportProps(PartsListExportProps partsListExportProps) : base(partsListExportProps)
        {
            // The base constructor copies the report settings first; then the source pushes its
            // lists into this new instance, whose lists the field initializers created empty.
            partsListExportProps.PartsListExportPropsInternal(this);
        }
        #endregion

        #region public internal
        /// <summary>
        /// The setters replace the list objects, whereas the copy helper fills the target's
        /// existing lists.
        /// </summary>
        public List<PlantPartsList> PlantsList
        {
            get { return _plantsList; }
            set { _plantsList = value; }
        }

        /// <summary>
        /// IDs of the checked plants; PartsListWriter.Write exports only those plants in PlantsList
        /// whose ID is in this list.
        /// </summary>
        public List<string> PlantsToExport
        {
            get { return _plantsToExport; }
            set { _plantsToExport = value; }
        }

        /// <summary>
        /// Guids of the checked views, parsed back from the list item names on the dialog page.
        /// </summary>
        public List<Guid> ViewsToExport
        {
            get { return _viewsToExport; }
            set { _viewsToExport = value; }
        }
        #endregion

        #region internal

        /// <summary>
        /// When true, a report export first calls GetExportFile and aborts if that returns false.
        /// </summary>
        internal bool SelectExportFile
        {
            get { return _selectExportFile; }
            set { _selectExportFile = value; }
        }
        #endregion

        #region public Methods
        /// <summary>
        /// Dialogseite hinzufügen
        /// </summary>
        /// <param name="args"></param>
        /// <returns></returns>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // A null argument adds no page and reports false.
            if (args == null)
                return false;

            var page = new PartsListDataPage();
            page.ListImage = Torvolio.CyCore.ResourceHelper.LoadBitmap("imgExport32");
            page.TreeImage = Torvolio.CyCore.ResourceHelper.LoadBitmap("imgExport16");

            // Binds the page to this props object, which OnInitDialogPage and UpdateDialogData
            // expect to find as PartsListExportProps.
            page.SetDataReference(this);

            // Nests the page under the given parent node when there is one, otherwise adds it at
            // the top level of the container.
            if(args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(page);
            else
                args.PageContainer.PageNodes.Add(page);

            return true;
        }

        /// <summary>
        /// Erzeugt aktuelle Daten in das Ziel
        /// </summary>
        /// <param name="destination">Zielinstanz</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            // Copying onto itself must be skipped: the helper clears the target lists before it
            // reads the source lists, so the data would be lost.
            if (destination == this)
                return;

            var destProps = destination as PartsListExportProps;
            // A destination of another type is left unchanged, including its base values.
            if (destProps == null)
                return;

            base.CopyValuesTo(destProps);

            PartsListExportPropsInternal(destProps);
        }

        /// <summary>
        /// Gibt einen flachen Klon zurück.
        /// </summary>
        /// <returns>Ein flacher Klon als Objekt</returns>
        public override object Clone()
        {
            return new PartsListExportProps(this);
        }
        #endregion
        #region private
        /// <summary>
        /// Copies this instance's data into the given target. Each target list is cleared first, so
        /// repeated copies do not pile up entries. Plants and view infos get new objects through
        /// their copy constructors, while strings and Guids are added as they are. Example: a
        /// source with plants A and B and a target holding C leaves the target with copies of A and
        /// B only.
        /// </summary>
        private void PartsListExportPropsInternal(PartsListExportProps partsListExportProps)
        {
            partsListExportProps._plantsList.Clear();
            foreach (PlantPartsList plantPartsList in this._plantsList)
            {
                partsListExportProps._plantsList.Add(new PlantPartsList(plantPartsList));
            }

            partsListExportProps._plantsToExport.Clear();
            foreach (string plantName in this._plantsToExport)
            {
                partsListExportProps._plantsToExport.Add(plantName);
            }
            // Parent is taken from the base part of this instance.
            partsListExportProps.Parent = base.Parent;

            partsListExportProps._allViews.Clear();
            foreach (ViewExportInfo viewInfo in this._allViews)
            {
                partsListExportProps._allViews.Add(new ViewExportInfo(viewInfo));
            }
            partsListExportProps._viewsToExport.Clear();
            foreach (Guid view in this._viewsToExport)
            {
                partsListExportProps._viewsToExport.Add(view);
            }
            partsListExportProps._selectExportFile = this._selectExportFile;
        }
        #endregion
        #region Members
        private bool _selectExportFile;

        private List<PlantPartsList> _plantsList = new List<PlantPartsList>();

        private List<string> _plantsToExport = new List<string>();
        /// <summary>
        /// Readonly with no setter, so views are added to this list in place through AllViews,
        /// which OnInitDialogPage reads.
        /// </summary>
        private readonly List<ViewExportInfo> _allViews = new List<ViewExportInfo>();
        private List<Guid> _viewsToExport = new List<Guid>();
        #endregion

        public List<ViewExportInfo> AllViews
        {
            get { return _allViews; }
        }
    }

    public partial class PartsListDataPage : CyUserDialogPage
    {
        #region Constructor / Destructor

        /// <summary>
        /// The parameterless form builds all controls immediately.
        /// </summary>
        public PartsListDataPage() : this(false)
        {
        }

        public PartsListDataPage(bool preInitialize)
        {
            // With preInitialize, only the page size and title are read from the resources, and
            // InitializeComponent is left to PostInitialize.
            if (preInitialize)
            {
                preInitialized = true;
                var resources = new System.Resources.ResourceManager(typeof(PartsListDataPage));
                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
                return;
            }

            InitializeComponent();
        }
        #endregion

        #region public Methods

        public override void PostInitialize()
        {
            base.PostInitialize();
            // Builds the controls that the pre-initializing constructor skipped.
            InitializeComponent();
        }
        #endregion

        #region protected Methods

        /// <summary>
        /// With updateDialogData true, copies the checked state of both lists into the props and
        /// returns DataUpdated. With false, nothing is read and DialogUpdated is returned. A
        /// reentrant call returns None, and a Data that is not PartsListExportProps returns Error.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.None;

            updatingDialogData = true;

            var props = Data as PartsListExportProps;
            if (props == null)
            {
                // The guard is reset on this early exit too, or every later call would return
                // None.
                updatingDialogData = false;
                return UpdateDialogDataResult.Error;
            }

            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                // Both selections are rebuilt from scratch, so unchecked entries drop out.
                props.PlantsToExport.Clear();
                foreach (ListViewItem item in listViewPlants.Items)
                {
                    if (item.Checked)
                        props.PlantsToExport.Add((string)item.Tag);
                }
                props.ViewsToExport.Clear();
                foreach (ListViewItem item in listViewViews.Items)
                {
                    if (item.Checked)
                        props.ViewsToExport.Add(new Guid(item.Name));
                }
                result = UpdateDialogDataResult.DataUpdated;
            }
            else
            {
                result = UpdateDialogDataResult.DialogUpdated;
            }

            updatingDialogData = false;
            return result;
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            var props = Data as PartsListExportProps;
            // The guard stays set during filling, so any UpdateDialogData call in the meantime
            // returns None without touching the props.
            updatingDialogData = true;

            if (props != null)
            {
                // The report control works on the same props object for the base report settings.
                reportDataControl.ReportSettings = props;

                foreach (PlantPartsList plantPartsList in props.PlantsList)
                {
                    var plantItem = new ListViewItem(plantPartsList.ID);
                    plantItem.Tag = plantPartsList.ID;
                    plantItem.Checked = props.PlantsToExport.Contains(plantPartsList.ID);
                    plantItem.Text = plantPartsList.Name;
                    plantItem.Checked = true;
                    listViewPlants.Items.Add(plantItem);
                }

                foreach (ViewExportInfo viewInfo in props.AllViews)
                {
                    var viewItem = new ListViewItem(viewInfo.Name);
                    // View items keep the Guid text in Name for the round trip in
                    // UpdateDialogData, and the view image in Tag.
                    viewItem.Name = viewInfo.Guid.ToString();
                    viewItem.Tag = viewInfo.Image;
                    viewItem.Checked = props.ViewsToExport.Contains(viewInfo.Guid);
                    listViewViews.Items.Add(viewItem);
                }
            }

            updatingDialogData = false;
            // Base handling runs after the lists are filled and the guard is cleared.
            base.OnInitDialogPage(sender, e);
        }
        #endregion

        #region Designer

        /// <summary>
        /// Positions and texts come from the page's resources via ApplyResources; every list view
        /// shows check boxes in List view.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PartsListDataPage));
            this.grpSolarPlants = new System.Windows.Forms.GroupBox();
            this.listViewPlants = new System.Windows.Forms.ListView();
            this.reportDataControl = new Torvolio.CyCore.Export.ReportDataControl();
            this.grpViews = new System.Windows.Forms.GroupBox();
            this.listView1 = new System.Windows.Forms.ListView();
            this.listViewViews = new System.Windows.Forms.ListView();
            this.grpSolarPlants.SuspendLayout();
            this.grpViews.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpSolarPlants
            // 
            this.grpSolarPlants.Controls.Add(this.listViewPlants);
            this.grpSolarPlants.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.grpSolarPlants, "grpSolarPlants");
            this.grpSolarPlants.Name = "grpSolarPlants";
            this.grpSolarPlants.TabStop = false;
            // 
            // listViewPlants
            // 
            resources.ApplyResources(this.listViewPlants, "listViewPlants");
            this.listViewPlants.CheckBoxes = true;
            this.listViewPlants.Name = "listViewPlants";
            this.listViewPlants.UseCompatibleStateImageBehavior = false;
            this.listViewPlants.View = System.Windows.Forms.View.List;
            // 
            // reportDataControl
            // 
            resources.ApplyResources(this.reportDataControl, "reportDataControl");
            this.reportDataControl.MinimumSize = new System.Drawing.Size(266, 114);
            this.reportDataControl.Name = "reportDataControl";
            // 
            // grpViews
            // 
            this.grpViews.Controls.Add(this.listView1);
            this.grpViews.Controls.Add(this.listViewViews);
            this.grpViews.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.grpViews, "grpViews");
            this.grpViews.Name = "grpViews";
            this.grpViews.TabStop = false;
            // 
            // listView1
            // 
            resources.ApplyResources(this.listView1, "listView1");
            this.listView1.CheckBoxes = true;
            this.listView1.Name = "listView1";
            this.listView1.UseCompatibleStateImageBehavior = false;
            this.listView1.View = System.Windows.Forms.View.List;
            // 
            // listViewViews
            // 
            resources.ApplyResources(this.listViewViews, "listViewViews");
            this.listViewViews.CheckBoxes = true;
            this.listViewViews.Name = "listViewViews";
            this.listViewViews.UseCompatibleStateImageBehavior = false;
            this.listViewViews.View = System.Windows.Forms.View.List;
            // 
            // PartsListDataPage
            // 
            this.Controls.Add(this.grpViews);
            this.Controls.Add(this.reportDataControl);
            this.Controls.Add(this.grpSolarPlants);
            this.Name = "PartsListDataPage";
            resources.ApplyResources(this, "$this");
            this.grpSolarPlants.ResumeLayout(false);
            this.grpViews.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion

        #region Members
        private System.Windows.Forms.GroupBox grpSolarPlants;
        /// <summary>
        /// Item Tag holds the plant ID and item Text the plant name.
        /// </summary>
        private System.Windows.Forms.ListView listViewPlants;
        private System.Windows.Forms.GroupBox grpViews;
        private System.Windows.Forms.ListView listView1;
        /// <summary>
        /// Item Name holds the view Guid as text and Tag the view image.
        /// </summary>
        private System.Windows.Forms.ListView listViewViews;
        private Torvolio.CyCore.Export.ReportDataControl reportDataControl;
        #endregion
    }
}
