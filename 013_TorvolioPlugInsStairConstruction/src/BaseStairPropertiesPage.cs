/*
 * A WinForms property page lets the user edit a stair's size, levels, going, step count and view
 * type, and keeps the editors and the stair data in step. UpdateDialogData copies in both
 * directions: it fills the editors from a computed copy of the data, or writes the freely editable
 * values back. Each edit handler builds a stair model from a clone of Data, changes it through the
 * model and copies the result into Data only on success. The handler then refills every editor
 * from Data and tells the host the page changed. While the page is being filled, the shared
 * updatingDialogData flag makes the handlers return early, so writing an editor does not start
 * another rebuild.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;

using Infragistics.Win.Misc;

namespace Torvolio.PlugIns.StairConstruction
{
    /// <summary>
    /// Bevor eine Einstellung übernommen wird müssen alle Werte überprüft werden.
    /// Erst wenn alles stimmt bekommt die StairData den neuen Wert.
    /// </summary>
    public class BaseStairPropertiesPage : CyUserDialogPage
    {
        public enum EditedVal
        {
            StairHeight,
            StairLength,
            StairWidth,
            StairSteps,
            Going,
            LevelStart,
            LevelEnd,
        }

        /// <summary>
        /// True after the height editor changes and false after either level editor changes;
        /// ActionChangeHeight reads it to decide whether the typed height or the typed upper level
        /// is kept.
        /// </summary>
        bool EditedBottom = false;

        #region UI

        private UltraGroupBox grpCommon;
        private Label lblStairSteps;
        private NumericEditor numStairSteps;
        private Label lblRiseToRunRatio;
        private NumericEditor numRiseToRunRatio;
        private Label lblGoing;
        private NumericEditor numGoing;
        private NumericEditor numStepHeight;
        private NumericEditor numStepCount;
        private Label lblStepHeight;
        private Label lblStepCount;
        private UltraGroupBox ultraGroupBox1;
        private NumericEditor numStairHeight;
        private NumericEditor numStairWidth;
        private NumericEditor numStairLength;
        private Label lblStairHeight;
        private Label lblStairLength;
        private Label lblStairWidth;
        private Button buttonOptimize;
        private UltraGroupBox ultraGroupBox2;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkNiveau;
        private NumericEditor numLevelEnd;
        private Label lblLevelEnd;
        private Label lblLevelStart;
        private NumericEditor numLevelStart;
        private ImageComboBox cboReplacementViewType;
        private System.Windows.Forms.Label lblReplacementType;
        private System.ComponentModel.IContainer components;  // Dem Container die Objekte eines Formulars zuweisen, um sie zu verwalten

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseStairPropertiesPage"/> class
        /// </summary>
        public BaseStairPropertiesPage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // Only the designer container is released here; the controls added to Controls are
            // disposed by the base class chain.
            if (disposing)
            {
                if (components != null) components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        #region CyUserControlPageScaleImage Members

        /// <summary>
        /// Updates the dialog data with the values from the @if(dialog page is active ) dialog or vice versa.
        /// </summary>
        /// <param name="updateDialogData">if true updates the dialogs data with the values of the control.
        /// If false updates the control´s elements with the values of the dialogs data</param>
        /// <returns>
        /// Returns a <see cref="Torvolio.CyGUI.Base.UpdateDialogDataResult"/>.
        /// <list type="table">
        /// <listheader>
        /// <term>Return values</term>
        ///  <description>Description</description>
        /// </listheader>
        ///  <item>
        ///   <term><see cref="Torvolio.CyGUI.Base.UpdateDialogDataResult.Error"/></term> 
        ///   <description>If updating could not be performed.</description>
        /// </item> 
        ///  <item>
        ///   <term><see cref="Torvolio.CyGUI.Base.UpdateDialogDataResult.Collected"/></term> 
        ///   <description>If control´s elements are updated.</description>
        /// </item>
        ///  <item>
        ///   <term><see cref="Torvolio.CyGUI.Base.UpdateDialogDataResult.Disseminated"/></term> 
        ///   <description>If the dialogs data has been updated.</description>
        /// </item>
        /// </list>
        /// </returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Hier das Problem, dass beim Erzeugen der Mainbuilder, das update in die Elementdaten erfolgt ist.
            // und die steht mehrfach im Stack. Hier eine Flag mit der genau das verhindert wird.
            if (updatingDialogData)
                return UpdateDialogDataResult.NotUpdated;

            // A page whose data is not a BaseStairProperties cannot be filled or read back, so it
            // reports Error in both directions.
            BaseStairProperties aStair = Data as BaseStairProperties;
            if (aStair == null)
                return UpdateDialogDataResult.Error;

            // The combo is filled before any fill, so that setting ReplacementViewType below has
            // items to select.
            InitReplacementViewTypes(aStair);

            // The model works on a clone, so Compute and the counts it yields never change Data. A
            // null model ends both directions with Error.
            StaircaseBase aStaircase = BaseStair.NewStairModel((BaseStairProperties)aStair.Clone());  // Die Treppenunterklasse auf jedem Fall erstellen
            if (aStaircase == null)
                return UpdateDialogDataResult.Error;

            // Setting the flag before the editors are written makes each ValueChanged handler
            // return early instead of rebuilding the stair.
            updatingDialogData = true;
            try
            {
                if (!(updateDialogData))
                {
                    // Beim setzen der Elementdaten darf der StairBuilder noch nicht berechnet sein, weil sonst beim Treppenhersteller
                    // zuerst der Builder neu erstellt wird und dann nochmal erstellt wird wegen der veraenderten Elementdaten.
                    if (!(aStaircase.Compute()))
                        return UpdateDialogDataResult.Error;

                    chkNiveau.Checked = aStair.LevelChangeable;
                    // The height is shown as LevelEnd minus LevelStart, so start 0.2 and end 3.0
                    // show 2.8.
                    numStairHeight.Value = aStair.LevelEnd - aStair.LevelStart;
                    numStairWidth.Value = aStair.StairWidth;
                    numStairLength.Value = aStair.StairLength;

                    numGoing.Value = aStair.Going;
                    // The step count comes from the computed model's goings, while numStairSteps
                    // shows the stored StairSteps value.
                    numStepCount.Value = aStaircase.GetCntGoings();
                    numStairSteps.Value = aStair.StairSteps;
                    numStepHeight.Value = aStair.StepHeight;
                    numRiseToRunRatio.Value = aStair.GetRiseToRunRatio();
                    numLevelStart.Value = aStair.LevelStart;
                    numLevelEnd.Value = aStair.LevelEnd;
                    ReplacementViewType = aStair.ReplacementViewType;

                    UpdateGui();
                    return UpdateDialogDataResult.Collected;
                }
                else
                {
                    // Only these values are written back. Height, upper level and step count reach
                    // Data through the Action methods, which run while the user edits.
                    aStair.LevelChangeable = chkNiveau.Checked;
                    aStair.StairWidth = numStairWidth.Value;
                    aStair.StairLength = numStairLength.Value;
                    aStair.Going = numGoing.Value;
                    aStair.LevelStart = numLevelStart.Value;
                    aStair.ReplacementViewType = ReplacementViewType;
                    UpdateGui();
                    return UpdateDialogDataResult.Disseminated;
                }
            }
            finally
            {
                // The finally block also clears the flag after the early Error return when Compute
                // fails, so later edits are not ignored.
                updatingDialogData = false;
            }
        }

        #endregion

        private eReplacementViewType ReplacementViewType
        {
            // The combo index is cast straight to the enum, so the order of the items added in
            // InitReplacementViewTypes sets which view type each entry stands for.
            get { return (eReplacementViewType)cboReplacementViewType.SelectedIndex; }
            set { cboReplacementViewType.SelectedIndex = (int)value; }
        }

        #region Calculate function for changing the values of the gui

        /// <summary>
        /// Will change StairLenght
        /// </summary>
        /// <param name="NewLength"></param>
        /// <returns>true when Lenght could be changed</returns>
        private bool ActionChangeLenght(double NewLength)
        {
            // The argument is a difference from the current length, not the new length. A result
            // of false, including a cancelled dialog or a change of 0.0001 or less, makes the
            // caller show the build error.
            BaseStairProperties aData = Data as BaseStairProperties;

            if (aData == null)
                return false;

            // Neue Stair erstellen
            if (Math.Abs(NewLength) > 0.0001)
            {

                // The using statement governs the following if, so the option dialog is disposed
                // once the change is made or refused.
                using (StairLenChangeDlg optDialog = new StairLenChangeDlg())
                if (optDialog.ShowDialog() == DialogResult.OK)
                {
                    // The checked option tells the model how to absorb the length change. It is
                    // passed on as it stands.
                    int iCheckIndex = optDialog.opt.CheckedIndex;

                    StaircaseBase aStaircase = BaseStair.NewStairModel(aData.Clone() as BaseStairProperties);
                    if (aStaircase == null)
                        return false;

                    bool aRes = false;

                    aRes = aStaircase.ChangeStairLenght(NewLength, iCheckIndex);

                    if (aRes)
                    {
                        // Data is overwritten only when the model accepts the change. A refused
                        // change leaves Data as it was before the edit.
                        aData.CopyValuesFrom(aStaircase.mProps);

                        return true;
                    }

                }
            }

            return false;
        }

        /// <summary>
        /// Will change StairHeight
        /// will set stairsteps anew, so user must create within UI
        /// </summary>
        /// <returns>True if that was succesfull</returns>
        private bool ActionChangeHeight()
        {
            // The new height is not read from Data. It comes from the height and level editors,
            // and EditedBottom selects which pair is used.
            BaseStairProperties aData = Data as BaseStairProperties;

            if (aData == null)
                return false;

            StaircaseBase aStaircase = BaseStair.NewStairModel(aData.Clone() as BaseStairProperties);
            if (aStaircase == null)
                return false;

            // Clearing StairSteps lets the model choose the step count for the new height.
            aStaircase.mProps.StairSteps = 0;

            if (EditedBottom)
            {
                //oberes level bleibt indem die Treppe anders rum angelegt wird und das viewpoint angepasst wird
                aStaircase.mProps.StairHeight = numStairHeight.Value;
                // The lower level stays fixed and the upper level moves: start 0.2 with height 2.8
                // gives LevelEnd 3.0.
                aStaircase.mProps.LevelEnd = numStairHeight.Value + numLevelStart.Value;
            }
            else //oberes level
            {
                //minimal ändern die Höhe und setzen die Unterkante nach unten
                aStaircase.mProps.StairHeight = numLevelEnd.Value - numLevelStart.Value;
                // The upper level stays as typed and the height follows it: end 3.0 with start 0.5
                // gives height 2.5.
                aStaircase.mProps.LevelEnd = numLevelEnd.Value;
            }


            // A zero length change with the fixed option 1 rebuilds the stair at its current
            // length for the new height, and no option dialog is shown.
            bool aRes = aStaircase.ChangeStairLenght(0, 1);
            if (aRes)
            {
                aData.CopyValuesFrom(aStaircase.mProps);

                return true;
            }

            return false;
        }

        /// <summary>
        /// Will change the Going of the stair
        /// </summary>
        /// <returns>True if the resulting stair if valid.</returns>
        private bool ActionChangeGoing()
        {
            BaseStairProperties aData = Data as BaseStairProperties;
            if (aData == null)
                return false;

            StaircaseBase aStaircase = BaseStair.NewStairModel(aData.Clone() as BaseStairProperties);
            if (aStaircase == null)
                return false;

            // The value handed to ChangeGoing is the going currently in the editor, not its
            // difference from Data.Going.
            double diff = numGoing.Value;

            if (Math.Abs(diff) > 0.0001)
            {
                using (StairLenChangeDlg optDialog = new StairLenChangeDlg())
                if (optDialog.ShowDialog() == DialogResult.OK)
                {
                    int iCheckIndex = optDialog.opt.CheckedIndex;
                    // The model applies the going using the option the user checked. A failed or
                    // cancelled change is dropped without a message.
                    bool aRes = aStaircase.ChangeGoing(diff, iCheckIndex);

                    if (aRes)
                    {
                        aData.CopyValuesFrom(aStaircase.mProps);

                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Will change define cnt of stairsteps.
        /// </summary>
        /// <param name="NewStairSteps"></param>
        /// <returns>True if new Stair could be build.</returns>
        private bool ActionChangeStairSteps(int NewStairSteps)
        {
            BaseStairProperties aData = Data as BaseStairProperties;
            if (aData == null)
                return false;

            StaircaseBase aStaircase = BaseStair.NewStairModel(aData.Clone() as BaseStairProperties);
            if (aStaircase == null)
                return false;

            // Compute runs only when no flights exist yet, so the goings count read below comes
            // from a built model.
            if (aStaircase.Flights == null)
                if (!aStaircase.Compute())
                    return false;

            // Only spindle and quarter stairs ask the user how to place added or removed steps.
            // All other types pass -1 without showing a dialog.
            if (aData.StairType == eStairType.Spindle || aData.StairType == eStairType.Quarter)
            {

                using (StairLenChangeDlg optDialog = new StairLenChangeDlg())
                if (optDialog.ShowDialog() == DialogResult.OK)
                {
                    int iCheckIndex = optDialog.opt.CheckedIndex;
                    int aCurrCount = aStaircase.GetCntGoings();
                    // The model is given a difference: 14 current goings and a new value of 16
                    // pass +2, and a new value of 12 passes -2.
                    int aDifCount = NewStairSteps - aCurrCount;

                    bool aRes = aStaircase.ChangeCntSteps(aDifCount, iCheckIndex);

                    if (aRes)
                    {
                        aData.CopyValuesFrom(aStaircase.mProps);

                        return true;
                    }
                }


            }
            else
            {
                int iCheckIndex = -1;
                int aCurrCount = aStaircase.GetCntGoings();
                int aDifCount = NewStairSteps - aCurrCount;

                bool aRes = aStaircase.ChangeCntSteps(aDifCount, iCheckIndex);

                if (aRes)
                {
                    aData.CopyValuesFrom(aStaircase.mProps);

                    return true;
                }

            }

            return false;
        }

        /// <summary>
        /// The derived editors are recomputed from the level, length and step-count editors. The
        /// example values are end 3.0, start 0.2, length 4.2 and 14 steps.
        /// </summary>
        private void RecalcLastValues()
        {
            //oberes und unteres level neu wenn LevelEnd geaendert wird
            double dStairHeight = numStairHeight.Value;
            // With these values the height becomes 3.0 - 0.2 = 2.8.
            double dLevelStart = numLevelStart.Value;
            // This runs from the LevelStart handler only when the page is not being filled.
            numStairHeight.Value = numLevelEnd.Value - dLevelStart;

            //Going neu wegen den Steps
            double dStepCount = numStepCount.Value;
            // 4.2 / 14 gives a going of 0.3. A step count of 0 gives an infinite going, because
            // double division does not throw.
            double dNewGoing = numStairLength.Value / numStepCount.Value;
            numGoing.Value = dNewGoing;

            //StepHeight neu
            double dStepHeight = numStairHeight.Value / (dStepCount + 1);
            // The rise is divided by steps + 1, so 2.8 / 15 gives about 0.1867.
            numStepHeight.Value = dStepHeight;

            //RiseToRunRatio neu
            double dRiseToRunRatio = 2 * dStepHeight + dNewGoing; //Schrittmass <- Formel währe eigentlich 63 bis 64cm... Blondel65 bei begehbaren Flächen vorgegeben!
            // 2 × 0.1867 + 0.3 gives a step measure of about 0.673.
            numRiseToRunRatio.Value = dRiseToRunRatio;

        }

        #endregion

        #region GUI methods

        /// <summary>
        /// Will only fill once the Combobox for ReplacemetViewType
        /// </summary>
        private void InitReplacementViewTypes(BaseStairProperties aData)
        {
            // UpdateDialogData calls this on every fill, so the empty-list check makes sure the
            // four items are added only once.
            if (aData != null && cboReplacementViewType != null && cboReplacementViewType.Items.Count <= 0)
            {
                // All items carry the same tag. Only their position identifies the view type.
                ImageComboBoxItem lDefaultItem = new ImageComboBoxItem(ResourceHelper.GetString("strViewDefault"), ResourceHelper.LoadBitmap("imgViewDefault"), "tag");
                ImageComboBoxItem lHalfHalfItem = new ImageComboBoxItem(ResourceHelper.GetString("strViewHalfHalf"), ResourceHelper.LoadBitmap("imgViewHalfHalf"), "tag");
                ImageComboBoxItem lOnlyHalfItem = new ImageComboBoxItem(ResourceHelper.GetString("strViewOnlyHalf"), ResourceHelper.LoadBitmap("imgViewOnlyHalf"), "tag");
                ImageComboBoxItem lPartingLineItem = new ImageComboBoxItem(ResourceHelper.GetString("strViewWithPartingLine"), ResourceHelper.LoadBitmap("imgViewWithPartingLine"), "tag");

                cboReplacementViewType.Items.Add(lDefaultItem);
                cboReplacementViewType.Items.Add(lHalfHalfItem);
                cboReplacementViewType.Items.Add(lOnlyHalfItem);
                cboReplacementViewType.Items.Add(lPartingLineItem);
            }
        }

        private void UpdateGui()
        {
            // When chkNiveau is checked, the height and upper-level editors are locked, so only
            // the lower level can move the stair vertically.
            lblStairHeight.Enabled = !chkNiveau.Checked;
            numStairHeight.Enabled = !chkNiveau.Checked;
            lblLevelEnd.Enabled = !chkNiveau.Checked;
            numLevelEnd.Enabled = !chkNiveau.Checked;
        }

        static void ShowBuildError()
        {
            // Every failed length or height rebuild shows this same stop message.
            MessageBox.Show(ResourceHelper.GetString("strErrStairLenTxt"), ResourceHelper.GetString("strErrStairLenCap"), MessageBoxButtons.OK, MessageBoxIcon.Stop);
        }
        #endregion

        #region Gui EventHandlers

        //chkNiveau.Checked => aStair.LevelChangeable

        /// <summary>
        /// Vorerst für StairHeight
        /// </summary>
        private void numStairHeight_ValueChanged(object sender, EventArgs e)
        {
            // The flag is set before the fill check, so it changes even during a fill. The fill
            // writes the level editors after the height editor, so a fill that raises their change
            // events leaves the flag false.
            EditedBottom = true;

            if (updatingDialogData)
                return;

            if (!(Data is BaseStairProperties))
                return;

            // A failed rebuild leaves Data unchanged, and the refill below puts the editors back
            // to the stored values.
            if(!ActionChangeHeight())
                ShowBuildError();

            // Editors are refilled from Data after success and after failure alike, then the host
            // is told the page changed.
            UpdateDialogData(false);
            OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// Vorerst für StairWidth
        /// </summary>
        private void numStairWidth_ValueChanged(object sender, EventArgs e)
        {
            // Width needs no rebuild here. It reaches Data only when UpdateDialogData(true) runs.
            OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// numStairLength
        /// </summary>
        private void numStairLength_ValueChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;

            BaseStairProperties aStair = Data as BaseStairProperties;
            if (aStair != null)
            {
                double NewLen = numStairLength.Value;
                double OrgLen = aStair.StairLength;

                // The model takes a difference: a stored length of 3.0 with 3.5 typed passes 0.5.
                double diff = NewLen - OrgLen;

                // An unchanged length or a cancelled dialog also returns false and shows the build
                // error.
                if (!ActionChangeLenght(diff))
                    ShowBuildError();

                UpdateDialogData(false);
                OnDialogPageChanged(this, null);
            }
        }

        /// <summary>
        /// //numGoing
        /// </summary>
        private void numGoing_ValueChanged(object sender, EventArgs e)
        {
            if (!(Data is BaseStairProperties))
                return;

            if (updatingDialogData)
                return;

            // The editors are refilled only after success. A refused going stays in the editor
            // until the next fill.
            if (ActionChangeGoing())
            {
                UpdateDialogData(false);
                OnDialogPageChanged(this, null);
            }
        }

        /// <summary>
        /// numStepCount <=> GoingChange
        /// </summary>
        private void numStepCount_ValueChanged(object sender, EventArgs e)
        {
            if (!(Data is BaseStairProperties))
                return;

            if (updatingDialogData)
                return;

            // The cast truncates any fraction in the editor value before the new step count is
            // applied.
            if (ActionChangeStairSteps((int)numStepCount.Value))
            {
                UpdateDialogData(false);
                OnDialogPageChanged(this, null);
            }

        }

        /// <summary>
        /// numLevelStart
        /// </summary>
        private void numLevelStart_ValueChanged(object sender, EventArgs e)
        {
            // The derived values are recalculated only for edits, not when the control is filled
            // from the data.
            if (!updatingDialogData)
                RecalcLastValues();

            // The flag is reset after RecalcLastValues, so a height change event raised there does
            // not leave it true.
            EditedBottom = false;

            if (updatingDialogData)
                return;

            BaseStairProperties aStair = Data as BaseStairProperties;
            if (aStair == null)
                return;

            // The new lower level is written to Data first, so the clone in ActionChangeHeight
            // starts from it.
            aStair.LevelStart = numLevelStart.Value;

            // With EditedBottom false, the upper level is kept and the height becomes LevelEnd
            // minus the new LevelStart.
            if (!ActionChangeHeight())
                ShowBuildError();

            UpdateDialogData(false);
            OnDialogPageChanged(this, null);

        }

        /// <summary>
        /// numLevelEnd
        /// </summary>
        private void numLevelEnd_ValueChanged(object sender, EventArgs e)
        {
            // Clearing the flag makes ActionChangeHeight keep the typed upper level and derive the
            // height from it.
            EditedBottom = false;

            if (updatingDialogData)
                return;

            if (!(Data is BaseStairProperties))
                return;

            if (!ActionChangeHeight())
                ShowBuildError();

            UpdateDialogData(false);
            OnDialogPageChanged(this, null);
        }
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// The numeric editors get their ranges here: lengths and widths run from 0.01 to 99,
        /// levels from -99 to 5000, and the going from 0.01 to 10. The step height, rise-to-run and
        /// stair-steps editors are read-only and have no handlers. chkNiveau has no change handler,
        /// so its state reaches Data only through UpdateDialogData(true).
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseStairPropertiesPage));
            this.numStairLength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numStairWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numStairHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStairHeight = new System.Windows.Forms.Label();
            this.lblStairLength = new System.Windows.Forms.Label();
            this.lblStairWidth = new System.Windows.Forms.Label();
            this.buttonOptimize = new System.Windows.Forms.Button();
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblStairSteps = new System.Windows.Forms.Label();
            this.numStairSteps = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRiseToRunRatio = new System.Windows.Forms.Label();
            this.numRiseToRunRatio = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblGoing = new System.Windows.Forms.Label();
            this.numGoing = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numStepHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numStepCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblStepHeight = new System.Windows.Forms.Label();
            this.lblStepCount = new System.Windows.Forms.Label();
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraGroupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkNiveau = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.numLevelEnd = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblLevelEnd = new System.Windows.Forms.Label();
            this.lblLevelStart = new System.Windows.Forms.Label();
            this.numLevelStart = new Torvolio.CyGUI.Controls.NumericEditor();
            this.cboReplacementViewType = new Torvolio.CyGUI.Controls.ImageComboBox();
            this.lblReplacementType = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.numStairLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
            this.grpCommon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numStairSteps)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRiseToRunRatio)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numGoing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStepHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStepCount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox2)).BeginInit();
            this.ultraGroupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLevelEnd)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLevelStart)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // numStairLength
            // 
            this.numStairLength.BackColor = System.Drawing.Color.Transparent;
            this.numStairLength.DecimalPlaces = -4;
            resources.ApplyResources(this.numStairLength, "numStairLength");
            this.numStairLength.MaxValue = 99D;
            this.numStairLength.MinValue = 0.01D;
            this.numStairLength.Name = "numStairLength";
            this.numStairLength.Value = 1D;
            this.numStairLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairLength.ValueChanged += new System.EventHandler(this.numStairLength_ValueChanged);
            // 
            // numStairWidth
            // 
            this.numStairWidth.BackColor = System.Drawing.Color.Transparent;
            this.numStairWidth.DecimalPlaces = -4;
            resources.ApplyResources(this.numStairWidth, "numStairWidth");
            this.numStairWidth.MaxValue = 99D;
            this.numStairWidth.MinValue = 0.01D;
            this.numStairWidth.Name = "numStairWidth";
            this.numStairWidth.Value = 1D;
            this.numStairWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairWidth.ValueChanged += new System.EventHandler(this.numStairWidth_ValueChanged);
            // 
            // numStairHeight
            // 
            this.numStairHeight.BackColor = System.Drawing.Color.Transparent;
            this.numStairHeight.DecimalPlaces = -4;
            resources.ApplyResources(this.numStairHeight, "numStairHeight");
            this.numStairHeight.MaxValue = 99D;
            this.numStairHeight.MinValue = 0.01D;
            this.numStairHeight.Name = "numStairHeight";
            this.numStairHeight.Value = 1D;
            this.numStairHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numStairHeight.ValueChanged += new System.EventHandler(this.numStairHeight_ValueChanged);
            // 
            // lblStairHeight
            // 
            resources.ApplyResources(this.lblStairHeight, "lblStairHeight");
            this.lblStairHeight.Name = "lblStairHeight";
            // 
            // lblStairLength
            // 
            resources.ApplyResources(this.lblStairLength, "lblStairLength");
            this.lblStairLength.Name = "lblStairLength";
            // 
            // lblStairWidth
            // 
            resources.ApplyResources(this.lblStairWidth, "lblStairWidth");
            this.lblStairWidth.Name = "lblStairWidth";
            // 
            // buttonOptimize
            // 
            resources.ApplyResources(this.buttonOptimize, "buttonOptimize");
            this.buttonOptimize.Name = "buttonOptimize";
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.lblStairSteps);
            this.grpCommon.Controls.Add(this.numStairSteps);
            this.grpCommon.Controls.Add(this.lblRiseToRunRatio);
            this.grpCommon.Controls.Add(this.numRiseToRunRatio);
            this.grpCommon.Controls.Add(this.lblGoing);
            this.grpCommon.Controls.Add(this.numGoing);
            this.grpCommon.Controls.Add(this.numStepHeight);
            this.grpCommon.Controls.Add(this.numStepCount);
            this.grpCommon.Controls.Add(this.lblStepHeight);
            this.grpCommon.Controls.Add(this.lblStepCount);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            // 
            // lblStairSteps
            // 
            resources.ApplyResources(this.lblStairSteps, "lblStairSteps");
            this.lblStairSteps.Name = "lblStairSteps";
            // 
            // numStairSteps
            // 
            this.numStairSteps.BackColor = System.Drawing.Color.Transparent;
            this.numStairSteps.DecimalPlaces = -4;
            this.numStairSteps.Editable = false;
            resources.ApplyResources(this.numStairSteps, "numStairSteps");
            this.numStairSteps.MaxValue = 9999D;
            this.numStairSteps.Name = "numStairSteps";
            this.numStairSteps.Value = 1D;
            // 
            // lblRiseToRunRatio
            // 
            resources.ApplyResources(this.lblRiseToRunRatio, "lblRiseToRunRatio");
            this.lblRiseToRunRatio.Name = "lblRiseToRunRatio";
            // 
            // numRiseToRunRatio
            // 
            this.numRiseToRunRatio.BackColor = System.Drawing.Color.Transparent;
            this.numRiseToRunRatio.DecimalPlaces = -4;
            this.numRiseToRunRatio.Editable = false;
            resources.ApplyResources(this.numRiseToRunRatio, "numRiseToRunRatio");
            this.numRiseToRunRatio.MaxValue = 999D;
            this.numRiseToRunRatio.Name = "numRiseToRunRatio";
            this.numRiseToRunRatio.Value = 1D;
            this.numRiseToRunRatio.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblGoing
            // 
            resources.ApplyResources(this.lblGoing, "lblGoing");
            this.lblGoing.Name = "lblGoing";
            // 
            // numGoing
            // 
            this.numGoing.BackColor = System.Drawing.Color.Transparent;
            this.numGoing.DecimalPlaces = -4;
            resources.ApplyResources(this.numGoing, "numGoing");
            this.numGoing.MaxValue = 10D;
            this.numGoing.MinValue = 0.01D;
            this.numGoing.Name = "numGoing";
            this.numGoing.Value = 1D;
            this.numGoing.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numGoing.ValueChanged += new System.EventHandler(this.numGoing_ValueChanged);
            // 
            // numStepHeight
            // 
            this.numStepHeight.BackColor = System.Drawing.Color.Transparent;
            this.numStepHeight.DecimalPlaces = -4;
            this.numStepHeight.Editable = false;
            resources.ApplyResources(this.numStepHeight, "numStepHeight");
            this.numStepHeight.MaxValue = 999D;
            this.numStepHeight.Name = "numStepHeight";
            this.numStepHeight.Value = 1D;
            this.numStepHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numStepCount
            // 
            this.numStepCount.BackColor = System.Drawing.Color.Transparent;
            this.numStepCount.DecimalPlaces = 0;
            resources.ApplyResources(this.numStepCount, "numStepCount");
            this.numStepCount.MaxValue = 9999D;
            this.numStepCount.Name = "numStepCount";
            this.numStepCount.Value = 1D;
            this.numStepCount.ValueChanged += new System.EventHandler(this.numStepCount_ValueChanged);
            // 
            // lblStepHeight
            // 
            resources.ApplyResources(this.lblStepHeight, "lblStepHeight");
            this.lblStepHeight.Name = "lblStepHeight";
            // 
            // lblStepCount
            // 
            resources.ApplyResources(this.lblStepCount, "lblStepCount");
            this.lblStepCount.Name = "lblStepCount";
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.numStairHeight);
            this.ultraGroupBox1.Controls.Add(this.numStairWidth);
            this.ultraGroupBox1.Controls.Add(this.numStairLength);
            this.ultraGroupBox1.Controls.Add(this.lblStairHeight);
            this.ultraGroupBox1.Controls.Add(this.lblStairLength);
            this.ultraGroupBox1.Controls.Add(this.lblStairWidth);
            resources.ApplyResources(this.ultraGroupBox1, "ultraGroupBox1");
            this.ultraGroupBox1.Name = "ultraGroupBox1";
            // 
            // ultraGroupBox2
            // 
            this.ultraGroupBox2.Controls.Add(this.chkNiveau);
            this.ultraGroupBox2.Controls.Add(this.numLevelEnd);
            this.ultraGroupBox2.Controls.Add(this.lblLevelEnd);
            this.ultraGroupBox2.Controls.Add(this.lblLevelStart);
            this.ultraGroupBox2.Controls.Add(this.numLevelStart);
            resources.ApplyResources(this.ultraGroupBox2, "ultraGroupBox2");
            this.ultraGroupBox2.Name = "ultraGroupBox2";
            // 
            // chkNiveau
            // 
            resources.ApplyResources(this.chkNiveau, "chkNiveau");
            this.chkNiveau.Name = "chkNiveau";
            // 
            // numLevelEnd
            // 
            this.numLevelEnd.BackColor = System.Drawing.Color.Transparent;
            this.numLevelEnd.DecimalPlaces = -4;
            resources.ApplyResources(this.numLevelEnd, "numLevelEnd");
            this.numLevelEnd.MaxValue = 5000D;
            this.numLevelEnd.MinValue = -99D;
            this.numLevelEnd.Name = "numLevelEnd";
            this.numLevelEnd.Value = 1D;
            this.numLevelEnd.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numLevelEnd.ValueChanged += new System.EventHandler(this.numLevelEnd_ValueChanged);
            // 
            // lblLevelEnd
            // 
            resources.ApplyResources(this.lblLevelEnd, "lblLevelEnd");
            this.lblLevelEnd.Name = "lblLevelEnd";
            // 
            // lblLevelStart
            // 
            resources.ApplyResources(this.lblLevelStart, "lblLevelStart");
            this.lblLevelStart.Name = "lblLevelStart";
            // 
            // numLevelStart
            // 
            this.numLevelStart.BackColor = System.Drawing.Color.Transparent;
            this.numLevelStart.DecimalPlaces = -4;
            resources.ApplyResources(this.numLevelStart, "numLevelStart");
            this.numLevelStart.MaxValue = 5000D;
            this.numLevelStart.MinValue = -99D;
            this.numLevelStart.Name = "numLevelStart";
            this.numLevelStart.Value = 1D;
            this.numLevelStart.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numLevelStart.ValueChanged += new System.EventHandler(this.numLevelStart_ValueChanged);
            // 
            // cboReplacementViewType
            // 
            this.cboReplacementViewType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.cboReplacementViewType.DropDownHeight = 160;
            this.cboReplacementViewType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboReplacementViewType, "cboReplacementViewType");
            this.cboReplacementViewType.Name = "cboReplacementViewType";
            // 
            // lblReplacementType
            // 
            resources.ApplyResources(this.lblReplacementType, "lblReplacementType");
            this.lblReplacementType.Name = "lblReplacementType";
            // 
            // BaseStairPropertiesPage
            // 
            this.Controls.Add(this.cboReplacementViewType);
            this.Controls.Add(this.lblReplacementType);
            this.Controls.Add(this.ultraGroupBox2);
            this.Controls.Add(this.ultraGroupBox1);
            this.Controls.Add(this.grpCommon);
            this.Controls.Add(this.buttonOptimize);
            this.Name = "BaseStairPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numStairLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStairHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
            this.grpCommon.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numStairSteps)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRiseToRunRatio)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numGoing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStepHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numStepCount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox2)).EndInit();
            this.ultraGroupBox2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numLevelEnd)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLevelStart)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
