/*
 * Edits a GenericFlatOpposedProperties object held in the page's Data through a Windows Forms
 * dialog page. The page covers the mounting, stand, profile and clamp combo boxes, the module
 * dimensions, slope, distances and peak power. UpdateDialogData moves values both ways: from
 * controls into the properties when its argument is true, and from the properties back into the
 * controls when it is false. Event handlers write the changed choice into the properties, call
 * readSetup, refresh the controls with UpdateDialogData(false), then raise OnDialogPageChanged.
 * They all share the inherited updatingDialogData flag and check it first, so control changes made
 * by the page itself are not treated as user input.
 */
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Linq;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Resources;
using System.IO;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Elements;


namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
{
	/// <summary>
	/// Flat Base page of SolarPlants plug-in.
	/// </summary>
	public class GenericFlatOpposedPropertiesPage : CyUserDialogPage
	{
        /// <summary>
        /// Container for designer components; it is disposed together with the page in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblPeakPower;
        private Torvolio.CyGUI.Controls.CatalogFileSelector cboFile;
        private System.Windows.Forms.Label lblFile;
        private Torvolio.CyGUI.Controls.PdfChunkButton btnPDF;
        private Torvolio.CyGUI.Controls.NumericEditor numPeakPower;
        private System.Windows.Forms.Label lblDepth;
        private Torvolio.CyGUI.Controls.NumericEditor edtDepth;
        private Torvolio.CyGUI.Controls.NumericEditor edtHeight;
        private Torvolio.CyGUI.Controls.NumericEditor edtWidth;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.Label lblWidth;
        private System.Windows.Forms.GroupBox grpElement;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Its selected index is cast straight to eModulOrientation, so the order of its entries
        /// must follow the enum's values.
        /// </summary>
        private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboMounting;
        private System.Windows.Forms.Label lbStand;
        private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboStand;
        private System.Windows.Forms.Label lblProfileH;
        private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboProfileH;
        private Torvolio.CyGUI.Controls.NumericEditor numDistanceBetween;
        private System.Windows.Forms.Label lbDistanceBetween;
        private System.Windows.Forms.GroupBox boxStand;
        /// <summary>
        /// Mirrors StandOnTheEnds; it is forced unchecked and disabled for horizontal orientation
        /// and is enabled only for vertical.
        /// </summary>
        private System.Windows.Forms.CheckBox cBStandBetweenModul;
        /// <summary>
        /// Holds StandDistance, which its ValueChanged handler clamps to 0.1 to 1.02 while
        /// StandOnTheEnds is false; it is editable only in that case.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numStandDistance;
        private System.Windows.Forms.Label lbStandDistance;
        private System.Windows.Forms.GroupBox boxProfil;
        private Torvolio.CyGUI.Controls.NumericEditor numFieldX;
        private System.Windows.Forms.Label lbFieldX;
        private Torvolio.CyGUI.Controls.NumericEditor numFieldY;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.GroupBox boxFieldSize;
        private System.Windows.Forms.GroupBox groupBox2;
        private Torvolio.CyGUI.Controls.NumericEditor numProjHeight;
        private System.Windows.Forms.Label lbProjHeight;
        private System.Windows.Forms.CheckBox cbShaddowDistAuto;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.Label label2;
        private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboEndClamps;
        private System.Windows.Forms.Label lblClamps;
        private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboMidClamps;
        private System.Windows.Forms.CheckBox chkOt;
        private System.Windows.Forms.TextBox edtSolarPlantName;
        private System.Windows.Forms.Label lblPlantName;
        /// <summary>
        /// Index i stands for a module slope of (i + 1) * 5, so its four entries give 5, 10, 15 and
        /// 20.
        /// </summary>
        private System.Windows.Forms.ComboBox cboModuleSlope;
        private System.Windows.Forms.Label label5;
        private Torvolio.CyGUI.Controls.NumericEditor numRidgeDistance;
        private System.Windows.Forms.Label lblModuleRidge;

        /// <summary>
        /// Fills ulimited mounting comboblist
        /// </summary>
        private void FillLimitlessOrientationComoboList()
        {

            // The previous flag value is kept and restored in finally, so this fill can run inside
            // UpdateDialogData or another fill without ending their suppression early.
            bool oldUpdateDialogData = updatingDialogData;
            updatingDialogData = true;
            // Any exception inside is caught and ignored, and finally still restores the flag.
            try
            {
                GenericFlatOpposedProperties prop = Data as GenericFlatOpposedProperties;
                if (prop == null)
                    return;

                // Rebuilding the list replaces the designer entries with two localized strings:
                // index 0 is horizontal and index 1 is vertical.
                cboMounting.Items.Clear();
                cboMounting.Items.Add(Strings.strHorizontalMounting);
                cboMounting.Items.Add(Strings.strVerticalMounting);
                // The enum value is used directly as the index, matching the add order above.
                cboMounting.SelectedIndex = (int)prop.ModuleOrientation;
                // Cleared and disabled unconditionally here; UpdateDialogData(false) enables it
                // again when the orientation is vertical.
                cBStandBetweenModul.Checked = false;
                cBStandBetweenModul.Enabled = false;
            }
            catch
            {
            }
            finally
            {
                updatingDialogData = oldUpdateDialogData;
            }
        }
        /// <summary>
        /// fills stand comboblist
        /// </summary>
        private void FillStandComoboList()
        {

            bool oldUpdateDialogData = updatingDialogData;
            updatingDialogData = true;
            try
            {
                GenericFlatOpposedProperties prop = Data as GenericFlatOpposedProperties;
                if (prop == null)
                    return;

                // The list is rebuilt with exactly one entry chosen by orientation, and index 0 is
                // selected, so cboStand.SelectedIndex is 0 after this call.
                cboStand.Items.Clear();
                if (prop.ModuleOrientation == FlatBase.eModulOrientation.horizontal)
                {
                    cboStand.Items.Add(Strings.strDefaultStandHori);
                    cboStand.SelectedIndex = 0;
                }
                else
                {
                    cboStand.Items.Add(Strings.strStandVert);
                    cboStand.SelectedIndex = 0;
                }
                
            }
            catch
            {
            }
            finally
            {
                updatingDialogData = oldUpdateDialogData;
            }
        }
        /// <summary>
        /// Fills profil comboblist
        /// </summary>
        private void FillProfilComoboList()
        {

            bool oldUpdateDialogData = updatingDialogData;
            updatingDialogData = true;
            try
            {
                GenericFlatOpposedProperties prop = Data as GenericFlatOpposedProperties;
                if (prop == null)
                    return;

                // Both branches add the same default profile, and the switch below adds it only if
                // it is not listed yet. The list ends with a single entry, and index 0 is selected.
                cboProfileH.Items.Clear();
                if (prop.StandOnTheEnds)
                {
                    cboProfileH.Items.Add(Strings.strDefaultProfile);
                    cboProfileH.SelectedIndex = 0;
                }
                else
                {
                    cboProfileH.Items.Add(Strings.strDefaultProfile);
                    cboProfileH.SelectedIndex = 0;
                }
                switch (prop.ModuleOrientation)
                {
                    case FlatBase.eModulOrientation.horizontal:
                        if (!cboProfileH.Items.Contains(Strings.strDefaultProfile))
                            cboProfileH.Items.Add(Strings.strDefaultProfile);
                        cboProfileH.SelectedIndex = 0;
                        break;
                    case FlatBase.eModulOrientation.vertical:
                        if (!cboProfileH.Items.Contains(Strings.strDefaultProfile))
                            cboProfileH.Items.Add(Strings.strDefaultProfile);
                        cboProfileH.SelectedIndex = 0;
                        break;
                }
            }
            catch
            {
            }
            finally
            {
                updatingDialogData = oldUpdateDialogData;
            }
        }

        /// <summary>
        /// Fills clamp comboboxes in relation to module and chosen Ot(Outer trim)
        /// </summary>
        /// <param name="ot">Outer trim bool</param>
        private void FillClampComboboxes(bool ot)
        {
            // Suppresses handlers while the clamp lists change; unlike the other fill methods, the
            // flag is set to false on exit instead of being restored.
            updatingDialogData = true;
            GenericFlatOpposedProperties prop = Data as GenericFlatOpposedProperties;

            // Only true sets chkOt; false leaves its current state as it is.
            if (ot == true)
                chkOt.Checked = true;
            // The article name comes from the module file name with underscores turned into spaces
            // and the extension dropped; for example "Panel_60_A.cyg" becomes "Panel 60 A".
            string moduleName = Path.GetFileNameWithoutExtension(prop.ModuleFile.Replace("_", " "));
            ModuleArticle article = PartsListHandler.Panels.Find(delegate (ModuleArticle item) { return item.ArticleName == moduleName; });
            // When no article matches, or it lists no clamps of a kind, that combo box keeps its
            // previous contents.
            if (article != null)
            {
                if (article.MidClamps.Count > 0)
                {
                    // DataSource is cleared first because Items cannot be changed while a data
                    // source is bound; each list then holds only the article's first clamp.
                    cboMidClamps.DataSource = null;
                    cboMidClamps.Items.Clear();
                    cboMidClamps.Items.Add(article.MidClamps[0]);
                    // Selects the single entry if adding it left nothing selected.
                    if (cboMidClamps.SelectedItem == null)
                        cboMidClamps.SelectedIndex = 0;
                }
                if (article.EndClamps.Count > 0)
                {
                    cboEndClamps.DataSource = null;
                    cboEndClamps.Items.Clear();
                    cboEndClamps.Items.Add(article.EndClamps[0]);
                    if (cboEndClamps.SelectedItem == null)
                        cboEndClamps.SelectedIndex = 0;
                }
            }

            updatingDialogData = false;
        }


        #region Standard page methods
        /// <summary>
        /// Stores the selected module name when the dialog page is finished.
        /// </summary>
        protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            FillInClampsComboboxes();
            GenericFlatOpposedProperties prop = this.Data as GenericFlatOpposedProperties;
            // The combo text, not the file path, is stored as the module name.
            if (prop != null)
                prop.ModuleName = cboFile.Text;
        }

        /// <summary>
        /// Initialize and refresh page with values from dialog data sources.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			GenericFlatOpposedProperties _data = this.Data as GenericFlatOpposedProperties;

			if (_data != null)
			{
				// A new filter for the current SolarPlants.InstantiationMode is stored on the data
				// and handed to the file selector, so both use the same filter object.
				_data.ModulesDisplayFilter = new ModulesDisplayFilter(SolarPlants.InstantiationMode);
				cboFile.DisplayFilter = _data.ModulesDisplayFilter;
			}
            // The lists are filled, and chkOt is ticked through the clamp fill with true, before
            // base.OnInitDialogPage runs.
            FillLimitlessOrientationComoboList();
            FillStandComoboList();
            FillProfilComoboList();

            FillClampComboboxes(true);
            base.OnInitDialogPage(sender, e);
		}

        /// <summary>
        /// UpdateDialogData() is being called when dialog data should be refreashed from variables.
        /// </summary>
        /// <param name="updateDialogData">
        /// updateDialogData true data are read from dialog components and set to dialog data.
        /// updateDialogData false data are read from dialog data and set to dialog components .
        /// </param>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Re-entrant calls, such as those from handlers fired by control changes made below,
            // return at once without touching data or controls.
            if (updatingDialogData)
                return UpdateDialogDataResult.Error_AlreadyUpdating;

            GenericFlatOpposedProperties data = Data as GenericFlatOpposedProperties;
            if (data == null)
                return UpdateDialogDataResult.Error_GetDialogDataFailed;

            // The flag stays set so that the change handlers ignore the control assignments below.
            updatingDialogData = true;
            UpdateDialogDataResult result;

            if (updateDialogData)
            {
                // The plant name is kept on the first SolarAreaProperties among the dialog data
                // objects; when there is none, the text box value is not saved.
                SolarAreaProperties areaProperties = Data.DialogDataObjects.OfType<SolarAreaProperties>().FirstOrDefault();
                if (areaProperties != null)
                    areaProperties.ObjectName = edtSolarPlantName.Text;
                data.Width = edtWidth.Value;
                data.Height = edtHeight.Value;
                data.Depth = edtDepth.Value;
                data.ShadowDistAuto = cbShaddowDistAuto.Checked;
                data.ObjectFile = cboFile.File;
                data.PeakPower = numPeakPower.Value;
                data.ModuleDistance = numDistanceBetween.Value;
                // Maps the slope index to a value, the inverse of the read path below; index 2
                // gives (2 + 1) * 5 = 15.
                data.ModuleSlope = ((cboModuleSlope.SelectedIndex + 1) * 5);
                data.RidgeDistance = numRidgeDistance.Value;
                #region update clamps
                // Clamps come from the module article when it has mid clamps; otherwise the user's
                // combo selections are used.
                string name = Path.GetFileNameWithoutExtension(data.ModuleFile.Replace("_", " "));

                ModuleArticle article = PartsListHandler.Panels.Find(delegate (ModuleArticle item) { return item.ArticleName == name; });
                if (article != null && article.MidClamps.Count > 0)
                {
                    // Within this branch the end clamp is set only when the article lists one;
                    // otherwise EndClampId is left as it was.
                    if (article.EndClamps.Count > 0)
                        data.EndClampId = article.EndClamps[0];

                    if (article.MidClamps.Count > 0)
                        data.MidClampId = article.MidClamps[0];
                }
                else
                {
                    // Selections that are not MountingClampItem objects leave the clamp
                    // identifiers unchanged.
                    MountingClampItem comboitem = cboMidClamps.SelectedItem as MountingClampItem;
                    if (comboitem != null)
                        data.MidClampId = comboitem.Identifier;
                    comboitem = cboEndClamps.SelectedItem as MountingClampItem;
                    if (comboitem != null)
                        data.EndClampId = comboitem.Identifier;
                }
                #endregion
                // The write path always reports a change, even if no value differed.
                result = UpdateDialogDataResult.OK_DataChanged;
            }
            else
            {
                #region enable/disable controls
                // For horizontal orientation the stand-between-modules option is cleared and
                // disabled; for vertical it is only enabled, and its checked state is set further
                // down.
                if (data.ModuleOrientation == FlatBase.eModulOrientation.horizontal)
                {
                    cBStandBetweenModul.Checked = false;
                    cBStandBetweenModul.Enabled = false;
                }
                else
                {
                    cBStandBetweenModul.Enabled = true;
                }
                #endregion
                SolarAreaProperties areaProperties = Data.DialogDataObjects.OfType<SolarAreaProperties>().FirstOrDefault();
                if (areaProperties != null)
                    edtSolarPlantName.Text = areaProperties.ObjectName;
                edtWidth.Value = data.Width;
                edtHeight.Value = data.Height;
                edtDepth.Value = data.Depth;
                cbShaddowDistAuto.Checked = data.ShadowDistAuto;
                // Inverse of the slope mapping: a slope of 15 gives 15 / 5 - 1 = 2, and slopes 5
                // through 20 map to indices 0 through 3.
                cboModuleSlope.SelectedIndex = Convert.ToInt16((data.ModuleSlope / 5) - 1);
                numDistanceBetween.Value = data.ModuleDistance;
                numRidgeDistance.Value = data.RidgeDistance;

                // Checked only when stands are on the ends and the orientation is not horizontal,
                // consistent with the enabled state set above.
                cBStandBetweenModul.Checked = data.StandOnTheEnds && data.ModuleOrientation != FlatBase.eModulOrientation.horizontal;
                numStandDistance.Value = data.StandDistance;
                numFieldX.Value = data.FieldSize.x;
                numFieldY.Value = data.FieldSize.y;

                cboFile.File = data.ObjectFile;
                numPeakPower.Value = data.PeakPower;
                numProjHeight.Value = data.ModulProjectionHeight;

                // Refreshes the clamp lists without changing chkOt; this call sets
                // updatingDialogData to false before the method's remaining steps run.
                FillClampComboboxes(false);
                result = UpdateDialogDataResult.OK_DataNotChanged;
            }

            // The enable states below are applied on both the read and the write path.
            numDistanceBetween.Editable = true;
            // The stand distance can be edited only while stands are not on the ends.
            numStandDistance.Editable = !data.StandOnTheEnds;
            // Peak power is enabled only for the enum's default panel type;
            // fileSelector_FileChanged sets PanelType from the panel contour chunk.
            lblPeakPower.Enabled = data.PanelType == default(BaseRoofPanelProperties.RoofPanelType);
            numPeakPower.Enabled = data.PanelType == default(BaseRoofPanelProperties.RoofPanelType);
            // The PDF chunk is reassigned only when it differs from the button's current one.
            if (data.PdfChunk != btnPDF.PdfChunk)
                btnPDF.PdfChunk = data.PdfChunk;

            updatingDialogData = false;
            return result;
        }

       

        /// <summary>
        /// cBStandonEnd_CheckedChanged()
        /// </summary>
        private void cBStandonEnd_CheckedChanged(object sender, EventArgs ev)
        {                      
            if (updatingDialogData)
                return;
            GenericFlatOpposedProperties prop = this.Data as GenericFlatOpposedProperties;
            if (prop == null)
                return;
            // The check box drives StandOnTheEnds; unchecking it resets StandDistance to 1.02, the
            // upper bound kept by numStandDistance_ValueChanged.
            prop.StandOnTheEnds = cBStandBetweenModul.Checked;
            if (!cBStandBetweenModul.Checked)
                prop.StandDistance = 1.02;
            // The profile list is rebuilt and readSetup recomputes the properties before the
            // controls are refreshed from them and the page reports the change.
            FillProfilComoboList();
            prop.readSetup();
            UpdateDialogData(false);
            OnDialogPageChanged(this, null);
        }
        
        
        /// <summary>
        /// Enabler of  SchadowLength - Checkbox
        /// </summary>
        private void cbShadowEnabler_CheckedChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            FillInClampsComboboxes();
        }
        #endregion


        private void cboStandTyp_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            GenericFlatOpposedProperties prop = this.Data as GenericFlatOpposedProperties;
            if (prop == null)
                return;
            // Horizontal always uses one stand file; vertical picks between two by the stand combo
            // index, where index 1 selects the second and any other index, including -1, the
            // first.
            switch (prop.ModuleOrientation)
            {
                case FlatBase.eModulOrientation.horizontal:
                    prop.StandFile = "stand.cyg";
                    break;
                case FlatBase.eModulOrientation.vertical:
                    if (cboStand.SelectedIndex != 1)
                        prop.StandFile = "StandVertical0.cyg";
                    else
                        prop.StandFile = "259_588_30.cyg";
                    break;
            }
            prop.readSetup();
            UpdateDialogData(false);
            OnDialogPageChanged(this, null);
            // With automatic shadow distance, the row distance is announced as three times the
            // projection height; for example 0.8 gives 2.4.
            if (prop.ShadowDistAuto)
                SolarModulRowProperties.FireRowDistanceChanged((prop.ModulProjectionHeight * 3), new EventArgs());
        }

        /// <summary>
        /// Load module file.
        /// </summary>
        private void cboModulFile_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;

            GenericFlatOpposedProperties prop = this.Data as GenericFlatOpposedProperties;
            if (prop == null)
                return;

            // The mounting combo index is read as the new orientation; the block below runs only
            // when it differs from the stored one.
            FlatBase.eModulOrientation newLayout = (FlatBase.eModulOrientation)cboMounting.SelectedIndex;

            if (newLayout != prop.ModuleOrientation)
            {
                if (newLayout == FlatBase.eModulOrientation.horizontal)
                {
                    // Each orientation gets its own stand file, and for horizontal the
                    // stand-between-modules check box is also cleared and disabled.
                    prop.StandFile = "259_586_20.cyg";
                    cBStandBetweenModul.Checked = false;
                    cBStandBetweenModul.Enabled = false;
                   
                }
                else
                {
                    prop.StandFile = "259_587_20.cyg";
                    cBStandBetweenModul.Enabled = true;
                }
                // readSetup runs after StandFile is set but before ModuleOrientation is updated;
                // the controls and the stand and profile lists are then refreshed for the new
                // orientation.
                prop.readSetup();
                prop.ModuleOrientation = (FlatBase.eModulOrientation)cboMounting.SelectedIndex;
                UpdateDialogData(false);
                FillStandComoboList();
                FillProfilComoboList();
            }

            // The page change is reported even when the orientation stayed the same.
            OnDialogPageChanged(this, null);

        }

        /// <summary>
        /// Event handler of <see cref="CyGUI.Controls.CatalogFileSelector"/> file selector.
        /// </summary>
        /// <remarks>This event handler is called after catalog file is selected and it's file parameters should be assigned to dialog components.</remarks>
        private void fileSelector_FileChanged(object sender, Torvolio.CyGUI.Controls.FileChangedEventArgs e)
        {


            if (updatingDialogData)
            {
                // code is currently executed by UpdataDialogData() function.
                return;
            }

            GenericFlatOpposedProperties prop = this.Data as GenericFlatOpposedProperties;
            if (prop == null)
                return;

            // A null argument skips assigning the file and name, but readSetup and the control
            // refresh still run.
            if (e != null)
            {
                prop.ObjectFile = e.FileName;
                // The module name is taken from the sender's ToString, not from the event
                // arguments.
                prop.ModuleName = sender.ToString();
            }

           
            prop.readSetup();
            UpdateDialogData(false);
            if (prop.SolarModule != null)
            {
                // The panel contour chunk read from the loaded scene node supplies the panel type
                // and, when a sender is present, the peak power.
                BaseRoofPanelContour panelContour = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(prop.SolarModule);
                if (panelContour != null)
                {
                    prop.PanelType = panelContour.PanelType;
                    if (sender != null)
                    {
                        prop.PeakPower = panelContour.PeakPower;
                        numPeakPower.Value = prop.PeakPower;
                    }
                }
                // The article is looked up here by the scene node name, while the clamp code
                // derives it from the module file name.
                string name = prop.SolarModule.Name;

                ModuleArticle article = PartsListHandler.Panels.Find(delegate (ModuleArticle item) { return item.ArticleName == name; });
                if (article != null)
                {
                    // The article's nominal power is used only when the node has no contour chunk;
                    // its length, height and depth always fill the dimension editors.
                    if (panelContour == null)
                    {
                        numPeakPower.Value = article.NominalPower;
                    }
                    edtWidth.Value = article.Length;
                    edtHeight.Value = article.Height;
                    edtDepth.Value = article.Depth;
                }
                (Data as BaseSolarPanelProperties).UpdateObjectFileInfoFromSceneNode(prop.SolarModule);
            }

            // Notifies the dialog, then refills the clamp lists for the possibly new module.
            OnDialogPageChanged(this, null);

            FillClampComboboxes(false);
        }


        private void FillInClampsComboboxes()
        {

        }


        #region Event handling


        /// <summary>
        /// Event handler of <see cref="Torvolio.CyGUI.Controls.NumericEditor"/> component for changed value.
        /// </summary>
        /// <remarks>This event handler is called after user changed value in some dialog edit components and is used to command updating 
        /// dialog components from dialog data sources by calling UpdateDialogData(), but only when needed.</remarks>
        private void numericEditor_ValueChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
            {
                // code is currently executed by UpdataDialogData() function.
                return;
            }
            // Only forwards the change; no data are written here.
            OnDialogPageChanged(sender, e);
        }

        

        /// <summary>
        /// Event handler of <see cref="System.Windows.Forms.Control"/> component for changed Text e.g. TextBox
        /// </summary>
        private void cmb_TextChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
            {
                // code is currently executed by UpdataDialogData() function.
                return;
            }
            // Also wired to chkOt.CheckedChanged, so toggling that check box reaches this handler.
            UpdateEndStructure();
            OnDialogPageChanged(sender, e);
        }

        private void numStandDistance_ValueChanged(object sender, EventArgs e)
        {
            GenericFlatOpposedProperties prop = this.Data as GenericFlatOpposedProperties;
            if (prop == null)
                return;

            
            // While stands are not on the ends the value is clamped: 1.5 becomes 1.02, 0.05
            // becomes 0.1, and 0.5 passes through to the check below.
            if (prop.StandOnTheEnds == false && numStandDistance.Value > 1.02)
            {
                numStandDistance.Value = 1.02;
                prop.StandDistance = 1.02;
            }
            else if(prop.StandOnTheEnds == false && numStandDistance.Value < 0.1)
            {
                numStandDistance.Value = 0.1;
                prop.StandDistance = 0.1;
            }

            // Stores values within range; with stands on the ends, nothing is stored here.
            if (prop.StandOnTheEnds == false && numStandDistance.Value <= 1.02 && numStandDistance.Value >= 0.1)
            {
                prop.StandDistance = numStandDistance.Value;
            } 
            // Copies all controls into the data; if this handler fires while UpdateDialogData is
            // running, this call returns Error_AlreadyUpdating and writes nothing.
            UpdateDialogData(true);
        }

        private void UpdateEndStructure()
        {
        }
        #endregion
        public GenericFlatOpposedPropertiesPage()
        {
            // Builds the designer controls; the fill methods replace several combo lists later,
            // during page initialisation.
            InitializeComponent();
        }

        #region Dispose


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
		{
			// Disposes the designer component container only on explicit disposal, then lets the
			// base class release its own resources.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#region Code defined by Visual Studio Designer.
		#pragma warning disable 1591

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GenericFlatOpposedPropertiesPage));
            this.lblPeakPower = new System.Windows.Forms.Label();
            this.cboFile = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.lblFile = new System.Windows.Forms.Label();
            this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
            this.numPeakPower = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDepth = new System.Windows.Forms.Label();
            this.edtDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.grpElement = new System.Windows.Forms.GroupBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.numRidgeDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblModuleRidge = new System.Windows.Forms.Label();
            this.cboModuleSlope = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.numDistanceBetween = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbDistanceBetween = new System.Windows.Forms.Label();
            this.cboMounting = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lbStand = new System.Windows.Forms.Label();
            this.cboStand = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
            this.lblProfileH = new System.Windows.Forms.Label();
            this.cboProfileH = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
            this.boxStand = new System.Windows.Forms.GroupBox();
            this.cBStandBetweenModul = new System.Windows.Forms.CheckBox();
            this.numStandDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbStandDistance = new System.Windows.Forms.Label();
            this.boxProfil = new System.Windows.Forms.GroupBox();
            this.numFieldX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbFieldX = new System.Windows.Forms.Label();
            this.numFieldY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label3 = new System.Windows.Forms.Label();
            this.boxFieldSize = new System.Windows.Forms.GroupBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.cbShaddowDistAuto = new System.Windows.Forms.CheckBox();
            this.numProjHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbProjHeight = new System.Windows.Forms.Label();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.chkOt = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cboEndClamps = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
            this.lblClamps = new System.Windows.Forms.Label();
            this.cboMidClamps = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
            this.edtSolarPlantName = new System.Windows.Forms.TextBox();
            this.lblPlantName = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).BeginInit();
            this.grpElement.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRidgeDistance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceBetween)).BeginInit();
            this.boxStand.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numStandDistance)).BeginInit();
            this.boxProfil.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldY)).BeginInit();
            this.boxFieldSize.SuspendLayout();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numProjHeight)).BeginInit();
            this.groupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // lblPeakPower
            // 
            resources.ApplyResources(this.lblPeakPower, "lblPeakPower");
            this.lblPeakPower.Name = "lblPeakPower";
            // 
            // cboFile
            // 
            this.cboFile.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.ProductsAsm;
            this.cboFile.DisplayFilter = null;
            resources.ApplyResources(this.cboFile, "catalogFileSelector");
            this.cboFile.Name = "catalogFileSelector";
            this.cboFile.SplitButton = false;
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
            // numPeakPower
            // 
            this.numPeakPower.BackColor = System.Drawing.Color.Transparent;
            this.numPeakPower.LabelWidth = 40;
            resources.ApplyResources(this.numPeakPower, "numPeakPower");
            this.numPeakPower.MaxValue = 10000;
            this.numPeakPower.Name = "numPeakPower";
            this.numPeakPower.ValueType = Torvolio.CyGUI.Controls.NumericValueType.PowerShort;
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.Name = "lblDepth";
            // 
            // edtDepth
            // 
            this.edtDepth.BackColor = System.Drawing.Color.Transparent;
            this.edtDepth.Editable = false;
            this.edtDepth.LabelWidth = 40;
            resources.ApplyResources(this.edtDepth, "edtDepth");
            this.edtDepth.Name = "edtDepth";
            this.edtDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // edtHeight
            // 
            this.edtHeight.BackColor = System.Drawing.Color.Transparent;
            this.edtHeight.Editable = false;
            this.edtHeight.LabelWidth = 40;
            resources.ApplyResources(this.edtHeight, "edtHeight");
            this.edtHeight.Name = "edtHeight";
            this.edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // edtWidth
            // 
            this.edtWidth.BackColor = System.Drawing.Color.Transparent;
            this.edtWidth.Editable = false;
            this.edtWidth.LabelWidth = 40;
            resources.ApplyResources(this.edtWidth, "edtWidth");
            this.edtWidth.Name = "edtWidth";
            this.edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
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
            this.grpElement.Controls.Add(this.lblDepth);
            this.grpElement.Controls.Add(this.lblPeakPower);
            this.grpElement.Controls.Add(this.edtDepth);
            this.grpElement.Controls.Add(this.numPeakPower);
            this.grpElement.Controls.Add(this.edtHeight);
            this.grpElement.Controls.Add(this.cboFile);
            this.grpElement.Controls.Add(this.edtWidth);
            this.grpElement.Controls.Add(this.lblFile);
            this.grpElement.Controls.Add(this.lblHeight);
            this.grpElement.Controls.Add(this.btnPDF);
            this.grpElement.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.grpElement, "grpElement");
            this.grpElement.Name = "grpElement";
            this.grpElement.TabStop = false;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.numRidgeDistance);
            this.groupBox1.Controls.Add(this.lblModuleRidge);
            this.groupBox1.Controls.Add(this.cboModuleSlope);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.numDistanceBetween);
            this.groupBox1.Controls.Add(this.lbDistanceBetween);
            this.groupBox1.Controls.Add(this.cboMounting);
            this.groupBox1.Controls.Add(this.label1);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // numRidgeDistance
            // 
            this.numRidgeDistance.BackColor = System.Drawing.Color.Transparent;
            this.numRidgeDistance.LabelWidth = 24;
            resources.ApplyResources(this.numRidgeDistance, "numRidgeDistance");
            this.numRidgeDistance.Name = "numRidgeDistance";
            this.numRidgeDistance.Value = 0D;
            this.numRidgeDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblModuleRidge
            // 
            resources.ApplyResources(this.lblModuleRidge, "lblModuleRidge");
            this.lblModuleRidge.Name = "lblModuleRidge";
            // 
            // cboModuleSlope
            // 
            this.cboModuleSlope.FormattingEnabled = true;
            this.cboModuleSlope.Items.AddRange(new object[] {
            resources.GetString("cboModuleSlope.Items"),
            resources.GetString("cboModuleSlope.Items1"),
            resources.GetString("cboModuleSlope.Items2"),
            resources.GetString("cboModuleSlope.Items3")});
            resources.ApplyResources(this.cboModuleSlope, "cboModuleSlope");
            this.cboModuleSlope.Name = "cboModuleSlope";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // numDistanceBetween
            // 
            this.numDistanceBetween.BackColor = System.Drawing.Color.Transparent;
            this.numDistanceBetween.Editable = false;
            this.numDistanceBetween.LabelWidth = 24;
            resources.ApplyResources(this.numDistanceBetween, "numDistanceBetween");
            this.numDistanceBetween.Name = "numDistanceBetween";
            this.numDistanceBetween.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lbDistanceBetween
            // 
            resources.ApplyResources(this.lbDistanceBetween, "lbDistanceBetween");
            this.lbDistanceBetween.Name = "lbDistanceBetween";
            // 
            // cboMounting
            // 
            this.cboMounting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboMounting.FormattingEnabled = true;
            this.cboMounting.Items.AddRange(new object[] {
            resources.GetString("cboMounting.Items"),
            resources.GetString("cboMounting.Items1")});
            resources.ApplyResources(this.cboMounting, "cboMounting");
            this.cboMounting.Name = "cboMounting";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // lbStand
            // 
            resources.ApplyResources(this.lbStand, "lbStand");
            this.lbStand.Name = "lbStand";
            // 
            // cboStand
            // 
            this.cboStand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboStand.FormattingEnabled = true;
            this.cboStand.Items.AddRange(new object[] {
            resources.GetString("cboStand.Items"),
            resources.GetString("cboStand.Items1"),
            resources.GetString("cboStand.Items2")});
            resources.ApplyResources(this.cboStand, "cboStand");
            this.cboStand.Name = "cboStand";
            // 
            // lblProfileH
            // 
            resources.ApplyResources(this.lblProfileH, "lblProfileH");
            this.lblProfileH.Name = "lblProfileH";
            // 
            // cboProfileH
            // 
            this.cboProfileH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboProfileH.FormattingEnabled = true;
            this.cboProfileH.Items.AddRange(new object[] {
            resources.GetString("cboProfileH.Items"),
            resources.GetString("cboProfileH.Items1")});
            resources.ApplyResources(this.cboProfileH, "cboProfileH");
            this.cboProfileH.Name = "cboProfileH";
            // 
            // boxStand
            // 
            this.boxStand.Controls.Add(this.cBStandBetweenModul);
            this.boxStand.Controls.Add(this.numStandDistance);
            this.boxStand.Controls.Add(this.lbStandDistance);
            this.boxStand.Controls.Add(this.lbStand);
            this.boxStand.Controls.Add(this.cboStand);
            resources.ApplyResources(this.boxStand, "boxStand");
            this.boxStand.Name = "boxStand";
            this.boxStand.TabStop = false;
            // 
            // cBStandBetweenModul
            // 
            resources.ApplyResources(this.cBStandBetweenModul, "cBStandBetweenModul");
            this.cBStandBetweenModul.Name = "cBStandBetweenModul";
            this.cBStandBetweenModul.UseVisualStyleBackColor = true;
            // 
            // numStandDistance
            // 
            this.numStandDistance.BackColor = System.Drawing.Color.Transparent;
            this.numStandDistance.LabelWidth = 24;
            resources.ApplyResources(this.numStandDistance, "numStandDistance");
            this.numStandDistance.Name = "numStandDistance";
            this.numStandDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStandDistance.ValueChanged += new System.EventHandler(this.numStandDistance_ValueChanged);
            // 
            // lbStandDistance
            // 
            resources.ApplyResources(this.lbStandDistance, "lbStandDistance");
            this.lbStandDistance.Name = "lbStandDistance";
            // 
            // boxProfil
            // 
            this.boxProfil.Controls.Add(this.lblProfileH);
            this.boxProfil.Controls.Add(this.cboProfileH);
            resources.ApplyResources(this.boxProfil, "boxProfil");
            this.boxProfil.Name = "boxProfil";
            this.boxProfil.TabStop = false;
            // 
            // numFieldX
            // 
            this.numFieldX.BackColor = System.Drawing.Color.Transparent;
            this.numFieldX.Editable = false;
            this.numFieldX.LabelWidth = 24;
            resources.ApplyResources(this.numFieldX, "numFieldX");
            this.numFieldX.Name = "numFieldX";
            this.numFieldX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lbFieldX
            // 
            resources.ApplyResources(this.lbFieldX, "lbFieldX");
            this.lbFieldX.Name = "lbFieldX";
            // 
            // numFieldY
            // 
            this.numFieldY.BackColor = System.Drawing.Color.Transparent;
            this.numFieldY.Editable = false;
            this.numFieldY.LabelWidth = 24;
            resources.ApplyResources(this.numFieldY, "numFieldY");
            this.numFieldY.Name = "numFieldY";
            this.numFieldY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // boxFieldSize
            // 
            this.boxFieldSize.Controls.Add(this.numFieldY);
            this.boxFieldSize.Controls.Add(this.numFieldX);
            this.boxFieldSize.Controls.Add(this.label3);
            this.boxFieldSize.Controls.Add(this.lbFieldX);
            resources.ApplyResources(this.boxFieldSize, "boxFieldSize");
            this.boxFieldSize.Name = "boxFieldSize";
            this.boxFieldSize.TabStop = false;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.cbShaddowDistAuto);
            this.groupBox2.Controls.Add(this.numProjHeight);
            this.groupBox2.Controls.Add(this.lbProjHeight);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // cbShaddowDistAuto
            // 
            resources.ApplyResources(this.cbShaddowDistAuto, "cbShaddowDistAuto");
            this.cbShaddowDistAuto.Name = "cbShaddowDistAuto";
            this.cbShaddowDistAuto.UseVisualStyleBackColor = true;
            // 
            // numProjHeight
            // 
            this.numProjHeight.BackColor = System.Drawing.Color.Transparent;
            this.numProjHeight.Editable = false;
            this.numProjHeight.LabelWidth = 24;
            resources.ApplyResources(this.numProjHeight, "numProjHeight");
            this.numProjHeight.Name = "numProjHeight";
            this.numProjHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lbProjHeight
            // 
            resources.ApplyResources(this.lbProjHeight, "lbProjHeight");
            this.lbProjHeight.Name = "lbProjHeight";
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.chkOt);
            this.groupBox3.Controls.Add(this.label2);
            this.groupBox3.Controls.Add(this.cboEndClamps);
            this.groupBox3.Controls.Add(this.lblClamps);
            this.groupBox3.Controls.Add(this.cboMidClamps);
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // chkOt
            // 
            resources.ApplyResources(this.chkOt, "chkOt");
            this.chkOt.Name = "chkOt";
            this.chkOt.UseVisualStyleBackColor = true;
            this.chkOt.CheckedChanged += new System.EventHandler(this.cmb_TextChanged);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // cboEndClamps
            // 
            this.cboEndClamps.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEndClamps.FormattingEnabled = true;
            resources.ApplyResources(this.cboEndClamps, "cboEndClamps");
            this.cboEndClamps.Name = "cboEndClamps";
            this.cboEndClamps.SelectedIndexChanged += new System.EventHandler(this.numericEditor_ValueChanged);
            // 
            // lblClamps
            // 
            resources.ApplyResources(this.lblClamps, "lblClamps");
            this.lblClamps.Name = "lblClamps";
            // 
            // cboMidClamps
            // 
            this.cboMidClamps.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboMidClamps.FormattingEnabled = true;
            resources.ApplyResources(this.cboMidClamps, "cboMidClamps");
            this.cboMidClamps.Name = "cboMidClamps";
            // 
            // edtSolarPlantName
            // 
            resources.ApplyResources(this.edtSolarPlantName, "edtSolarPlantName");
            this.edtSolarPlantName.Name = "edtSolarPlantName";
            // 
            // lblPlantName
            // 
            resources.ApplyResources(this.lblPlantName, "label4");
            this.lblPlantName.Name = "label4";
            // 
            // GenericFlatOpposedPropertiesPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.edtSolarPlantName);
            this.Controls.Add(this.lblPlantName);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.boxFieldSize);
            this.Controls.Add(this.boxProfil);
            this.Controls.Add(this.boxStand);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.grpElement);
            this.Name = "GenericFlatOpposedPropertiesPage";
            ((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).EndInit();
            this.grpElement.ResumeLayout(false);
            this.grpElement.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRidgeDistance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceBetween)).EndInit();
            this.boxStand.ResumeLayout(false);
            this.boxStand.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numStandDistance)).EndInit();
            this.boxProfil.ResumeLayout(false);
            this.boxProfil.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldY)).EndInit();
            this.boxFieldSize.ResumeLayout(false);
            this.boxFieldSize.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numProjHeight)).EndInit();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#pragma warning restore 1591
		#endregion
    }
}
