/*
 * Host-facing half of the PsiTherm plug-in: it checks the licence, registers the toolbox and
 * reacts to document open and save events for thermal bridge details. Licence state sits in static
 * fields. CheckDongle feeds the host's stored activation data into the lock once per instance,
 * LicenceControlSevLock turns the lock's answers into al and am, and Name and OnBeforeSaveDocument
 * read those values. The toolbox control bq, created by RegisterToolBox, is the shared handle
 * through which handlers find the active PsiDetailElement, so it must exist before the save,
 * dialog and property handlers run. On open, details lacking result elements are redrawn and their
 * super elements re-registered; on save, position data comes from the file name and, depending on
 * the mode, a .cbq export or a module symbol file is written.
 */
using System;

using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Xml;
using System.Globalization;
using System.Threading;

using Torvolio.CyCore;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyGUI.Base;

using Torvolio.CyPlugIn;

using Torvolio.CaltaRa.Materials;

using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.Pages;
using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Resources;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm
{
    /// <summary>
    /// Implementation of PsiTherm Plugin. Functionality is defined within the CyGUI API. This API class is
    /// just used by the host application to reference the plugin's functionality.
    /// </summary>
    public partial class PsiTherm : IPlugIn, ILicenseComponent, ILicenseComponentDialog, IPsiTherm
    {
        #region Plug-in and licence state

        /// <summary>
        /// The licence identity of the plug-in: the entry the lock is asked about.
        /// </summary>
        internal static class Core
        {
            /// <summary>
            /// Every lock query in this class that names an entry (StartUp, IsLicensed,
            /// TrialDaysLeft, CheckUnderLic) passes this value, directly or through LicenseServer
            /// or the public ApplicationID property.
            /// </summary>
            internal const string ApplicationID = c_pluginName;
        }

        /// <summary>The toolbox control of the plug-in; RegisterToolBox creates it.</summary>
        internal static PsiThermMainCrtl bq = null;
        /// <summary>Edition from the licence flag (0: none or demo, 3, 4, 5); LicenceControlSevLock sets it.</summary>
        internal static int al = 0;
        /// <summary>Sub-licence (module) level (-1: none, 4, 5, 6); LicenceControlSevLock sets it.</summary>
        internal static int am = -1;
        /// <summary>Seller of the licence as the lock reports it.</summary>
        internal static string ao = "";
        /// <summary>The activation data the host stored for the plug-in.</summary>
        private string an;
        /// <summary>True once CheckDongle has run for this instance.</summary>
        private bool cb;
        /// <summary>True once the plug-in tools were activated for a detail view; reset when a document opens.</summary>
        private bool toolsActivated;
        /// <summary>True: saving a detail also writes its .cbq companion export; false deletes a stale one.</summary>
        private static bool writeCompanionExport;
        /// <summary>Mode and module calculation type the next new detail view starts with.</summary>
        private static PsiDetailState nextDetailState;
        /// <summary>Description of the plug-in.</summary>
        private readonly string description = ResourceHelper.GetString("PlugInDescription");
        /// <summary>Author of the plug-in.</summary>
        private readonly string author = ResourceHelper.GetString("PlugInAuthor");
        /// <summary>The licence data the host stored for the plug-in, upper case ("" if none); Initialize reads it.</summary>
        internal static string LicenseInfoCode = "";
        /// <summary>True when the stored licence data marks a demo.</summary>
        private bool bDemo;

        /// <summary>
        /// The lock entry the plug-in's licence is checked against.
        /// </summary>
        internal static string LicenseServer
        {
            // Returns the same value as the public ApplicationID property, so both refer to one
            // lock entry.
            get { return Core.ApplicationID; }
        }

        /// <summary>
        /// Prepares what the licensing dialog shows for the plug-in (IsLicensed, TrialDaysLeft):
        /// the activation data the host stored is read into the lock once.
        /// </summary>
        private void SetLicensingDialog()
        {
            // CheckDongle guards itself with cb, so the host data is read here at most once even
            // though IsLicensed calls it again.
            CheckDongle();
        }

        /// <summary>
        /// True when the licence grants the plug-in's use; otherwise false and, if showMessage is
        /// set, the user is asked to activate the plug-in.
        /// </summary>
        internal bool ShowLicenseInformationToUser(bool showMessage)
        {
            // IsLicensed keeps no cached answer: each call goes back through
            // LicenceControlSevLock(false), so this reflects the lock's current reply.
            if (IsLicensed)
            {
                return true;
            }
            if (showMessage)
            {
                DoIdiotSafeMessage();
            }
            return false;
        }

        /// <summary>
        /// True when the view shows a thermal bridge detail and the licence grants its use.
        /// </summary>
        private bool IsAccess(IView view)
        {
            // Each link of the chain is checked because a view without a map or manager cannot be
            // a detail view; such views are refused without any licence prompt.
            if (view == null || view.ViewMap == null || view.ViewMap.ViewMan == null)
            {
                return false;
            }
            // Only views whose manager carries the detail view key qualify, so other views never
            // trigger the activation message.
            if (view.ViewMap.ViewMan.ViewManKey != VIEMAN_PSIDETAIL_GUID)
            {
                return false;
            }
            // For a detail view the activation message is shown when the licence check fails.
            return ShowLicenseInformationToUser(true);
        }

        /// <summary>
        /// Binds the toolbox to the detail of the view that became active (sender: that view,
        /// otherwise the active view).
        /// </summary>
        internal static void OnChangedView(object sender, EventArgs e)
        {
            // The ?? fallback covers a null sender or one that is not a view, so the event can
            // also be raised without a view argument.
            IView view = sender as IView ?? Application.ActiveView;
            // Before RegisterToolBox has run, bq is null and the event is ignored.
            if (bq == null || view == null || view.ViewMap == null)
            {
                return;
            }
            PsiDetailElement psiDetail = PsiDetailElement.Find(view.ViewMap.ViewFoil);
            // If the view's foil holds no detail, the toolbox keeps its previous binding.
            if (psiDetail != null)
            {
                bq.SetPsiDetailPropertiesReference(psiDetail.PsiProps, view);
            }
        }

        /// <summary>
        /// Rebuilds the drawing of a detail saved without result elements: the net, colour, iso
        /// and heat flow elements are created (inserted into the view when insert is set) and
        /// the detail is drawn again.
        /// </summary>
        private static void RecreateOldContentDrawing(IView view, ViewMapGeo viewMap, PsiDetailElement psiDetail, bool insert)
        {
            // Any missing argument leaves the view as it is.
            if (view == null || viewMap == null || psiDetail == null)
            {
                return;
            }
            // The net and colour elements must exist before UpdateDrawing, which draws with the
            // detail's properties.
            CreateNetAndColorElements(view, viewMap, psiDetail, insert);
            PsiDetailElement.UpdateDrawing(view, psiDetail.PsiProps);
        }

        /// <summary>
        /// Makes the detail view of a new document (start category of CreatePsiThermView).
        /// </summary>
        private IView PsiTherm_projectStartCategorieEventHandler(Document document, BFoil activeFoil, double scale)
        {
            // The start handler returns its result through returnedData, so this method returns
            // null when the handler sets nothing or something that is not a view.
            ProjectStartCategorieEventArgs e = new ProjectStartCategorieEventArgs(document, activeFoil, scale);
            pSAS_PsiTherm_Start(e);
            return e.returnedData as IView;
        }

        /// <summary>
        /// Image indices of the material tools in the plug-in's image list.
        /// </summary>
        internal class MaterialImageIndices
        {
            internal int image_MaterialPic_16x16;
            internal int image_MaterialSet_16x16;
        }

        /// <summary>
        /// The type of the shared s_ym slot of the plug-in; the plug-in reads no members of it.
        /// </summary>
        internal class YM
        {
        }

        #endregion Plug-in and licence state

        /// <summary>
        /// Reads the activation data the host stored for this plug-in and initialises the lock with
        /// it, then sets the demo, student and trial values of Application.Version. It is called by
        /// SetLicensingDialog and by every read of IsLicensed.
        /// </summary>
        private void CheckDongle()
        {
            // Returning here, before cb is set, means a later call tries again once
            // SevLockHelper.IsHott is true.
            if (!SevLockHelper.IsHott) { return; }
            string StudentSignature = SevLockHelper.StrHot;
            string sStudentActivationKey = SevLockHelper.KeyStudent;
            string sDemoActivationKey = SevLockHelper.KeyDemo;
            // The base key is the four UniLicId parts joined with no separator.
            string sUNIVIEACC = UniLicId.Ineust + UniLicId.Sepatt + UniLicId.Nicrsbm + UniLicId.Fiimstvr;

            // Viewer editions also return before cb is set.
            if (Application.Version.IsViewer) { return; }
            if (cb) { return; }
            // cb is set before the data is read, so even data without the signature is not
            // processed a second time.
            cb = true;
            an = Application.PlugInHost.GetPluginDataString(this);
            // With no stored data the version flags are left untouched.
            if (an != null)
            {
                // Only data containing the StrHot signature is processed; it is searched in the
                // text as stored.
                if (an.IndexOf(StudentSignature) >= 0)				// i.e. PlugIn has been activated by Sev-Key Student
                {
                    ao = StudentSignature;
                    // The three keys, unlike the signature, are searched in an upper-cased copy of
                    // the data.
                    string testString = an.ToUpper();
                    bool hasDemoKey = testString.IndexOf(sDemoActivationKey) >= 0;
                    bool hasStudentKey = testString.IndexOf(sStudentActivationKey) >= 0;
                    bool hasPsiBaseKey = testString.IndexOf(sUNIVIEACC) >= 0;

                    // The feature id sent to the lock is 246 unless the base key is present, in
                    // which case it is 247.
                    int featureId = 246;
                    if (hasPsiBaseKey)
                        featureId = 247;

                    // The string is a row of key="value" pairs separated by spaces; the bools
                    // print as True or False. For example, with only the demo key present, the
                    // student pair reads False and the demo pair True, with feature id 246.
                    string sActivationString = SevLockHelper.KeyAppID + "=\"" + SevLockHelper.StrHot;
                    sActivationString += "\" " + SevLockHelper.KeyTrue + "=\"" + featureId;
                    sActivationString += "\" " + sStudentActivationKey + "=\"" + hasStudentKey;
                    sActivationString += "\" " + sDemoActivationKey + "=\"" + hasDemoKey;
                    sActivationString += "\" " + SevLockHelper.KeyVersion + "=\"" + System.Windows.Forms.Application.ProductVersion + "\"";
                    // Demo is cleared first so that it ends up true only through the demo key or a
                    // failed check below.
                    Application.Version.Demo = false;
                    int iInit = SevLockHelper.InitSevlock(sActivationString);
                    // Demo, student and trial days are applied only when InitSevlock returns 1.
                    if (iInit == 1)
                    {
                        if(hasDemoKey)
                            Application.Version.Demo = true;
                        if(hasStudentKey)
                            Application.Version.Student = true;
                        Application.Version.TrialDaysLeft = SevLockHelper.TrialDaysLeft(Core.ApplicationID);
                    }
                    // This check runs whatever InitSevlock returned; a negative answer marks the
                    // version as demo.
                    if (!SevLockHelper.IsLicensed(Core.ApplicationID, Application.Version.PlugInIntVersion, ""))
                    {
                        Application.Version.Demo = true;
                    }
                }
            }
        }

        /// <summary>
        /// Forwards a view change to OnChangedView with the view as sender. Any exception is logged
        /// with its stack trace at debug level and does not reach the host.
        /// </summary>
        private void InitChnage(IView sender)
        {
            try
            {
                OnChangedView(sender, new EventArgs());
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Opens the material database editor modally over the MDI window; exceptions are logged,
        /// not shown.
        /// </summary>
        private void Database_EditItem(IView sender)
        {
            try
            {
                EditMaterialDatabaseDialog dlg = new EditMaterialDatabaseDialog();
                dlg.ShowDialog(Application.MDIWindow);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Exports the user materials of the material database; an exception is logged at debug
        /// level.
        /// </summary>
        private void Database_ExportItem(IView sender)
        {
            try
            {
            	AECMaterialDatabase.ExportUserMaterials();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Imports user materials into the material database; an exception is logged at debug
        /// level.
        /// </summary>
        private void Database_ImportItem(IView sender)
        {
            try
            {
            	AECMaterialDatabase.ImportUserMaterials();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Returns null when bq is still null, because the resulting NullReferenceException is
        /// caught, and also when the lookup itself throws.
        /// </summary>
        internal static PsiDetailElement GetActivePsithermObject()
        {
            try
            {
                return bq.FindPsiDetailElement();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Handler subscribed by RegisterToolBox to the toolbox's drawing property changes. It
        /// stores the active detail's properties as user defaults and copies them into the
        /// application's base properties for PsiDetailElement.
        /// </summary>
        internal static void ChangeDrawingPropertiesSave(PsiEventArgs args)
        {
            // here you gets notice if dataValue in detail is changed
            if (bq == null) { return; }
            PsiDetailElement psiTherm = bq.FindPsiDetailElement();
            if (psiTherm == null) { return; }
            if (psiTherm.PsiProps == null) { return; }

            try
            {
                PsiDetailProperties psiProps = psiTherm.PsiProps;
                ICyDialogDefaultsProvider psiDefaultsProvider = bq.PsiDetailProps;
                // Both the defaults write and the copy into the base properties need the toolbox's
                // defaults provider; without one nothing is stored.
                if (psiDefaultsProvider != null)
                {
                    // The properties are wrapped in a detail page only because the defaults
                    // provider works on dialog pages; the page is never shown.
                    PsiDetailPage dlgPage = new PsiDetailPage();
                    dlgPage.SetDataReference(psiProps);
                    CyDialogDefaultsEventArgs cyDlgDefArgs = new CyDialogDefaultsEventArgs(dlgPage);
                    // The user category named by the page data selects where in the global
                    // configuration the defaults are written.
                    string sCategName = dlgPage.Data.GetCategoryName(CyConfigCategoryType.User);
                    cyDlgDefArgs.ConfigCategory = Torvolio.PrilaZo.GlobalConfig.Categories[sCategName, true];
                    bool b = psiDefaultsProvider.WriteDefaults(cyDlgDefArgs);
                    // The base properties are looked up by element type, index 0 and property
                    // type; if none are registered, only the defaults write takes effect.
                    PsiDetailProperties appProps = Application.BaseProps.FindBaseProperties(typeof(PsiDetailElement), 0, typeof(PsiDetailProperties)) as PsiDetailProperties;
                    if (appProps != null)
                    {
                        appProps.CopyValuesFrom(psiProps);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(bq, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// OnBeforeSaveDocument
        /// </summary>
        private void OnBeforeSaveDocument(DocumentCancelEventArgs sender)
        {
            // Any exception, including one from a missing toolbox or detail, is logged and the
            // save continues.
            try
            {
                PsiDetailElement psiTherm = bq.FindPsiDetailElement();
                // Only the two modes below do anything; for any other mode the save goes ahead
                // unchanged.
                switch (psiTherm.PsiProps.Modus)
                {
                    case ePsiThermModus.psiTherm:
                        {
                            SaveAsPositionNumberAndDescription(sender, psiTherm);
                        }
                        break;
                    case ePsiThermModus.psiTherm_Module:
                        {
                            // In module mode the position data is taken from the file name only
                            // when the detail has a child module element.
                            PsiModuleElement psiPM = psiTherm.GetChildPsiModuleElement();
                            if (psiPM != null)
                            {
                                SaveAsPositionNumberAndDescription(sender, psiTherm);
                                // check
                                PsiModuleProperties psiPMProps = psiPM.PsiModuleProperties;
                                // A module without module properties gets a new set, added to its
                                // property list, so the name and description below have a place to
                                // go.
                                if (psiPMProps == null)
                                {
                                    psiPMProps = new PsiModuleProperties(typeof(PsiModuleElement), 0);
                                    int nReturned = psiPM.Properties.Add(psiPMProps);
                                }
                                // Name and description are filled from the detail only when empty,
                                // so values the user typed are kept.
                                if (string.IsNullOrEmpty(psiPMProps.Name))
                                {
                                    psiPMProps.Name = psiTherm.PsiProps.GenePosNum;
                                }
                                if (string.IsNullOrEmpty(psiPMProps.Description))
                                {
                                    psiPMProps.Description = psiTherm.PsiProps.GenePosName1;
                                }
                                // With a module level of 5 or more the module dialog is shown, and
                                // its result does not change the save. Below that, for example
                                // when am is 4 or -1, the module's version is cleared instead.
                                if (am >= 5)
                                {
                                    if (psiPM.ShowDialog() == DialogResult.OK)
                                    {
                                        // do nothing
                                    }
                                }
                                else
                                {
                                    psiPMProps.Version = "";
                                }
                            }
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Takes the position number and description from the name of the file being saved. For
        /// example, "A12 Window sill.qDo" splits into A12, Window and sill, giving GenePosNum "A12"
        /// and GenePosName1 "Window sill".
        /// </summary>
        private static void SaveAsPositionNumberAndDescription(DocumentCancelEventArgs sender, PsiDetailElement psiTherm)
        {
            try
            {
                // Infotext carries the target file name; without one nothing changes.
                if (!string.IsNullOrEmpty(sender.Infotext))
                {
                    string sFileName = System.IO.Path.GetFileNameWithoutExtension(sender.Infotext);
                    if (!string.IsNullOrEmpty(sFileName))
                    {
                        // Splitting on single spaces and dropping empty entries means runs of
                        // spaces create no empty tokens.
                        var x = sFileName.Split(' ').ToList().FindAll(y => !string.IsNullOrEmpty(y)).ToList();
                        List<string> sPosList = x;
                        // A name made of one word has no description part and leaves the
                        // properties unchanged.
                        if (sPosList.Count > 1)
                        {
                            string newDescription = sFileName.Replace(sPosList[0], "").TrimStart(' ');
                            if (!string.IsNullOrEmpty(newDescription))
                            {
                                // The toolbox dialog is refreshed only when one of the two values
                                // actually changes.
                                if ((psiTherm.PsiProps.GenePosNum != sPosList[0]) ||
                                    (psiTherm.PsiProps.GenePosName1 != newDescription))
                                {
                                    psiTherm.PsiProps.GenePosNum = sPosList[0];
                                    psiTherm.PsiProps.GenePosName1 = newDescription;
                                    UpdateDialogDataResult udr = bq.UpdateDialogData(false);
                                }
                            }
                        }
                    }
                }
            }
            catch 
            {
                // Fehler ignorieren...
            }
        }

        /// <summary>
        /// Runs after a document is saved. In detail mode it writes or removes the .cbq companion
        /// export; in module mode it selects the module's drawing elements and saves them as a
        /// symbol file.
        /// </summary>
        private void OnAfterSaveDocument(DocumentEventArgs sender)
        {
            try
            {
                if (sender.Document != null)
                {
                    // Selection with dragging is switched off while this handler runs and switched
                    // back on in the finally block, even after an exception.
                    sender.Document.SelectedObjectsWithDragging = false;
                }
                PsiDetailElement psiTherm = bq.FindPsiDetailElement();
                ePsiThermModus modus = psiTherm.PsiProps.Modus;
                switch (modus)
                {
                    case ePsiThermModus.psiTherm:
                        {
                            Document theDoc = sender.Document;
                            // For example, "D:\qDo\A12.qDo" becomes "D:\cbq\A12.cbq", which
                            // contains "\cbq", so the export branch runs. "D:\Details\A12.qDo"
                            // becomes "D:\Details\A12.cbq", which has no "\cbq", so nothing is
                            // written or deleted.
                            string newPath = sender.Document.DocumentFileName.Replace("qDo", "cbq");
                            if (newPath.IndexOf("\\cbq") > 0)
                            {
                                // When writeCompanionExport is false, a stale export from an earlier save is
                                // deleted, so no outdated companion file stays next to the
                                // document.
                                if (writeCompanionExport)
                                {
                                    bool bOk = ExportCurrentDrawingAsBqtFormat(newPath, theDoc);
                                }
                                else
                                {
                                    if (File.Exists(newPath))
                                    {
                                        File.Delete(newPath);
                                    }
                                }
                            }
                            break;
                        }
                    case ePsiThermModus.psiTherm_Module:
                        {
                            // The boundary is switched on and the detail redrawn before export, so
                            // the saved symbol contains it.
                            if (psiTherm.PsiProps.DrawBoundary == false)
                            {
                                psiTherm.PsiProps.DrawBoundary = true;
                                PsiDetailElement.UpdateDrawing(null, psiTherm.PsiProps);
                            }
                            // Objekt im window selektieren, in psisymbole exportieren und fenster wieder deselektieren...
                            ViewMan2D vm = Application.ActiveViewMan as ViewMan2D;
                            if (vm != null)
                            {
                                // The module, super element and boundary types are made visible so
                                // that their objects can be selected for the symbol.
                                vm.ViewVisibilities.SetBaseObjectTypeVisible(typeof(PsiModuleElement));
                                vm.ViewVisibilities.SetBaseObjectTypeVisible(typeof(SuperElementRect));
                                vm.ViewVisibilities.SetBaseObjectTypeVisible(typeof(SuperElementPoly));
                                vm.ViewVisibilities.SetBaseObjectTypeVisible(typeof(BoundaryElement));
                                // SelectObjects(null, true) is called before the selection loop
                                // and again after the save below, bracketing the objects picked
                                // here.
                                vm.ViewManDoc.SelectObjects(null, true);
                                foreach (BaseObject bo2 in vm.ViewManDoc.DocumentGroup.BaseObjectList)
                                {
                                    // Only top-level objects that are both groups and 2D views are
                                    // searched.
                                    if (bo2 is BGroup)
                                    {
                                        BView2D bview = bo2 as BView2D;
                                        if (bview != null)
                                        {
                                            foreach (BaseObject bo in bview.BaseObjectList)
                                            {
                                                IPsiThermElement ipsit = bo as IPsiThermElement;
                                                if (ipsit != null)
                                                {
                                                    // Result and display elements (iso, colour, detail,
                                                    // net, heat flow and print box) are skipped; only
                                                    // the remaining plug-in elements are selected and
                                                    // thus end up in the symbol.
                                                    if((!(ipsit is PsiIsoElement)) &&
                                                        (!(ipsit is PsiColorElement)) &&
                                                        (!(ipsit is PsiDetailElement)) &&
                                                        (!(ipsit is PsiNetElement)) &&
                                                        (!(ipsit is HeatFlowColorElement)) &&
                                                        (!(ipsit is HeatFlowIsoElement)) &&
                                                        (!(ipsit is HeatFlowArrowElement)) &&
                                                        (!(ipsit is PsiPrintBoxElement)))
                                                    vm.ViewManDoc.SelectObject(bo as BaseObject, false);
                                                }
                                            }
                                        }
                                    }
                                }
                                Document doc = sender.Document;
                                {
                                    // For example, "C:\Psi\Walls\A12.qDo" becomes
                                    // "C:\Psi\Walls\A12.isq" and splits into four parts. That
                                    // makes the folder name "Walls" and the file name "A12.isq".
                                    string destfilename = sender.Document.DocumentFileName.Replace("qDo", "isq");
                                    string[] paths = destfilename.Split(Path.DirectorySeparatorChar);
                                    string psifilename = string.Empty;
                                    // With three parts or fewer there is no parent folder name,
                                    // and no question is asked.
                                    if (paths.Length > 3)
                                    {
                                        psifilename = paths[paths.Length - 2];
                                    }
                                    string pureFileName = Path.GetFileName(destfilename);
                                    // The target folder is replaced by the symbol folder for the
                                    // module's calculation type; only the file name is kept from
                                    // the document path.
                                    destfilename = PsiModuleSymbol.GetPath(psiTherm.PsiProps.ModuleCalcType);
                                    if (psifilename != string.Empty)
                                    {
                                        // The user is asked whether the module file belongs in a
                                        // subfolder named after the document's parent folder; on
                                        // Yes that subfolder is appended.
                                        if (MessageBox.Show("Soll die Moduldatei dem Ordner " + psifilename + " zugeordnet werden?", "Zuordnung", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                                        {
                                            destfilename = System.IO.Path.Combine(destfilename, psifilename);
                                        }
                                    }
                                    {
                                        // An empty symbol folder skips the save altogether.
                                        if (destfilename != string.Empty)
                                        {
                                            // A missing folder, including a new subfolder chosen
                                            // above, is created before the save.
                                            if (!Directory.Exists(destfilename))
                                            {
                                                DirectoryInfo di = Directory.CreateDirectory(destfilename);
                                            }
                                            destfilename = System.IO.Path.Combine(destfilename, pureFileName);
                                            // The symbol is written only when the final path
                                            // contains "psisymbole" after its first character.
                                            if (destfilename.IndexOf("psisymbole") > 0)
                                            {
                                                vm.SaveSelectedObjectsAsSymbol(destfilename, null);
                                            }
                                        }
                                    }
                                    vm.ViewManDoc.SelectObjects(null, true);
                                }
                            }
                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
            finally
            {
                if (sender.Document != null)
                {
                    sender.Document.SelectedObjectsWithDragging = true;
                }
            }
        }

        /// <summary>
        /// Creates an element called name under parentNode and returns it, so the caller can add
        /// children to it. A null or empty value leaves the element without a text node.
        /// </summary>
        private static XmlNode AddNode(XmlDocument xmlDocFile, XmlNode parentNode, string name, string value)
        {
            XmlNode xmlNode = xmlDocFile.CreateElement(name);
            XmlNode xmlBkgRoot = parentNode.AppendChild(xmlNode);
            if (value != null)
            {
                if (value.Length > 0)
                {
                    XmlNode xmlText = xmlDocFile.CreateTextNode(value);
                    XmlNode xmlNode2 = xmlNode.AppendChild(xmlText);
                }
            }
            return xmlNode;
        }

        /// <summary>
        /// Writes the document to newBqtPath through DXFExport. It returns false when an exception
        /// is thrown and logged, otherwise true.
        /// </summary>
        private static bool ExportCurrentDrawingAsBqtFormat(string newBqtPath, Document theDoc)
        {
            // Given the complete file path for the new file (newBqtPath), get the attributes 
            // and write them to the new bqt file
            try
            {
                CultureInfo tmpCultureinfo = Thread.CurrentThread.CurrentCulture;
                try
                {
                    // The thread culture is set to en-US so that numbers are written with a dot as
                    // decimal separator, whatever culture the user runs.
                    Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US", false);
                    // This call exports the current drawing as a .cbq formatted file...
                    DXFExport dxfexport = new DXFExport(theDoc);
                    bool bOk = dxfexport.ExportTo(newBqtPath);
                }
                finally
                {
                    // Set back to default, after using en-US above...
                    Thread.CurrentThread.CurrentCulture = tmpCultureinfo;
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Debug);
                return false;
            }
        }

        private void OnDocumentClosed(DocumentEventArgs sender)
        {
        }

        /// <summary>
        /// Hides the grid, snap, line width and guide buttons, the tabbed and tiled window layouts,
        /// the delete and select wizards, the modification settings and the reports list. An
        /// exception is logged so that start-up goes on.
        /// </summary>
        private void InitProgramNeeds()
        {
            try
            {
                Torvolio.CyCore.Settings.ToolBarSettings.StandardBar.grid = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.StandardBar.snap = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.StandardBar.showLineWidth = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.StandardBar.showGuides = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.WindowsBar.tabbedMDI = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.WindowsBar.mdiLayoutCascade = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.WindowsBar.mdiLayoutHorizontalTile = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.WindowsBar.mdiLayoutVerticalTile = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.ModificationBar.deleteWizard = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.ModificationBar.selectWizard = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.ModificationBar.setting = eToolBarSetting.invisible;
                Torvolio.CyCore.Settings.ToolBarSettings.MainMenu.OutputMenu.ReportsMenu.lists = eToolBarSetting.invisible; // Standardausgabefenster nicht beim Start des Produktes anzeigen...
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Runs when a document is opened. It rebuilds result drawings missing from saved details,
        /// re-registers their super elements and recalculates details that have any.
        /// </summary>
        private void OnDocumentOpened(DocumentEventArgs sender)
        {
            HeatBridgesCheck();

            if (sender.Document != null)
            {
                // Removing the handler before adding it keeps one subscription when the same
                // document is opened more than once.
                sender.Document.DocumentBaseObjectModified -= OnDocBaseObjectModified;
                sender.Document.DocumentBaseObjectModified += OnDocBaseObjectModified;
            }
            try
            {
                // Only views at the top level of the document group are examined.
                IIBaseObjectEnumerator bge = sender.Document.DocumentGroup.BaseObjectList.GetEnumerator();
                while (bge.MoveNext())
                {
                    BView2D curview = bge.Current as BView2D;
                    if (curview != null)
                    {
                        PsiDetailElement psiDetail = PsiDetailElement.Find(curview.BaseObjectList);
                        if (psiDetail != null)
                        {
                            // A PsiColorElement in the view marks a detail saved with its results;
                            // without one the results are recreated and inserted into the view.
                            BaseObject BGridObject = null;
                            foreach (BaseObject bo in curview.BaseObjectList)
                            {
                                if (bo is PsiColorElement)
                                {
                                    BGridObject = bo;
                                    break;
                                }
                            }
                            if (BGridObject == null)
                            {
                                RecreateOldContentDrawing(curview.View, curview.View.ViewMap as ViewMapGeo, psiDetail, true);
                            }

                            // reload superelements
                            foreach (BaseObject bo in curview.BaseObjectList)
                            {
                                // Each super element found in the view is added to the detail's
                                // references.
                                if (bo is ISuperElement)
                                {
                                    psiDetail.AddReferenceToSuperelement(bo as BaseObject);
                                }
                            }
                            // make startupdate if necessary...
                            if (psiDetail.getSuperelementlist().Count > 0)
                            {
                                psiDetail.InitFromData(null);
                                PsiDetailElement.UpdateDrawing(null, psiDetail.PsiProps);
                            }
                        }
                    }
                }
                // make startupdate...
                toolsActivated = false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Set platform dependant tool reference
        /// </summary>
        private static void RegisterToolBox()
        {
            // Bitmap(Type, string) loads the icon as an embedded resource scoped to the namespace
            // of PsiTherm.
            string title = Strings.psithermToolbox;
            Bitmap symbol = new Bitmap(typeof(PsiTherm), "PsiTherm.ico");

            // bq is assigned before anything else here uses it. The two drawing property handlers
            // run in the order they were added, so defaults are stored before the position handler
            // runs.
            bq = new PsiThermMainCrtl();
            bq.OnChangeDrawingProperties += ChangeDrawingPropertiesSave;
            bq.OnChangeDrawingProperties += Instance_OnEventHandlerGenericPositionPropertiesChanged;
            bq.OnChangeCalculateProperties += Instance_OnEventHandlerRecalcPsi_And_OR_ClearMeshFlag;

            // create the external Toolbox window...
            ToolboxItemData itemData = new ToolboxItemData(bq, title, symbol);
            Application.MDIParent.AddToolboxItem(itemData);

            // Resume...
            switch (al)
            {
                case 1:
                    break;
                case 3:
                    break;
                case 0:
                case 2:
                case 4:
                case 5:
                    Application.MDIParent.ShowCatalogPage();
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Binds the toolbox to the detail of the view it references and brings the toolbox
        /// forward. Without a referenced view or a detail in it nothing happens, and any exception,
        /// including a null bq, is logged.
        /// </summary>
        internal static void ShowPsiThermDialog()
        {
            try
            {
                if (bq.TheViewRef == null)
                {
                    return;
                }
                PsiDetailElement psiThermClass = PsiDetailElement.Find(bq.TheViewRef.ViewMap.ViewFoil.BaseObjectList);
                if (psiThermClass == null) { return; }

                bq.SetPsiDetailPropertiesReference(psiThermClass.PsiProps, bq.TheViewRef);

                Application.MDIParent.ActivateToolboxItem(bq);
            }
            catch (Exception ex)
            {
                Logging.Log(null, "Plugin PsiTherm.ShowPsiThermDialog", ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Switches the category tools on or off. The loop starts at index 1, so the tool at index
        /// 0 keeps its state, and null entries are skipped.
        /// </summary>
        private void EnablePsiThermTools(bool enabled)
        {
            for (int toolId = 1; toolId < _gArchitectCategoryTools.CategoryTools.Count; toolId++)
            {
                ToolsData td = _gArchitectCategoryTools.CategoryTools[toolId];
                if (td != null)
                {
                    Application.MDIParent.CategoryEnableTool(td.ToolID, enabled);
                }
            }
        }

        /// <summary>
        /// Only the stack trace is logged, at debug level; nothing is shown to the user.
        /// </summary>
        public static void ExceptionMessage(object sender, Exception ex, bool assert)
        {
            Logging.Log(sender, ex.StackTrace, LoggingType.Debug);
        }

        /// <summary>
        /// Opens the position dialog prefilled with the detail's number and description. On OK both
        /// are replaced and the toolbox dialog is refreshed, so bq must exist; any other result
        /// leaves the properties unchanged.
        /// </summary>
        internal static void UserFileNameChange(PsiDetailProperties psiProps)
        {
            PosNumDescriptionDialog posNumDescDialogl = new PosNumDescriptionDialog(psiProps.GenePosNum, psiProps.GenePosName1);
            if (posNumDescDialogl.ShowDialog() == DialogResult.OK)
            {
                psiProps.GenePosNum = posNumDescDialogl.PositionNumber;
                psiProps.GenePosName1 = posNumDescDialogl.Description;
                UpdateDialogDataResult udr = bq.UpdateDialogData(false);
            }
        }

        #region IPlugIn Member
        public void Dispose()
        {
        }
        #endregion

        #region IPlugIn/IPsiTherm Member
        /// <summary>
        /// Read-only access to s_baseValue for other classes of the plug-in.
        /// </summary>
        internal static ulong CategOffset
        {
            get { return s_baseValue; }
        }

        /// <summary>
        /// Read-only access to s_boundary4108Table for other classes of the plug-in.
        /// </summary>
        internal static Boundary4108Table boundary4108
        {
            get { return s_boundary4108Table; }
        }
        /// <summary>
        /// <para><b>Description</b> of the plug-in.</para>
        /// </summary>
        /// <remarks>The description of the plug-in shows shortly what the plug-in does.</remarks>
        public string Description
        {
            get
            {
                return description;
            }
        }
        /// <summary>
        /// <para><b>Author</b> of the plugin.</para>
        /// </summary>
        /// <remarks>This is the author of the plugin.</remarks>
        public string Author
        {
            get
            {
                return author;
            }
        }
        /// <summary>
        /// <para><b>Name</b> of the plugin.</para>
        /// </summary>
        /// <remarks>The name of the plugin is also used in the product name.</remarks>
        public string Name
        {
            get
            {
                // The product name is m_s_name plus a suffix. The student flag is checked first,
                // then the edition al, the seller ao and the module level am.
                string productname;
                productname = m_s_name;
                if (Application.Version.Student)
                {
                    if (ao == UniLicId.Ineust)
                    {
                        productname += Strings.pluginNameStudentLong;
                    }
                    else
                    {
                        productname += Strings.pluginNameLong;
                    }
                }
                else
                {
                    // For example, with al 5, a seller other than UniLicId.Ineust and am 5, the
                    // name becomes m_s_name + pluginNameViewerModLong + " " + licOwnModules.
                    switch (al)
                    {
                        case 1:
                        case 3:
                            {
                                if (ao == UniLicId.Ineust)
                                {
                                    productname += Strings.pluginNameStudentLong;
                                }
                                else
                                {
                                    productname += Strings.pluginNameStudentLong;
                                }
                                break;
                            }
                        case 5:
                            {
                                if (ao == UniLicId.Ineust)
                                {
                                    productname += Strings.pluginNameViewerLong;
                                }
                                else
                                {
                                    // A level below 4 includes -1, which LicenceControlSevLock
                                    // leaves when no module level was found.
                                    if (am < 4)
                                    {
                                        productname += Strings.pluginNameViewerModLong;
                                    }
                                    else if (am == 4)
                                    {
                                        productname += Strings.pluginNameViewerModLong + " " + Strings.licBaseModules;
                                    }
                                    else if (am == 5)
                                    {
                                        productname += Strings.pluginNameViewerModLong + " " + Strings.licOwnModules;
                                    }
                                    else
                                    {
                                        productname += Strings.pluginNameViewerModLong + " " + Strings.licAdminModules;
                                    }
                                }
                                break;
                            }
                        case 2:
                            {
                                productname += Strings.pluginNameBaseLong;
                                break;
                            }
                        case 4:
                            {
                                if (ao == UniLicId.Ineust)
                                {
                                    productname += Strings.pluginNameProfisLong;
                                }
                                else
                                {
                                    // Any level of 4 or more adds licProfModules to the name.
                                    if (am < 4)
                                    {
                                        productname += Strings.pluginNameModLong;
                                    }
                                    else
                                    {
                                        productname += Strings.pluginNameModLong + " " + Strings.licProfModules;
                                    }
                                }
                                break;
                            }
                        default:
                            {
                                if (ao == UniLicId.Ineust)
                                {
                                    productname += Strings.pluginNameLong;
                                }
                                else
                                {
                                    productname += Strings.pluginNameLong;
                                }
                                break;
                            }
                    }
                }
                return productname;
            }
        }
        /// <summary>
        /// <para><b> The SToday </b>.</para>
        /// </summary>
        public string SToday
        {
            get
            {
                return m_s_versionLang;
            }
        }
        /// <summary>
        /// <para><b>Version</b> of the plugin.</para>
        /// </summary>
        /// <remarks>The version of the plugin is also used in the product version.</remarks>
        public string Version
        {
            get
            {
                return m_s_version;
            }
        }

        /// <summary>
        /// Returns Core.ApplicationID, the same value as LicenseServer.
        /// </summary>
        public string ApplicationID
        {
            get { return Core.ApplicationID; }
        }
        #endregion

        /// <summary>
        /// Just a stub, and actually, not yet used...
        /// </summary>
        private bool licenceControlPsiTherm()
        {
            return false;
        }

        /// <summary>
        /// Shows the activation request from the resources; the button pressed does not change
        /// anything.
        /// </summary>
        private static void DoIdiotSafeMessage()
        {
            DialogResult dlgResult = MessageBox.Show(ResourceHelper.GetString("licPleaseActivate"));
        }
        /// <summary>
        /// Checks the licence.
        /// </summary>
        internal bool LicenceControlSevLock(bool bDoLoading)
        {
            // Demo and viewer editions return true at once and leave al and am at whatever values
            // they held before.
            if ((Application.Version.IsDemo) || (Application.Version.IsViewer))
            {
                return true;
            }
            // The lock is started only when bDoLoading is set; IsLicensed passes false and so
            // never starts it. A negative start-up result shows the activation message and fails
            // the check.
            if (bDoLoading)
            {
                if (SevLockApi.StartUp(Core.ApplicationID) < 0)
                {
                    DoIdiotSafeMessage();
                    return false;
                }
            }
            // A student version gets edition 5 with module level 4 without asking the lock.
            if (Application.Version.Student)
            {
                al = 5;
                am = 4;
                return true;
            }
            // reset sevlock...
            al = 0;
            am = -1;
            bool bRet = SevLockHelper.IsLicensed(Core.ApplicationID, s_code, Application.Version.LicenceNumber);
            long flagBasic = SevLockHelper.UserOtherInfoL;
            // The seller is stored whether or not the licence check succeeds; Name compares it
            // with UniLicId.Ineust.
            ao = SevLockHelper.LicenseSeller;

            long flag = SevLockHelper.UserOtherInfoL;
            // The flag 27 gives edition 3, 28 gives edition 4, and 29 or 9999999 give edition 5.
            // Any other flag makes the version a demo with edition 0 and returns true whatever
            // bRet was, leaving the module level at -1.
            switch (flag)
            {
                case 27:
                    {
                        al = 3;
                        break;
                    }
                case 28:
                    {
                        al = 4;
                        break;
                    }
                case 29:
                case 9999999:
                    {
                        al = 5;
                        break;
                    }
                default:
                    {
                        al = 0;
                        Application.Version.Demo = true;
                        return true;
                    }
            }
            // The module level is asked for only when the licence check passed. For example, flag
            // 28 with module answer 21 gives al 4 and am 6, and Name then adds licProfModules.
            if (bRet)
            {
                int undernet = SevLockHelper.CheckUnderLic(Core.ApplicationID);
                // The module answer 20 gives level 5, 21 gives 6 and 29 gives 4; any other answer
                // leaves -1.
                switch (undernet)
                {
                    case 20:
                        {
                            am = 5;
                            break;
                        }
                    case 21:
                        {
                            am = 6;
                            break;
                        }
                    case 29:
                        {
                            am = 4;
                            break;
                        }
                    default:
                        {
                            break;
                        }
                }
            }
            return bRet;
        }

        public bool IsLicensed
        {
            get
            {
                // The host's activation data is read into the lock first, which can mark the
                // version as demo or student before the checks below.
                CheckDongle();
                if (Application.Version.IsDemo == false)
                {
                    // Outside demo mode, a trial count below 1 fails at once, before
                    // LicenceControlSevLock can update al and am.
                    if (SevLockHelper.TrialDaysLeft(Core.ApplicationID) < 1)
                    {
                        return false;
                    }
                }
                // In demo mode the trial count is not checked, and LicenceControlSevLock returns
                // true at once.
                return LicenceControlSevLock(false);
            }
        }

    }      // end of Plugin-Class def.
}
