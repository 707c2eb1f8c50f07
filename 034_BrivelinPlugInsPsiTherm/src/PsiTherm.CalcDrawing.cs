/*
 * Runs a thermal bridge calculation for a drawing view, makes sure its result graphics exist, and
 * handles button events from the plugin's main control. CreatePsiCalcDrawing first checks the view
 * and the license and finds the detail element on the view's foil. It then syncs module naming and
 * runs the calculation path chosen by the FEM-output flag and the calculation type. Next it adds
 * any missing color, isotherm, grid and heat-flow child elements plus labels, redraws, and reports
 * whether usable results exist. The static handlers look up the detail element again on each
 * event, then redraw, rebuild the mesh, export solver files, print or create PDF reports.
 * Exceptions are logged and become a false result or no action.
 */
using System;
using System.Data;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.Resources;


using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Licensing;

using Torvolio.CyGUI.Base;

using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Drawing;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;


using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm;

using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Text;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;
using Brivelin.PlugIns.PsiTherm.Elements.SingleValue;
using DraraLio.FVM;
using Brivelin.PlugIns.PsiTherm.PdfReport;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// PsiTherm main plugin class.
	/// </summary>
	public partial class PsiTherm : IPlugIn, ILicenseComponent, ILicenseComponentDialog, IPsiTherm
	{
        /// <summary>
        /// Brief:
        /// To get psi or temperature drawing
        /// </summary>
        internal bool CreatePsiCalcDrawing(Torvolio.CyCore.IView view, bool withFemOutput, bool doRecalculation)
        {
            // Returns false at once when there is no view or no document, before any license
            // prompt or dialog can appear.
            if (view == null || view.Document == null) return false;

            #region check if we have a valid license
            // When the license check fails, nothing in the drawing is changed and the caller gets
            // false.
            if (!ShowLicenseInformationToUser(true))
            {
                return false;
            }
            #endregion

            try
            {
                bool operationCanceled = false;

                // The detail element is looked up among the objects of the view map's foil, cast
                // to BView2D; every later step works on this element and its children.
                PsiDetailElement detailElem = PsiDetailElement.Find((view.ViewMap.ViewFoil as Torvolio.CyCore.BView2D).BaseObjectList);
                // Without a detail element there is nothing to calculate, so the user sees a
                // message and false is returned.
                if (detailElem == null)
                {
                    MessageBox.Show(ResourceHelper.GetString(csStringResources.STR_PSI_DETAIL_ELEMENT_DOES_NOT_EXISTS)); 
                    return false;
                }

                // In module mode the child module element takes its name from the detail's
                // position number and, when it has none, its description from the first position
                // name.
                if (detailElem.PsiProps.Modus == ePsiThermModus.psiTherm_Module)
                {
                    PsiModuleElement moduleElem = detailElem.GetChildPsiModuleElement();
                    if (moduleElem != null)
                    {
                        // When either value is empty, UserFileNameChange is given the detail
                        // properties so they can be filled before being copied below.
                        if (string.IsNullOrEmpty(detailElem.PsiProps.GenePosNum) || string.IsNullOrEmpty(detailElem.PsiProps.GenePosName1))
                        {
                            PsiTherm.UserFileNameChange(detailElem.PsiProps);
                        }

                        PsiModuleProperties moduleProps = moduleElem.PsiModuleProperties;
                        // A module element without module properties gets a new set added, so the
                        // name and description below have somewhere to go.
                        if (moduleProps == null)
                        {
                            moduleProps = new PsiModuleProperties(typeof(PsiModuleElement), 0);
                            moduleElem.Properties.Add(moduleProps);
                        }
                        // The name is overwritten on every run, while a non-empty description is
                        // kept; a description already set survives a change of position number.
                        moduleProps.Name = detailElem.PsiProps.GenePosNum;
                        if (string.IsNullOrEmpty(moduleProps.Description))
                        {
                            moduleProps.Description = detailElem.PsiProps.GenePosName1;
                        }
                    }
                }

                // With FEM output the calculation flag is cleared and UpdateCalculation runs
                // directly, whatever the calculation type is.
                if (withFemOutput == true)
                {
                    detailElem.PsiProps.CalcWithFemCalculation = false;
                    detailElem.UpdateCalculation(view, doRecalculation, ref operationCanceled);
                }
                else
                {
                    // When al equals 3 the type is forced to psi value before the switch, so the
                    // wall-sole and f-value cases cannot be reached in that case.
                    if (al == 3)
                    {
                        detailElem.PsiProps.CalcType = ePsiThermTypeOfCalculation.psiValue;
                    }

                    detailElem.PsiProps.CalcWithFemCalculation = true;

                    // Only the plain psi and f-value types calculate here directly;
                    // multi-temperature and wall-sole runs go through modal dialogs that receive
                    // the element and view. A type not listed in the switch runs nothing and so
                    // leaves no new results.
                    switch (detailElem.PsiProps.CalcType)
                    {
                        case ePsiThermTypeOfCalculation.psiValue:
                            // A single-temperature psi run needs no al check and calculates
                            // straight away.
                            if (detailElem.PsiProps.CalcWithMultiTemp == false)
                            {
                                detailElem.UpdateCalculation(view, doRecalculation, ref operationCanceled);
                            }
                            else if (al == 5 || al == 0)
                            {
                                // A multi-temperature psi run is offered only when al is 5 or 0;
                                // ShowDialog blocks, so the steps below run after the dialog
                                // closes.
                                PsiMultiTempSetDialog setDialog = new PsiMultiTempSetDialog(detailElem, view);
                                setDialog.ShowDialog();
                            }
                            else
                            {
                                Torvolio.CyCore.Document.ShowFunctionNotAvailable();
                            }
                            break;

                        case ePsiThermTypeOfCalculation.psiValueWallSole:
                            // Wall-sole runs are offered only when al is 5; otherwise the function
                            // is reported as not available.
                            if (al == 5)
                            {
                                PsiWallSoleCalcSetDialog setWallSoleDialog = new PsiWallSoleCalcSetDialog(detailElem, view);
                                setWallSoleDialog.ShowDialog();
                            }
                            else
                            {
                                Torvolio.CyCore.Document.ShowFunctionNotAvailable();
                            }
                            break;

                        case ePsiThermTypeOfCalculation.fValue:
                            detailElem.UpdateCalculation(view, doRecalculation, ref operationCanceled);
                            break;
                    }
                }

                #region add all missing elements
                // operationCanceled is set only through the ref argument of UpdateCalculation;
                // once set, no child elements are added and no redraw happens.
                if (operationCanceled) return false;

                // add color element
                BaseObjectCollList psiColorElemsList = detailElem.FindChildren(typeof(PsiColorElement), false);
                // Each lookup passes false, and the same flag is used for every child search here;
                // an empty list means that display element is missing and must be created.
                BaseObjectCollList psiIsoElemsList = detailElem.FindChildren(typeof(PsiIsoElement), false);
                BaseObjectCollList psiNetElemsList = detailElem.FindChildren(typeof(PsiNetElement), false);

                // Each missing child follows the same steps: take the application's stored default
                // properties for its type, or new ones if none exist. Then create the element in
                // the detail's document, insert it into the view map without undo, and attach it
                // as a child of the detail element. The returned position number is not used.
                if (psiColorElemsList.Count < 1)
                {
                    PsiColorProperties baseProps = (PsiColorProperties)(Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(PsiColorElement), 0, typeof(PsiColorProperties)));
                    if (baseProps == null) baseProps = new PsiColorProperties(typeof(PsiColorElement), 0);
                    PsiColorElement colorElem = new PsiColorElement(detailElem.Document, baseProps);
                    // UndoMode.None keeps these automatic additions out of the undo history.
                    detailElem.Document.InsertExclusively(colorElem, view.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
                    int posNr = detailElem.AddChildElement(colorElem, false);
                }

                // add isotherms element
                if (psiIsoElemsList.Count < 1)
                {
                    PsiIsoProperties baseProps = (PsiIsoProperties)(Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(PsiIsoElement), 0, typeof(PsiIsoProperties)));
                    if (baseProps == null) baseProps = new PsiIsoProperties(typeof(PsiIsoElement), 0);
                    PsiIsoElement isoElem = new PsiIsoElement(detailElem.Document, baseProps);
                    detailElem.Document.InsertExclusively(isoElem, view.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
                    int posNr = detailElem.AddChildElement(isoElem, false);
                }

                // add grid
                if (psiNetElemsList.Count < 1)
                {
                    PsiNetProperties baseProps = (PsiNetProperties)(Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(PsiNetElement), 0, typeof(PsiNetProperties)));
                    if (baseProps == null) baseProps = new PsiNetProperties(typeof(PsiNetElement), 0);
                    PsiNetElement netElem = new PsiNetElement(detailElem.Document, baseProps);
                    detailElem.Document.InsertExclusively(netElem, view.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
                    int posNr = detailElem.AddChildElement(netElem, false);
                }

                // The heat-flow display elements are checked the same way after the psi ones, so a
                // drawing missing only some of them gets only those added.
                BaseObjectCollList heatFlowColorElemsList = detailElem.FindChildren(typeof(HeatFlowColorElement), false);
                BaseObjectCollList heatFlowIsoElemsList = detailElem.FindChildren(typeof(HeatFlowIsoElement), false);
                BaseObjectCollList heatFlowArrowElemsList = detailElem.FindChildren(typeof(HeatFlowArrowElement), false);

                // add color element
                if (heatFlowColorElemsList.Count < 1)
                {
                    HeatFlowColorProperties baseProps = (HeatFlowColorProperties)(Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(HeatFlowColorElement), 0, typeof(HeatFlowColorProperties)));
                    if (baseProps == null) baseProps = new HeatFlowColorProperties(typeof(HeatFlowColorElement), 0);
                    HeatFlowColorElement colorElem = new HeatFlowColorElement(detailElem.Document, baseProps);
                    detailElem.Document.InsertExclusively(colorElem, view.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
                    int posNr = detailElem.AddChildElement(colorElem, false);
                }

                // add isotherms element
                if (heatFlowIsoElemsList.Count < 1)
                {
                    HeatFlowIsoProperties baseProps = (HeatFlowIsoProperties)(Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(PsiIsoElement), 0, typeof(HeatFlowIsoProperties)));
                    if (baseProps == null) baseProps = new HeatFlowIsoProperties(typeof(HeatFlowIsoElement), 0);
                    HeatFlowIsoElement isoElem = new HeatFlowIsoElement(detailElem.Document, baseProps);
                    detailElem.Document.InsertExclusively(isoElem, view.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
                    int posNr = detailElem.AddChildElement(isoElem, false);
                }

                if (heatFlowArrowElemsList.Count < 1)
                {
                    HeatFlowArrowProperties baseProps = (HeatFlowArrowProperties)(Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(HeatFlowArrowElement), 0, typeof(HeatFlowArrowProperties)));
                    if (baseProps == null) baseProps = new HeatFlowArrowProperties(typeof(HeatFlowArrowElement), 0);
                    HeatFlowArrowElement heatFlowArrowElem = new HeatFlowArrowElement(detailElem.Document, baseProps);
                    detailElem.Document.InsertExclusively(heatFlowArrowElem, view.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
                    int posNr = detailElem.AddChildElement(heatFlowArrowElem, false);
                }

                // add texts
                TemperatureLabel.TryAddTemperatureLabelsTexts(detailElem.Document, detailElem.Foil.BaseObjectList);
                EvaluationLineElement.SetEvaluation(detailElem.Document, detailElem.Foil.BaseObjectList);

                #endregion add all missing elements

                // Without FEM output the drawing is refreshed in its current mode. With it, the
                // mode switches to FEM output, which shows the FEM elements and hides the boundary
                // and U-value section elements before the refresh. Both refreshes target the
                // application's active view rather than the view argument.
                if (withFemOutput == false)
                {
                    PsiDetailElement.UpdateDrawing(Torvolio.CyCore.Application.ActiveView, detailElem.PsiProps);
                }
                else
                {
                    detailElem.PsiProps.SetDrawingElementsModus(ePsiThermDrawingModus.FEMOUTPUT);
                    detailElem.PsiProps.DrawFEMElements = true;
                    detailElem.PsiProps.DrawBoundary = false;
                    detailElem.PsiProps.DrawUValueSectionElements = false;

                    PsiDetailElement.UpdateDrawing(Torvolio.CyCore.Application.ActiveView, detailElem.PsiProps);
                }

                // Success means a calculation result exists with a total base heat flow above
                // 0.001 (set by the convergence check) or, for a run without it, with boundary
                // flows; for psi results at least one heat-flow arrow position is also required.
                if (detailElem.ResultsPsiCalc != null)
                {
                    if (detailElem.GetHeatFlowArrowPositions().Count < 1) return false;
                    if (detailElem.ResultsPsiCalc.BoundaryListPsiValues.Count > 0) return true;
                    // For example, with no boundary psi values, a total base heat flow of 0.0005
                    // gives false and 0.002 gives true.
                    return detailElem.ResultsPsiCalc.TotalHeatFlowBase > 0.001;
                }
                else if (detailElem.ResultsFValCalc != null)
                {
                    // The f-value results are consulted only when no psi results exist, and they
                    // need no heat-flow arrow positions.
                    if (detailElem.ResultsFValCalc.BoundaryListFValues.Count > 0) return true;
                    return detailElem.ResultsFValCalc.TotalHeatFlowBase > 0.001;
                }

                // Neither result set exists, for instance after a dialog run that produced none,
                // so the call counts as failed.
                return false;
            }
            catch (Exception ex)
            {
                // Any exception above is logged under the plugin name and the method returns
                // false; elements already inserted stay in the document.
                Torvolio.PrilaZo.Logging.Log(null, csStringResources.STR_PSITHERM_NAME, ex, LoggingType.Error);
            }

            return false;
        }

        #region internal propertys, methods
        #region internal propertys
        /// <summary>
        /// Being get-only and static, this property can only be assigned in a static initializer or
        /// static constructor of this class.
        /// </summary>
        internal static ulong LicenseFlags { get; }

        #endregion internal propertys

        #region internal methods

        #region eventhandler

        /// <summary>
        /// Reacts only to eClicked; e.data must be the main control with both a view and detail
        /// properties, otherwise nothing happens. The drawing is redrawn from the control's
        /// properties without recalculating.
        /// </summary>
        internal static void Instance_OnEventHandlerGenericPositionPropertiesChanged(PsiEventArgs e)
        {
            try
            {
                if (e.description == ePsiEventArgsDescription.eClicked)
                {
                    PsiThermMainCrtl ctrl = e.data as PsiThermMainCrtl;
                    {
                        if (ctrl != null)
                        {
                            if (ctrl.TheViewRef != null)
                            {
                                if (ctrl.PsiDetailProps != null)
                                {
                                    var view = ctrl.TheViewRef;
                                    {   //refresh genpos data
                                        var props = ctrl.PsiDetailProps;
                                        PsiDetailElement.UpdateDrawing(view, props);
                                    }
                                }
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, csStringResources.STR_PSITHERM_NAME, ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// One handler serves several event descriptions, each tested in its own if block. Most
        /// branches take the main control from e.data; the print branch takes it from e.sender and
        /// reads a string from e.data instead.
        /// </summary>
        internal static void Instance_OnEventHandlerRecalcPsi_And_OR_ClearMeshFlag(PsiEventArgs e)
        {
            try
            {
                if (e.description == ePsiEventArgsDescription.eClickedAndClearMesh)
                {
                    PsiThermMainCrtl ctrl = e.data as PsiThermMainCrtl;
                    {
                        if (ctrl != null)
                        {
                            if (ctrl.TheViewRef != null)
                            {
                                if (ctrl.PsiDetailProps != null)
                                {
                                    var view = ctrl.TheViewRef;
                                    {   //refresh psi_value data
                                        var props = ctrl.PsiDetailProps;
                                        // The view name is stored in the properties first. Then
                                        // the mesh flag is cleared, RefreshFEM runs for the view,
                                        // and finally the drawing is redrawn from the control's
                                        // properties.
                                        props.SetViewName(view);
                                        {
                                            var detEl = PsiDetailElement.Find((view.ViewMap.ViewFoil as Torvolio.CyCore.BGroup).BaseObjectList);
                                            detEl.ClearMeshFlag();
                                            detEl.RefreshFEM(view);
                                            PsiDetailElement.UpdateDrawing(view, props);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                // Export branch: a finite-volume mesh yields an IFvmHeat2D, any other mesh a
                // HeatConduction2D; in both cases the cached solver object is reused, or created
                // when absent.
                if (e.description == ePsiEventArgsDescription.eCleckedCreateFEMFile)
                {
                    PsiThermMainCrtl ctrl = e.data as PsiThermMainCrtl;
                    if (ctrl != null && ctrl.TheViewRef != null)
                    {
                        if (ctrl.PsiDetailProps != null)
                        {
                            var detElem = PsiDetailElement.Find((ctrl.TheViewRef.ViewMap.ViewFoil as Torvolio.CyCore.BGroup).BaseObjectList);
                            if (detElem.Mesh is PsiFVMMesh)
                            {
                                DraraLio.FVM.IFvmHeat2D femMathObject = detElem.FvmHeat2D;
                                if (femMathObject == null) femMathObject = detElem.CreateFvmCGoesOut();
                                if (femMathObject != null)
                                {
                                    // The user picks the target file; on cancel nothing is
                                    // written, and the result of WriteToFile is not acted on.
                                    SaveFileDialog dialog = new SaveFileDialog();
                                    dialog.Filter = csStringResources.STR_PSITHERM_2D_HEATCONDUCTION_FILE_FILTER;
                                    DialogResult result = dialog.ShowDialog();
                                    if (DialogResult.OK == result)
                                    {
                                        var succeeded = femMathObject.WriteToFile(dialog.FileName);
                                    }
                                }
                                else
                                {
                                    // Shown when no solver object could be obtained, neither
                                    // cached nor newly created.
                                    DialogResult result = MessageBox.Show(ResourceHelper.GetString(csStringResources.STR_PSITHERM_2D_HEATCONDUCTION_COULD_NOT_BE_CREATED));
                                }
                            }
                            else
                            {
                                // Same steps as the finite-volume branch, using the element's
                                // HeatConduction2D object and its creator.
                                DraraLio.HeatConduction2D femMathObject = detElem.FemHeat2D;
                                if (femMathObject == null) femMathObject = detElem.CreateFemCGoesOut();
                                if (femMathObject != null)
                                {
                                    SaveFileDialog dialog = new SaveFileDialog();
                                    dialog.Filter = csStringResources.STR_PSITHERM_2D_HEATCONDUCTION_FILE_FILTER;
                                    DialogResult result = dialog.ShowDialog();
                                    if (DialogResult.OK == result)
                                    {
                                        var succeeded = femMathObject.WriteToFile(dialog.FileName);
                                    }
                                }
                                else
                                {
                                    DialogResult result = MessageBox.Show(ResourceHelper.GetString(csStringResources.STR_PSITHERM_2D_HEATCONDUCTION_COULD_NOT_BE_CREATED));
                                }
                            }
                        }
                    }
                }

                // Print branch: when the string equals the printout resource, the detail
                // properties are printed. CreatePdfReport is then called with the same string in
                // every case and creates a report only if the string names one of the report
                // kinds.
                if (e.description == ePsiEventArgsDescription.eClickedPrintOut)
                {
                    PsiThermMainCrtl sender = e.sender as PsiThermMainCrtl;

                    string senderData = e.data as string;
                    if (senderData != null && sender != null)
                    {
                        if (sender.PsiDetailProps != null)
                        {
                            if (senderData == csStringResources.STR_PSITHERM_PRINTOUT)
                            {
                                PsiReportSender.PrintOut(sender.PsiDetailProps);
                            }
                        }
                    }

                    PsiTherm.CreatePdfReport(sender, senderData);
                }

                // Recomputes the point iso value on the found detail element and redraws with that
                // element's own properties, not the control's.
                if (e.description == ePsiEventArgsDescription.eClickedChangeIsoThermDistance)
                {
                    PsiThermMainCrtl sender = e.data as PsiThermMainCrtl;
                    if (sender != null)
                    {
                        if (sender.TheViewRef != null)
                        {
                            if (sender.PsiDetailProps != null)
                            {
                                var view = sender.TheViewRef;
                                {
                                    var psiDetailElement = PsiDetailElement.Find((view.ViewMap.ViewFoil as Torvolio.CyCore.BGroup).BaseObjectList);
                                    if (psiDetailElement != null)
                                    {
                                        psiDetailElement.FindPointIsoValue();
                                        PsiDetailElement.UpdateDrawing(view, psiDetailElement.PsiProps);
                                    }
                                }
                            }
                        }
                    }
                }

                // Regenerates the heat-flow arrow positions, the same positions counted by the
                // success test in CreatePsiCalcDrawing, then redraws.
                if (e.description == ePsiEventArgsDescription.eClickedChangeHeatFlowArrows)
                {
                    PsiThermMainCrtl sender = e.data as PsiThermMainCrtl;
                    if (sender != null)
                    {
                        if (sender.TheViewRef != null)
                        {
                            if (sender.PsiDetailProps != null)
                            {
                                var view = sender.TheViewRef;
                                {
                                    var psiDetailElement = PsiDetailElement.Find((view.ViewMap.ViewFoil as Torvolio.CyCore.BGroup).BaseObjectList);
                                    if (psiDetailElement != null)
                                    {
                                        psiDetailElement.CreateHeatFlowArrowPositions();
                                        PsiDetailElement.UpdateDrawing(view, psiDetailElement.PsiProps);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, csStringResources.STR_PSITHERM_NAME, ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Creates one of four PDF reports, chosen by comparing senderData with resource strings;
        /// any other string creates none. A null sender, view, properties or string also does
        /// nothing.
        /// </summary>
        private static void CreatePdfReport(PsiThermMainCrtl sender, string senderData)
        {
            if (senderData != null && sender != null)
            {
                if (sender.TheViewRef != null)
                {
                    if (sender.PsiDetailProps != null)
                    {
                        ProjectPlannerAdressData ppData = null;
                        var psiDetailElement = PsiDetailElement.Find((sender.TheViewRef.ViewMap.ViewFoil as Torvolio.CyCore.BGroup).BaseObjectList);

                        // A report needs a found and fully calculated detail element; otherwise
                        // the user is told and no report is built.
                        if (psiDetailElement == null || !psiDetailElement.IsCalculated())
                        {
                            DialogResult result = MessageBox.Show(ResourceHelper.GetString(csStringResources.STR_PSITHERM_ERROR_REPORT_NOT_POSSIBLE_IF_NOT_ALL_RESULTS_AVAILABLE));
                            return;
                        }

                        // Address data comes from the document's data objects. If its office line
                        // is empty, a clone is edited in a dialog and copied back only on OK, so
                        // cancelling leaves the stored data as it was.
                        if (psiDetailElement != null) ppData = psiDetailElement.Document.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;
                        if (ppData != null)
                        {
                            if (ppData.OfficeLine.Length < 1)
                            {
                                ProjectPlannerAdressData editPmData = ppData.Clone() as ProjectPlannerAdressData;
                                if (editPmData.ShowDialog() == DialogResult.OK)
                                {
                                    ppData.CopyValuesFrom(editPmData);
                                }
                            }
                        }

                        // The report sender is built from the control before the string is
                        // matched, and the first matching report returns immediately.
                        PsiReportSender reportSender = new PsiReportSender(sender);
                        if (senderData == csStringResources.STR_PSITHERM_CREATE_SHORT_PDF_REPORT)
                        {
                            reportSender.Create_ShortPdfReport();
                            return;
                        }
                        if (senderData == csStringResources.STR_PSITHERM_CREATE_EXTENDED_PDF_REPORT)
                        {
                            reportSender.Create_ExtendedPdfReport();
                            return;
                        }
                        if (senderData == csStringResources.STR_PSITHERM_CREATE_PSI_REPORT)
                        {
                            reportSender.Create_PsiReport();
                            return;
                        }
                        if (senderData == csStringResources.STR_PSITHERM_CREATE_GeM_REPORT)
                        {
                            reportSender.Create_GeMReport();
                            return;
                        }
                    }
                }
            }
        }

        #endregion event haldler

        #endregion internal methods
        #endregion internal propertys,methods
    }
}
