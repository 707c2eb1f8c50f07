/*
 * Edits the PsiDetailProperties object of one view in a WinForms panel.
 * SetPsiDetailPropertiesReference binds the object and the view, then UpdateDialogData(false)
 * pushes every value into the controls. The control handlers write values back, either through
 * UpdateDialogData(true) or by setting single properties directly. Where a stored value differs
 * from the editor's value by more than 0.00001, they raise OnChangeCalculateProperties with a
 * description that tells subscribers whether to rebuild the mesh, isotherms or arrows, or to
 * produce a printout. The shared updatingControls flag stops handlers from reacting while the
 * panel is being refreshed. Licence checks through atv and atz gate several actions, and where a
 * change is refused the controls are reset from the unchanged properties.
 */
using System;
using System.Windows.Forms;
using Infragistics.Win;
using A;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Brivelin.PlugIns.PsiTherm.Elements;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
    public partial class PsiThermMainCrtl : UserControl
    {
        /// <summary>
        /// Set while UpdateDialogData(false) writes the properties into the controls, so the control events
        /// raised by that do not write back.
        /// </summary>
        private bool updatingControls;

        /// <summary>
        /// Set by OnGeneLengthEnter and cleared by OnGeneLengthReset and at the end of
        /// OnGeneLengthValidated, so the fValue warning depends on the user having entered the
        /// field since the last validation.
        /// </summary>
        private bool geneLengthEntered;

        /// <summary>
        /// Bound together with psiDetailProps; FindPsiDetailElement walks from this view through
        /// its ViewMap and foil to the detail element.
        /// </summary>
        private IView theViewRef;

        /// <summary>
        /// Stays null until SetPsiDetailPropertiesReference is called; every reader goes through
        /// GetPsiDetailProperties and checks for null before using it.
        /// </summary>
        private PsiDetailProperties psiDetailProps;

        /// <summary>
        /// Raised for actions that need a new calculation, mesh, printout or file
        /// (ePsiEventArgsDescription.eClickedAndClearMesh, eClickedPrintOut, ...).
        /// </summary>
        public event PsiThermEvents.OnChangeCalculatePropertiesEventHandler OnChangeCalculateProperties;

        /// <summary>
        /// Raised before (eClick) and after (eClicked) drawing options are stored.
        /// </summary>
        public event PsiThermEvents.OnChangeDrawingPropertiesEventHandler OnChangeDrawingProperties;

        public PsiThermMainCrtl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The view whose detail the panel shows; null until SetPsiDetailPropertiesReference.
        /// </summary>
        internal IView TheViewRef
        {
            get { return theViewRef; }
        }

        /// <summary>
        /// The detail properties the panel edits.
        /// </summary>
        internal PsiDetailProperties PsiDetailProps
        {
            get { return psiDetailProps; }
        }

        /// <summary>
        /// Binds the panel to the detail properties of a view and shows their values.
        /// </summary>
        internal void SetPsiDetailPropertiesReference(PsiDetailProperties detailProps, IView view)
        {
            // Both fields are assigned before the refresh, because UpdateDialogData reads the
            // properties through GetPsiDetailProperties.
            psiDetailProps = detailProps;
            theViewRef = view;
            // Runs with updatingControls set, so the guarded handlers fired by the assignments
            // return without storing anything.
            UpdateDialogData(false);
        }

        private PsiDetailProperties GetPsiDetailProperties()
        {
            return psiDetailProps;
        }

        /// <summary>
        /// true: stores the calculation and drawing values of the controls in the properties;
        /// the fRsi values and their automatic flags are stored by their own handlers only.
        /// false: shows all values of the properties in the controls.
        /// </summary>
        internal UpdateDialogDataResult UpdateDialogData(bool updateData)
        {
            PsiDetailProperties props = GetPsiDetailProperties();
            // With nothing bound, neither direction touches the controls or the properties.
            if (props == null)
                return UpdateDialogDataResult.NoOperation;

            if (updateData)
            {
                // A CheckedIndex of -1 means no option is selected, and CalcType then keeps its
                // value. The index is cast straight to the enum, so the option order must match
                // the enum order: for example, index 1 becomes enum value 1.
                if (ultraOptionSet1.CheckedIndex >= 0)
                    props.CalcType = (ePsiThermTypeOfCalculation)ultraOptionSet1.CheckedIndex;
                props.CalcWithMultiTemp = checkBox1.Checked;
                props.GeneLength = numericEditor2.Value;
                props.DrawHeatFlowArrowMaxLen = numericEditor11.Value;
                props.DrawHeatFlowArrowGridDist = numericEditor12.Value;
                // The cast truncates, so an editor value of 3.9 is stored as 3.
                props.DrawHeatFlowIsoStepCount = (int)numericEditor13.Value;
                props.DrawIsoStepDistance = numericEditor14.Value;
                return UpdateDialogDataResult.DataValidated;
            }

            // The flag is set before the first assignment, and the finally block clears it even if
            // a setter throws; if it stayed set, every guarded handler would ignore the user from
            // then on.
            updatingControls = true;
            try
            {
                // This is the inverse of the index-to-enum cast in the storing branch.
                ultraOptionSet1.CheckedIndex = (int)props.CalcType;
                numericEditor2.Value = props.GeneLength;
                numericEditor3.Value = props.FRsiMinValue;
                ultraCheckEditor2.Checked = props.FRsiAutoTiTe;
                numericEditor6.Value = props.FRsiTe;
                numericEditor7.Value = props.FRsiTi;
                ultraCheckEditor3.Checked = props.FRsiAutoTsi;
                numericEditor8.Value = props.FRsiTsi;
                numericEditor9.Value = props.FRsiPosX;
                numericEditor10.Value = props.FRsiPosY;
                numericEditor11.Value = props.DrawHeatFlowArrowMaxLen;
                numericEditor12.Value = props.DrawHeatFlowArrowGridDist;
                numericEditor13.Value = props.DrawHeatFlowIsoStepCount;
                numericEditor14.Value = props.DrawIsoStepDistance;
                // Last, because its handler has no updatingControls guard and stores the controls (UpdateDialogData(true)).
                checkBox1.Checked = props.CalcWithMultiTemp;
            }
            finally
            {
                updatingControls = false;
            }
            return UpdateDialogDataResult.DialogUpdated;
        }

        private void RaiseChangeCalculateProperties(PsiEventArgs e)
        {
            // The null check covers the case where nothing is subscribed. Subscribers run
            // synchronously, so they finish before the calling handler continues.
            if (OnChangeCalculateProperties != null)
                OnChangeCalculateProperties(e);
        }

        private void RaiseChangeDrawingProperties(PsiEventArgs e)
        {
            if (OnChangeDrawingProperties != null)
                OnChangeDrawingProperties(e);
        }

        /// <summary>
        /// Asks the question with Yes/No; true when the user answers Yes.
        /// </summary>
        private bool AskYesNo(string question)
        {
            // The control's own Text is used as the message box caption.
            return MessageBox.Show(question, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        }

        /// <summary>
        /// Returns the editor's value and sets changed when it differs from the stored value by
        /// more than 0.00001; otherwise the stored value is kept.
        /// </summary>
        private static double ReadChangedValue(double storedValue, NumericEditor editor, ref bool changed)
        {
            // Example: with a stored value of 20.0, an editor value of 20.000005 lies inside the
            // tolerance, so 20.0 is returned and changed is left alone; 20.5 returns 20.5 and sets
            // changed. changed is never reset to false here, so several calls add up like an OR.
            double value = editor.Value;
            if (Math.Abs(value - storedValue) <= 0.00001)
                return storedValue;
            changed = true;
            return value;
        }

        /// <summary>
        /// Shared handler for the fRsi editors; the editor that changed is identified by comparing
        /// sender, and only that editor's value is read.
        /// </summary>
        private void OnFRsiValueChanged(object sender, EventArgs e)
        {
            if (updatingControls)
                return;
            // When locked, the panel is refreshed with UpdateDialogData(false) so the edited control is not
            // written into the properties and nothing is stored.
            if (IsFeatureLocked())
            {
                UpdateDialogData(false);
            }
            else
            {
                PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
                if (currentDialogProps == null)
                    return;


                bool changeProp = false;

                // The position and Tsi editors are only read while automatic Tsi is off; while it
                // is on, edits to them are neither stored nor counted as a change.
                if (!currentDialogProps.FRsiAutoTsi)
                {
                    if (sender == numericEditor9)
                        currentDialogProps.FRsiPosX = ReadChangedValue(currentDialogProps.FRsiPosX, numericEditor9, ref changeProp);
                    if (sender == numericEditor10)
                        currentDialogProps.FRsiPosY = ReadChangedValue(currentDialogProps.FRsiPosY, numericEditor10, ref changeProp);
                    if (sender == numericEditor8)
                        currentDialogProps.FRsiTsi = ReadChangedValue(currentDialogProps.FRsiTsi, numericEditor8, ref changeProp);
                }
                // The same applies to Te and Ti while their automatic flag is on.
                if (!currentDialogProps.FRsiAutoTiTe)
                {
                    if (sender == numericEditor6)
                        currentDialogProps.FRsiTe = ReadChangedValue(currentDialogProps.FRsiTe, numericEditor6, ref changeProp);
                    if (sender == numericEditor7)
                        currentDialogProps.FRsiTi = ReadChangedValue(currentDialogProps.FRsiTi, numericEditor7, ref changeProp);
                }
                // The minimum value is stored whatever the automatic flags are.
                if (sender == numericEditor3)
                    currentDialogProps.FRsiMinValue = ReadChangedValue(currentDialogProps.FRsiMinValue, numericEditor3, ref changeProp);

                if (changeProp)
                {
                    // Besides the single fRsi value written above, this also stores all
                    // calculation and drawing controls before subscribers are told to clear the
                    // mesh; the changed editor is passed as the event source.
                    UpdateDialogDataResult result = UpdateDialogData(true);
                    RaiseChangeCalculateProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClickedAndClearMesh));
                }
            }
        }

        /// <summary>
        /// Generic handler: it stores all calculation and drawing values and raises no event, so
        /// nothing is recalculated.
        /// </summary>
        private void OnValueChanged(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            UpdateDialogDataResult result = UpdateDialogData(true);
        }

        private void OnFRsiAutoCheckChanged(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            // When locked, the checkboxes are reset from the stored flags; IsFeatureLocked has
            // already shown the notice.
            if (IsFeatureLocked())
            {
                UpdateDialogDataResult lockedResult = UpdateDialogData(false);
                return;
            }

            PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
            if (currentDialogProps == null)
                return;

            if (sender == ultraCheckEditor3)
            {
                #region
                // Confirmation is only asked when the checkbox disagrees with the stored flag; if
                // the user declines, UpdateDialogData(false) refreshes the panel from the unchanged properties.
                if (currentDialogProps.FRsiAutoTsi != ultraCheckEditor3.Checked)
                {
                    if (!AskYesNo(ResourceHelper.GetString(ZT.L(21884))))
                    {
                        UpdateDialogDataResult updateResult = UpdateDialogData(false); //not changed
                        return;
                    }
                }
                // The flag is written and eClickedAndClearMesh is raised even when the checkbox
                // already matched the stored flag; in that case no question is asked.
                currentDialogProps.FRsiAutoTsi = ultraCheckEditor3.Checked;
                RaiseChangeCalculateProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClickedAndClearMesh));
                #endregion
            }
            // The Ti/Te flag follows the same pattern as the Tsi block above and uses the same
            // question text.
            if (sender == ultraCheckEditor2)
            {
                #region
                if (currentDialogProps.FRsiAutoTiTe != ultraCheckEditor2.Checked)
                {
                    if (!AskYesNo(ResourceHelper.GetString(ZT.L(21884))))
                    {
                        UpdateDialogDataResult updateResult = UpdateDialogData(false); //not changed
                        return;
                    }
                }
                currentDialogProps.FRsiAutoTiTe = ultraCheckEditor2.Checked;
                RaiseChangeCalculateProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClickedAndClearMesh));
                #endregion
            }
            // UpdateDialogData(false) is used here because the flags were already written directly above, so
            // the panel is only refreshed.
            UpdateDialogDataResult result = UpdateDialogData(false);
        }

        private void OnIsoStepDistanceChanged(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
            if (currentDialogProps == null)
                return;

            // The comparison must come before UpdateDialogData(true), which stores the new value; afterwards
            // the difference would always be zero and isotherms would never be rebuilt. The
            // 0.00001 tolerance ignores rounding noise, so 0.5 against 0.500001 counts as
            // unchanged.
            bool recreateIsohermen = Math.Abs(numericEditor14.Value - currentDialogProps.DrawIsoStepDistance) > 0.00001;


            UpdateDialogDataResult result = UpdateDialogData(true);
            if (recreateIsohermen)
                RaiseChangeCalculateProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClickedChangeIsoThermDistance));
        }

        /// <summary>
        /// Uses the same before-and-after comparison as OnIsoStepDistanceChanged, against the
        /// stored integer count. Example: stored 10 and editor 11 gives a difference of 1, so the
        /// event is raised.
        /// </summary>
        private void OnHeatFlowIsoStepCountChanged(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
            if (currentDialogProps == null)
                return;

            bool recreateIsohermen = Math.Abs(numericEditor13.Value - currentDialogProps.DrawHeatFlowIsoStepCount) > 0.00001;

            UpdateDialogDataResult result = UpdateDialogData(true);
            if (recreateIsohermen)
                RaiseChangeCalculateProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClickedChangeIsoThermDistance));
        }

        private void OnCalculationOptionClicked(object sender, EventArgs e)
        {
            if (updatingControls)
                return;
            // eClick is raised before UpdateDialogData(true) stores the controls, so its
            // subscribers still see the old property values; eClicked follows once the new values
            // are stored.
            RaiseChangeDrawingProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClick));

            UpdateDialogDataResult result = UpdateDialogData(true);

            RaiseChangeDrawingProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClicked));
        }

        private void OnHeatFlowArrowSettingsChanged(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
            if (currentDialogProps == null)
                return;

            // Arrows are rebuilt when either the maximum length or the grid distance changed
            // beyond the tolerance; both are read before UpdateDialogData stores them.
            bool recreateArrows = Math.Abs(numericEditor11.Value - currentDialogProps.DrawHeatFlowArrowMaxLen) > 0.00001 || Math.Abs(numericEditor12.Value - currentDialogProps.DrawHeatFlowArrowGridDist) > 0.00001;

            UpdateDialogDataResult result = UpdateDialogData(true);
            if (recreateArrows)
                RaiseChangeCalculateProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eClickedChangeHeatFlowArrows));
        }

        private void OnCreateFemFileClicked(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            // No values are stored and no licence is checked before the request is raised.
            RaiseChangeCalculateProperties(new PsiEventArgs(sender, this, ePsiEventArgsDescription.eCleckedCreateFEMFile));
        }

        internal bool IsFeatureLocked()
        {
            // Always passes true, so a locked state has already been reported to the user when
            // this returns; callers show no message of their own.
            return atv(true);
        }

        /// <summary>
        /// Example: when PsiTherm.al is 0, the result is false (not locked) and no message is
        /// shown; any nonzero value below 5 locks and shows the notice when showMessage is set; 5
        /// or more returns false.
        /// </summary>
        internal bool atv(bool showMessage)
        {
            if (PsiTherm.al == 0)
                return false;

            bool flag = PsiTherm.al < 5;
            if (flag)
            {
                if (showMessage)
                    Document.ShowFunctionNotAvailable(ResourceHelper.GetString(ZT.L(9803)));
            }
            return flag;
        }

        /// <summary>
        /// Same shape as atv, but with a threshold of 4: PsiTherm.al = 3 locks, while 4 does not.
        /// </summary>
        internal bool atz(bool showMessage)
        {
            if (PsiTherm.al == 0)
                return false;

            bool flag = PsiTherm.al < 4;
            if (flag)
            {
                if (showMessage)
                    Document.ShowFunctionNotAvailable(ResourceHelper.GetString(ZT.L(21499)));
            }
            return flag;
        }

        private bool IsPrintFeatureLocked()
        {
            return atz(true);
        }

        private void OnPrintOutClicked(object sender, EventArgs e)
        {
            if (updatingControls)
                return;
            // The plain printout checks no licence; it passes this as the source and a resource
            // identifier as the second argument.
            RaiseChangeCalculateProperties(new PsiEventArgs(this, ZT.L(7376), ePsiEventArgsDescription.eClickedPrintOut));
        }

        /// <summary>
        /// DM.V requires PsiTherm.am &gt;= 4 and DM.H requires &gt;= 5; any other module returns
        /// false without a message. The message is a resource format with one argument, and when
        /// PsiTherm.ao matches the compared string, one part of the text is replaced before it is
        /// shown.
        /// </summary>
        private bool IsModuleLicensed(DM module, bool showMessage)
        {
            if (module == DM.V)
            {
                bool result = PsiTherm.am >= 4;
                if (!result && showMessage)
                {
                    string text = string.Format(ResourceHelper.GetString(ZT.L(21554)), ZT.L(45918));
                    if (PsiTherm.ao == ZT.L(7688))
                        text = text.Replace(ZT.L(45925), ZT.L(45946));
                    Document.ShowFunctionNotAvailable(text);
                }
                return result;
            }
            if (module == DM.H)
            {
                bool result = PsiTherm.am >= 5;
                if (!result && showMessage)
                {
                    string text = string.Format(ResourceHelper.GetString(ZT.L(21554)), ZT.L(45918));
                    if (PsiTherm.ao == ZT.L(7688))
                        text = text.Replace(ZT.L(45925), ZT.L(45946));
                    Document.ShowFunctionNotAvailable(text);
                }
                return result;
            }
            return false;
        }

        private void OnExtendedPrintOutClicked(object sender, EventArgs e)
        {
            // Extended printouts check the print licence before updatingControls, so the notice appears even
            // while updatingControls is set.
            if (IsPrintFeatureLocked())
                return;

            if (updatingControls)
                return;

            RaiseChangeCalculateProperties(new PsiEventArgs(this, ZT.L(8640), ePsiEventArgsDescription.eClickedPrintOut));
        }

        /// <summary>
        /// Same pattern as OnExtendedPrintOutClicked, with a different printout identifier.
        /// </summary>
        private void OnSecondExtendedPrintOutClicked(object sender, EventArgs e)
        {
            if (IsPrintFeatureLocked())
                return;

            if (updatingControls)
                return;

            RaiseChangeCalculateProperties(new PsiEventArgs(this, ZT.L(8671), ePsiEventArgsDescription.eClickedPrintOut));
        }

        private void OnLicensedPrintOutClicked(object sender, EventArgs e)
        {
            // This printout uses IsFeatureLocked (threshold 5) rather than the print threshold of
            // 4 used by the extended printouts above.
            if (IsFeatureLocked())
                return;

            if (updatingControls)
                return;

            RaiseChangeCalculateProperties(new PsiEventArgs(this, ZT.L(8552), ePsiEventArgsDescription.eClickedPrintOut));
        }

        private void OnPrintOutMouseClick(object sender, MouseEventArgs e)
        {
            if (updatingControls)
                return;

            // Only the right mouse button raises this printout request; other buttons are ignored
            // here.
            if (e.Button == MouseButtons.Right)
                RaiseChangeCalculateProperties(new PsiEventArgs(this, ZT.L(8706), ePsiEventArgsDescription.eClickedPrintOut));
        }

        private void OnPrintSettingsClicked(object sender, EventArgs e)
        {
            PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
            if (currentDialogProps == null)
                return;

            // The dialog is filled from the properties, and its values are copied back only on OK,
            // so Cancel leaves the properties untouched. No event is raised and no licence is
            // checked.
            PsiPrintoutExDlg psiPrintoutExDlg = new PsiPrintoutExDlg(currentDialogProps);
            psiPrintoutExDlg.PrintBorderTop = currentDialogProps.PrintBorderTop;
            psiPrintoutExDlg.PrintDependedFromScale = currentDialogProps.PrintDependedFromScale;
            psiPrintoutExDlg.PrintPixelHeight1 = currentDialogProps.PrintPixelHeight1;
            psiPrintoutExDlg.PrintPixelWidth1 = currentDialogProps.PrintPixelWidth1;

            if (psiPrintoutExDlg.ShowDialog() == DialogResult.OK)
            {
                currentDialogProps.PrintBorderTop = psiPrintoutExDlg.PrintBorderTop;
                currentDialogProps.PrintDependedFromScale = psiPrintoutExDlg.PrintDependedFromScale;
                currentDialogProps.PrintPixelHeight1 = psiPrintoutExDlg.PrintPixelHeight1;
                currentDialogProps.PrintPixelWidth1 = psiPrintoutExDlg.PrintPixelWidth1;
            }
            // A form shown with ShowDialog is not disposed on close, so it is disposed here
            // explicitly.
            psiPrintoutExDlg.Dispose();
        }

        private void OnOptionClicked(object sender, EventArgs e)
        {
        }

        internal PsiDetailElement FindPsiDetailElement()
        {
            try
            {
                // Returns null at the first missing link in the chain view → ViewMap → ViewFoil.
                // Any exception also yields null, so callers only need to check for null.
                IView theViewRef = TheViewRef;
                if (theViewRef == null)
                    return null;
                if (theViewRef.ViewMap == null)
                    return null;
                BFoil viewFoil = theViewRef.ViewMap.ViewFoil;
                if (viewFoil == null)
                    return null;

                return PsiDetailElement.Find(viewFoil.BaseObjectList);
            }
            catch
            {
            }
            return null;
        }

        private void OnShowProtocolClicked(object sender, EventArgs e)
        {
            // Nothing happens when the view holds no detail element.
            PsiDetailElement psiDetailElement = FindPsiDetailElement();
            if (psiDetailElement != null)
                psiDetailElement.ShowCalculationProtocol();
        }

        /// <summary>
        /// geneLengthEntered marks that the field was entered by the user; the warning on validation is only shown
        /// while it is set.
        /// </summary>
        private void OnGeneLengthEnter(object sender, EventArgs e)
        {
            geneLengthEntered = true;
        }

        private void OnGeneLengthReset(object sender, EventArgs e)
        {
            geneLengthEntered = false;
        }

        private void OnGeneLengthValidated(object sender, EventArgs e)
        {
            PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
            if (currentDialogProps == null)
                return;

            // The warning appears only if the length differs by more than 0.0001 and the
            // calculation type is fValue; the value itself is not rejected. geneLengthEntered is always cleared
            // afterwards.
            if (Math.Abs(numericEditor2.Value - currentDialogProps.GeneLength) > 0.0001 && geneLengthEntered)
            {
                if (currentDialogProps.CalcType == ePsiThermTypeOfCalculation.fValue)
                {
                    MessageBox.Show(ResourceHelper.GetString(ZT.L(23354)), ultraExpandableGroupBox1.Text,
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
            }

            geneLengthEntered = false;
        }

        private void eHeadUndLAdialogtoolStripMenuItem_Click(object sender, EventArgs e)
        {
        }

        private void OnExtraDialogClicked(object sender, EventArgs e)
        {
        }

        private void OnAdditionalOptionClicked(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Probeweise Verwendung von alternativen Randbedingungen ("andere Raumtemperaturen" )
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnMultiTempCheckedChanged(object sender, EventArgs e)
        {
            // When locked, the flag is cleared in both the properties and the checkbox, and the
            // other controls are not stored.
            if (IsFeatureLocked())
            {
                PsiDetailProperties currentDialogProps = GetPsiDetailProperties();
                if (currentDialogProps == null)
                    return;
                currentDialogProps.CalcWithMultiTemp = false;
                checkBox1.Checked = false;
                return;
            }

            UpdateDialogDataResult result = UpdateDialogData(true);
        }

        private void OnMultiTempSettingsClicked(object sender, EventArgs e)
        {
            // Stores the controls; no dialog is opened here and no event is raised.
            UpdateDialogData(true);
        }

        private void OnPanelMouseDown(object sender, MouseEventArgs e)
        {
        }

        private void OnLicenseCheck(object sender, EventArgs e)
        {
            // The result is discarded; the only effect of the call is the notice IsFeatureLocked
            // shows when locked.
            bool flag = IsFeatureLocked();
        }

        private void OnViewActivated(object sender, EventArgs e)
        {
            try
            {
                PsiDetailElement psiDetailElement = FindPsiDetailElement();
                if (psiDetailElement == null)
                {
                    // With no detail element in the view, button1 is shown and PsiTherm.OnChangedView is not
                    // called.
                    button1.Visible = true;
                    return;
                }

                // The activation is forwarded only when a detail element exists. Exceptions from
                // the lookup or the forward are swallowed, and button1 is not hidden again in this
                // handler.
                PsiTherm.OnChangedView(sender, e);
            }
            catch
            {
            }
        }

        private void OnPictureSettingsClicked(object sender, EventArgs e)
        {
            // A locked state ends the handler after the notice.
            if (IsFeatureLocked())
                return;

            PsiDetailElement psiDetailElement = FindPsiDetailElement();
            if (psiDetailElement == null) return;
            var psiProps = psiDetailElement.PsiProps;
            if (psiProps == null) return;
            // The controller is built on the element's own PsiProps rather than on the panel's
            // bound psiDetailProps.
            PictureSettingPropertyController psiPictureSettingPropertyController = new PictureSettingPropertyController(psiProps);

            psiPictureSettingPropertyController.ShowSettingsDialog();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The designer's component container owns the tooltips, the List & Label component
                // and the radio button group manager.
                if (components != null)
                    components.Dispose();
            }
            // base.Dispose runs in both cases, whether or not disposing is set.
            base.Dispose(disposing);
        }
    }
}
