/*
 * Supplies the plug-in's identity, licence state and handlers for toolbar, print and document
 * events. Licence questions go through ensureAppLicensedIfRetryLastErrorCode, which returns early
 * in demo mode, can start the security lock, and sets the static w that Name later reads. The
 * toolbar and calculate handlers branch on the event description to rebuild geometry, clear
 * results, print or redraw isotherms. Every print path ends in makePrintOut, which checks the
 * licence again and needs a calculated detail. Loading a document rebuilds missing result plots
 * and reattaches parentless super-elements before the calculation is restored; saving writes the
 * mesh and results, then copies the .dat result file.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Media;

using Brivelin.CyCore;
using Brivelin.CyCore.Printing;
using Brivelin.CyCore.Licensing;

using Brivelin.CyPlugIn;
using Brivelin.CyCore.Collections;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Win32;

using Brivelin.CyAEC;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Materials;

using Application = Brivelin.CyCore.Application;



namespace Brivelin.PlugIns.PsiTherm3D
{
	public partial class PsiTherm3D : IPlugIn, ILicenseComponent, ILicenseComponentDialog
	{
        public static Elements3D.Boundarys.Boundary4108Table3D BoundaryTypeTable4108 { get { return bx; } }

        // LICENSING AND THE PLUGIN _________________________________________________
        public string Version { get { return j; } }
        public string Author { get { return d; } }
        public string Description { get { return h; } }
        /// <summary>
        /// The text is m plus a suffix picked from the student flag, ab and w. w holds whatever the
        /// last licence check left in it. Non-student examples: w=2 with ab "EN" adds the academics
        /// suffix; w=2 with ab "DE" adds nothing; w=0 adds the standard suffix for ab's branch.
        /// </summary>
        public string Name
        {
            get
            {
                string add = m; if (Application.Version.Student)
                {
                    if (ab == "DE") add += " [Schulvers.]";																							   
                    else add += " [Student author]";
                }
                else
                {
                    // Only w values 1 to 3 take this branch; inside it a suffix is added only when
                    // ab is not "DE".
                    if (w >= 1 && w <= 3)
                    {
                        if (ab != "DE") add += " [Academics/Numerics]";
                    }
                    else if (ab == "DE") add += " [DES2.0 EN 830-2]";
                    else add += " [DIN EN 12792]";
                }
                return add;
            }
        }
        /// <summary>
        /// Empty, so calling it releases nothing.
        /// </summary>
        public void Dispose() { }
        /// <summary>
        /// The same literal is passed to SevLockApi.StartUp and SevLockHelper.IsLicensed below. If
        /// this value changes, those calls must change with it or the lock is asked about a
        /// different application.
        /// </summary>
        public string ApplicationID { get { return "BRIVELIN.psitherm3d"; } }
        static void HardlockProblemMessage()
        {
            MessageBox.Show(
                ResourceHelper.GetString("$PSITHERM3D_HT3PLOI"));
        }
        /// <summary>
        /// Demo mode returns true at once and leaves w as it was. A failed startup also returns
        /// before w is touched. Student mode sets w to 1. Otherwise w is first reset to 0 and then
        /// set from the helper's user info, even when the licence query fails. makeStartupCall is
        /// true only on the print and save paths, so only those run the lock's startup.
        /// </summary>
        internal static bool ensureAppLicensedIfRetryLastErrorCode(bool makeStartupCall)
        {
            // License DEMO VERION ..........................................................
            if (Application.Version.IsDemo) return true;

            // Check security lock..........................................................
            if (makeStartupCall)
            {
                // A negative result counts as failure; zero or a positive value lets the check
                // continue.
                if (SevLockApi.StartUp("BRIVELIN.psitherm3d") < 0)
                {
                    HardlockProblemMessage(); return false;
                }
            }

            // License STUDENT VERSION ..........................................................
            if (Application.Version.Student)
            {
                w = 1; return true;
            }

            // License NORMAL VERSION
            w = 0;
            // The result is kept until the end, so that w is still updated from the user info when
            // the query fails.
            bool licensed = SevLockHelper.IsLicensed("BRIVELIN.psitherm3d", RA, Application.Version.LicenceNumber);

            // For Test Purposes
            long testCode = SevLockHelper.UserOtherInfoL;

            // UserOtherInfoL is read only after the IsLicensed query. Example: 30 or 9999999 gives
            // w = 1; any other value, such as 12, gives w = 0.
            switch (SevLockHelper.UserOtherInfoL)
            {
                case 30:
                    { w = 1; break; }					//  PC - Mehrfachversion
                case 9999999:																
                    {  w = 1; break; }

                default:
                    {  w = 0; break; }
            }

            return licensed;
        }

        /// <summary>
        /// checkForDownGradedSoftLock runs first. Outside demo mode, fewer than one trial day left
        /// returns false without the full check. Otherwise the result comes from the licence check
        /// without a startup call, which in demo mode returns true at once.
        /// </summary>
        public bool IsLicensed
        {
            get
            {
                checkForDownGradedSoftLock();
                if (!Application.Version.IsDemo)
                    if (SevLockHelper.TrialDaysLeft(ApplicationID) < 1) return false;
                return ensureAppLicensedIfRetryLastErrorCode(false);
            }
        }
        /// <summary>
        /// Demo mode takes the count from the application version; every other mode asks the lock
        /// helper for this ApplicationID.
        /// </summary>
        public Int32 TrialDaysLeft
        {
            get
            {
                checkForDownGradedSoftLock();
                if (Application.Version.IsDemo) return Application.Version.TrialDaysLeft;
                return SevLockHelper.TrialDaysLeft(ApplicationID);
            }
        }
        /// <summary>
        /// Demo mode is never expired. Otherwise, if HasExpired returns 0, the result is the
        /// negated licence check, so an unlicensed state also counts as expired; any nonzero value
        /// means expired.
        /// </summary>
        public bool TrialExpired
        {
            get
            {
                checkForDownGradedSoftLock();
                if (Application.Version.IsDemo) return false;
                // HasExpired takes no identifier, so access for ApplicationID and RA is set up
                // just before it is called.
                SevLockHelper.InitializeAccess(ApplicationID, RA);
                if (SevLockApi.HasExpired() == 0) return !ensureAppLicensedIfRetryLastErrorCode(false);
                return true;
            }
        }
        public bool ShowLicense { get { return true; } }
        /// <summary>
        /// Without a special edition name, the licence is disabled only in demo mode. With one, it
        /// is disabled only while the base module is unlicensed.
        /// </summary>
        public bool DisabledLicense
        {
            get
            {
                if (Application.Version.SpecialEditionName == null)
                {
                    if (Application.Version.IsDemo) return true;
                    return false;
                }
                else
                {
                    if (!Application.Version.BaseModulIsLicensed) return true;
                    return false;
                }
            }
        }
        public Int32 ReadLicenseFile(string path)
        {
            try { return 1; } 
            catch (Exception e) { Logging.Log(this, e.StackTrace, LoggingType.Error); return 0; }
        }

        /// <summary>
        /// Access is initialized for this ApplicationID before the API's last error is read, and
        /// the value is cast to Int32.
        /// </summary>
        public Int32 LastErrorCode
        {
            get
            {
                bool bInit = SevLockHelper.InitializeAccess(ApplicationID, RA);
                return (Int32)SevLockApi.LastErrorCode();


            }
        }


        /// <summary>
        /// Handles two event descriptions. Construct-solid needs the main control with a view and
        /// detail properties; the rebuild then runs ConstructSolidGeometry on each child of the
        /// detail from checkForPsiDetail3DElement. A plain click redraws the detail from the
        /// control's view and properties. Any exception is logged here and not passed on.
        /// </summary>
        private static void Raw_CheckDetailToolbarResult(PsiEventArgs ea)
        {
            try
            {
                if (ea.description == ePsiEventArgsDescription.eClickedConstructSolidGeometrie)
                {
                    var parameter = ea.data as Forms.PsiTherm3DMainCrtl;
                    if (parameter != null && parameter.TheViewRef != null && parameter.PsiDetailProps != null)
                    { 
                        Elements3D.PsiDetail3DElement detail = checkForPsiDetail3DElement();
                        if(detail != null)
                        {
                            foreach (Brivelin.CyAEC.Elements.AECElement aecelement in detail.Children)
                                aecelement.ConstructSolidGeometry();
                        }
                    }
                }
                if (ea.description == ePsiEventArgsDescription.eClicked)
                {
                    var parameter = ea.data as Forms.PsiTherm3DMainCrtl;
                    if (parameter != null && parameter.TheViewRef != null)
                    {
                        if (parameter.PsiDetailProps != null)
                        {
                            IView view = parameter.TheViewRef;
                            Elements3D.PsiDetail3DProperties detailProperties = parameter.PsiDetailProps;
                            Elements3D.PsiDetail3DElement.UpdateDrawing(view, detailProperties);
                        }
                    }
                }
            }
            catch (Exception ex) { Logging.Log(null, "PsiDetail3DProperties", ex, LoggingType.Error); }
        }
        /// <summary>
        /// Dispatches on the event description to clear results, clear the mesh, print, or change
        /// the isotherm spacing. Each branch looks up the detail or control itself, and any
        /// exception not caught inside a branch is logged under this method's name.
        /// </summary>
        private static void Raw_CheckCalculateResult(PsiEventArgs ea)
        {
            try
            {
                if (ea.description == ePsiEventArgsDescription.eClickedAndClearCalculate)
                {
                    Elements3D.PsiDetail3DElement detail = checkForPsiDetail3DElement();
                    if (detail != null && detail.DataMacroMesh != null)
                    {
                        // An empty heatFlows list means nothing has been calculated, so nothing is
                        // cleared. With zero flows, the glass boundary and the results stay as
                        // they are.
                        if (detail.DataMacroMesh.heatFlows.Count > 0)
                        {
                            detail.ClearBoundaryGlasKerb();
                            detail.ClearCalc();
                        }
                    }
                }
                if (ea.description == ePsiEventArgsDescription.eClickedAndClearMesh)
                {
                    Elements3D.PsiDetail3DElement detail = checkForPsiDetail3DElement();

                    if (detail != null && detail.DataMacroMesh != null)
                    {
                        // The mesh is cleared only when it has coordinates, and the results go
                        // with it because they were computed on that mesh.
                        if (detail.DataMacroMesh.coords.Count > 0)
                        {
                            detail.ClearMesh();
                            detail.ClearCalc();
                        }
                    }

                }

                if (ea.description == ePsiEventArgsDescription.eClickedPrintOut)
                {
                    // Unlike the other branches, the control comes from ea.sender and ea.data
                    // holds the print order key.
                    var parameter = ea.sender as Forms.PsiTherm3DMainCrtl;
                    var printOut = ea.data as string;

                    makePrintOut(parameter, printOut);

                }
                if (ea.description == ePsiEventArgsDescription.eClickedChangeIsoThermDistance)
                {
                    // Failures in this branch are swallowed here, so the outer catch never logs
                    // them.
                    try
                    {
                        var parameter = ea.data as Forms.PsiTherm3DMainCrtl;
                        if (parameter != null && parameter.TheViewRef != null && parameter.PsiDetailProps != null)
                        {
                            IView view = parameter.TheViewRef;
                            // Only a 2D view map has the plot element looked up below; any other
                            // map skips the redraw.
                            ViewMap2D m = view.ViewMap as ViewMap2D;
                            if (m != null)
                            {
                                Elements3D.Plot2DElement e = Elements3D.Plot2DElement.GetPlot2DElementFromList(m.ViewFoil.BaseObjectList);
                                if (e != null)
                                {
                                    e.ChangeValueDistances(m.ViewMan2D);
                                    Elements3D.PsiDetail3DElement.UpdateDrawing(view, parameter.PsiDetailProps);
                                }
                            }
                        }
                    }
                    catch { }
                }




            }
            catch (Exception ex) { Logging.Log(null, "PsiCommionsCore2 - Raw_CheckCalculateResult", ex, LoggingType.Error); }
        }

        /// <summary>
        /// The licence check runs with the startup call on every print. A missing order, control,
        /// view or detail properties returns silently with no message.
        /// </summary>
        private static void makePrintOut(Forms.PsiTherm3DMainCrtl parameter, string printOrder)
        {
            if (!ensureAppLicensedIfRetryLastErrorCode(true)) return;
            if (printOrder != null)
            {
                if (parameter != null)
                {
                    if (parameter.TheViewRef != null)
                    {
                        if (parameter.PsiDetailProps != null)
                        {
                            // Check if adress Data is set
                            ProjectPlannerAdressData Adress = null;
                            Elements3D.PsiDetail3DElement detail = checkForPsiDetail3DElement();
                            // A missing detail and an uncalculated one are handled alike: the user
                            // gets a message and nothing is printed.
                            if (detail == null || !detail.IsCalculated())
                            {
                                DialogResult result = MessageBox.Show(ResourceHelper.GetString("$PSITHERM3D_DRAUF_GIBT_ES_KEINE_WAERMEBRUECKENBERECHNUNG"));
                                return;
                            }
                            if (detail != null)
                                Adress = detail.Document.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;
                            // If the address has no office line, a clone is edited. Its values are
                            // copied back only on OK, so Cancel leaves the stored address
                            // unchanged and printing still goes on.
                            if (Adress != null)
                                if (Adress.OfficeLine.Length < 1)
                                {
                                    var fa = Adress.Clone() as ProjectPlannerAdressData;
                                    if (fa.ShowDialog() == DialogResult.OK) Adress.CopyValuesFrom(fa);
                                }


                            PsiPrintSettings printSetting = new PsiPrintSettings(parameter);
                            // The order is matched against resource keys. Example:
                            // "$PSITHERM3D_DRUCKENISO" calls PrintIsoModel. An unknown key prints
                            // nothing, though the address dialog may already have been shown.
                            switch (printOrder)
                            {
                                case "$PSITHERM3D_DRUCKEREINRICHTEN":
                                    {
                                        printSetting.Print();
                                        break;
                                    }
                                case "$PSITHERM3D_DRUCKENALLES":
                                    {
                                        printSetting.PrintAll();
                                        break;
                                    }
                                case "$PSITHERM3D_DRUCKENMODELL":
                                    {
                                        printSetting.PrintModel();
                                        break;
                                    }
                                case "$PSITHERM3D_DRUCKENISO":
                                    {
                                        printSetting.PrintIsoModel();
                                        break;
                                    }

                            }
                        }
                    }
                }
            }
        }






        /// <summary>
        /// For a 2D map, the printout-type dialog opens with the previous choice, MA, which is then
        /// updated. Choice 0 returns with returnValueAbort false, so the host's own print is not
        /// aborted. Any other choice runs the special print. For a 3D map, the special print runs
        /// and its errors are ignored. Every path except choice 0 reaches the final line and sets
        /// the abort flag, including a cancelled dialog and other map types.
        /// </summary>
        void Raw_SpecialPrintCommandAction(PrintViewEventArgs e)
        {
            if (e.data is Brivelin.CyCore.ViewMap2D)
            {
                var fd = new Forms.AskPrintoutType(MA);
                if (fd.ShowDialog() == DialogResult.OK)
                {
                    MA = fd.ChooseIndex;
                    if (fd.ChooseIndex == 0)
                    {
                        e.returnValueAbort = false; return;
                    }
                    else
                    {
                        printViewActionSpecial(e.data as Brivelin.CyCore.IView);
                    }
                }
            }
            else if (e.data is Brivelin.CyCore.ViewMap3D)
            {

                try
                {
                    printViewActionSpecial(e.data as Brivelin.CyCore.IView);
                }
                catch (Exception) { }
            }

            e.returnValueAbort = true;

        }
        void Raw_PrintPage(object sender, PrintEventArgs args)
        {
        }

        
        
        
        /// <summary>
        /// The view argument is not used. The print goes through makePrintOut with bw and the
        /// printer-setup order key, so it gets the same licence and calculation checks. Errors are
        /// logged with their stack trace.
        /// </summary>
        private void printViewActionSpecial(IView view)
        {
			
            try
                {
                    makePrintOut(bw,"$PSITHERM3D_DRUCKEREINRICHTEN");
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex.StackTrace, LoggingType.Error);
                }
            
			
			
        }

        // Material database ________________________________________________________
        private void editMaterialDatabase(IView view)
        {
            try
            {
                // Opens modally over the MDI window; exceptions are logged with their stack trace
                // only.
                DialogResult result = new EditMaterialDatabaseDialog().ShowDialog(Application.MDIWindow);
            }
            catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
        }
        private void exportUserMaterials(IView view)
        {
            try
            {
                // Exceptions are logged and not passed on to the caller.
                AECMaterialDatabase.ExportUserMaterials();
            }
            catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
        }
        private void importUserMaterials(IView view)
        {
            try
            {
                // Exceptions are logged and not passed on to the caller.
                AECMaterialDatabase.ImportUserMaterials();
            }
            catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
        }

        // Import of C1WB files _____________________________________________________
        private void importC1WBFile(IView view)
        {
            // A null view returns at once, before any dialog is shown.
            if (view != null)
            {
                OpenFileDialog dialog = new OpenFileDialog();
                dialog.Filter = "C1WB (*.*)|*.*";
                // The dialog opens at the document register's last used path when the register,
                // its paths and that path are all set.
                IORegister register = IOManager.IORegistry[CyFileType.Document];
                if (register != null && register.DefaultPaths != null)
                {
                    if (register.DefaultPaths.LastUsedPath != null)
                        dialog.InitialDirectory = register.DefaultPaths.LastUsedPath;
                }
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    if (!File.Exists(dialog.FileName)) return;
                    try
                    {
                        V2D.C1WBImporter importer = new V2D.C1WBImporter(view, dialog.FileName);
                        // Versions below 2 get a message instead. An unreadable version may
                        // instead throw WrongFileVersionException, which is handled below.
                        if (importer.FoundVersion >= 2)
                        {
                            Forms.ImportC1WBSettingsDilaog settings = new Forms.ImportC1WBSettingsDilaog();
                            // Cancelling the settings dialog returns before any element is
                            // created.
                            if (settings.ShowDialog() != DialogResult.OK) return;
                            double thickness = settings.ElementThickness;
                            int plane = settings.InsertionPlane;
                            BaseObjectCollList elements = importer.CreateSuperSlabElementsFromFile(plane, thickness);
                            if (elements.Count > 0)
                            {
                                // Without a detail nothing is inserted, even when elements were
                                // read. Elements that are not AECElement are still inserted but
                                // not made children of the detail.
                                Elements3D.PsiDetail3DElement detail = checkForPsiDetail3DElement();
                                if (detail != null)
                                {
                                    foreach (BaseObject element in elements)
                                    {
                                        if (element is AECElement)
                                            detail.AddChildElement(element as AECElement, false);
                                    }
                                    // The whole list goes in as one insert, labelled with the
                                    // import resource text.
                                    view.Document.Insert(elements, view.ActiveFoil, ResourceHelper.GetString("$PSITHERM3D_IMPORT_C1WB"));
                                }
                            }
                        }
                        else
                        {
                            MessageBox.Show(string.Format(ResourceHelper.GetString("$PSITHERM3D_C1WB_VERSION_NOT_SUPPORTED"), Environment.NewLine), ResourceHelper.GetString("$PSITHERM3D_TITLE"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                    }
                    catch (V2D.C1WBImporter.WrongFileVersionException ex)
                    {
                        // The exception's own message is shown to the user.
                        DialogResult result = MessageBox.Show(ex.Message, ResourceHelper.GetString("$PSITHERM3D_TITLE"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    catch (Exception ex)
                    {
                        // Only the message is logged, not the stack trace.
                        Logging.Log(this, "importC1WBFile", ex.Message, LoggingType.Error);
                    }
                }
            }
        }

        // Document handling ________________________________________________________
        private void setCursor(Cursor cursor)
        {
            // Exceptions are ignored, for example when no view map is active.
            try
            {
                Application.ActiveViewMap.ViewForm.Cursor = cursor;
            }
            catch { }
        }

        /// <summary>
        /// bw is disabled while the document is rebuilt and enabled again in the finally block,
        /// even when an exception occurs.
        /// </summary>
        private void documentLoaded(DocumentEventArgs e)
        {
            try
            {
                setCursor(Cursors.WaitCursor);
                if (bw != null)
                    bw.Enabled = false;
                checkForPsiCollisionElement();
                // Stays true unless a section view had no Plot2DElement and had its plot
                // recreated. RestoreCalculation receives this flag.
                bool plotsFound = true;
                try
                {
                    foreach (object item in e.Document.Views)
                    {
                        IView view = item as IView;
                        // Only views whose ViewMan is a ViewManSection are checked for a result
                        // plot.
                        if (view != null && view.ViewMap.ViewMan is ViewManSection)
                        {
                            BView2D foil = view.ViewMap.ViewFoil as BView2D;
                            if (foil != null)
                            {
                                Elements3D.Plot2DElement plot = null;
                                foreach (BaseObject obj in foil.BaseObjectList)
                                {
                                    plot = obj as Elements3D.Plot2DElement;
                                    if (plot != null) break;
                                }
                                // Net, colour and iso elements are removed before the plot is
                                // recreated, so none are left without a plot.
                                if (plot == null)
                                {
                                    foil.BaseObjectList.RemoveByType(typeof(Elements3D.PsiNetElement), false);
                                    foil.BaseObjectList.RemoveByType(typeof(Elements3D.PsiColorElement), false);
                                    foil.BaseObjectList.RemoveByType(typeof(Elements3D.PsiIsoElement), false);
                                    createResultPlot(view, view.ViewMap as ViewMapGeo, findPsiDetail3DElement(e.Document), true);
                                    plotsFound = false;
                                }
                            }
                        }
                    }
                }
                catch { }
                try
                {
                    // A second pass walks each group's stories and adds every super-element on a
                    // story's current foil that has no ParentDetail yet to the detail.
                    Elements3D.PsiDetail3DElement detailToFill = findPsiDetail3DElement(e.Document);
                    if (detailToFill != null)
                    {
                        foreach (object item in e.Document.DocumentGroup.BaseObjectList)
                        {
                            if (item is BGroup)
                            {
                                BGroup group = item as BGroup;
                                if (group != null)
                                {
                                    foreach (BaseObject groupObject in group.BaseObjectList)
                                    {
                                        BStory story = groupObject as BStory;
                                        if (story != null)
                                        {
                                            foreach (BaseObject storyObject in story.CurrentFoil.BaseObjectList)
                                            {
                                                if (storyObject is Elements3D.ISuperElement3D && ((Elements3D.ISuperElement3D)storyObject).ParentDetail == null)
                                                    detailToFill.AddChildElement(storyObject as AECElement, false);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch { }
                // The detail is looked up again after the passes above, whose errors were
                // swallowed.
                Elements3D.PsiDetail3DElement detail = findPsiDetail3DElement(e.Document);
                if (detail != null)
                {
                    // Children are refreshed before Reconstruct, and the detail is removed from
                    // and reinserted into the view managers before the calculation is restored.
                    detail.RefreshChildren(false);
                    setCursor(Cursors.WaitCursor);
                    detail.Reconstruct(true);
                    setCursor(Cursors.WaitCursor);
                    detail.Document.ViewManRemove(detail, false);
                    setCursor(Cursors.WaitCursor);
                    detail.Document.ViewManInsert(detail, false);
                    setCursor(Cursors.WaitCursor);
                    detail.RestoreCalculation(plotsFound);
                    SystemSounds.Beep.Play();
                    SystemSounds.Beep.Play();
                }
            }
            catch (Exception ex)
            {
                // Only the message is logged; the finally block still resets the cursor and
                // enables bw.
                Logging.Log(this, ex.Message);
            }
            finally
            {
                setCursor(Cursors.Default);
                if (bw != null)
                    bw.Enabled = true;
            }
        }
        private void documentClosing(DocumentCancelEventArgs e)
        {
        }
        private void documentSaving(DocumentCancelEventArgs e)
        {
        }
        /// <summary>
        /// The licence is checked with a startup call. A missing detail, mesh or node list means
        /// nothing is saved.
        /// </summary>
        private void documentSaved(DocumentEventArgs e)
        {
            if (!ensureAppLicensedIfRetryLastErrorCode(true)) return;
            Elements3D.PsiDetail3DElement detail = findPsiDetail3DElement(e.Document);
            if (detail != null)
            {
                if (detail.mesh3D == null) return;
                if (detail.mesh3D.Nodes.Count < 1) return;
                // The mesh is saved before the results; the first failure shows a message and
                // stops the save.
                if (!detail.SaveMesh(false))
                {
                    MessageBox.Show(ResourceHelper.GetString("$PSITHERM3D_SAVE_FAILED"));
                    return;
                }
                if (!detail.SaveResults(false))
                {
                    DialogResult result = MessageBox.Show(ResourceHelper.GetString("$PSITHERM3D_SAVE_FAILED"));
                    return;
                }
                // Example: a path ending in "r.tmp" becomes "r.dat". The copy from the path
                // returned for true to the path returned for false overwrites the target, and any
                // copy error is ignored.
                string sourcePath = detail.GetResultFilePath(true);
                string targetPath = detail.GetResultFilePath(false);
                sourcePath = sourcePath.Replace(".tmp", ".dat");
                targetPath = targetPath.Replace(".tmp", ".dat");
                if (File.Exists(sourcePath))
                {
                    try
                    {
                        File.Copy(sourcePath, targetPath, true);
                    }
                    catch { }
                }
            }
        }

        private void windowPositionChanging(System.ComponentModel.CancelEventArgs e)
        {

        }



        /// <summary>
        /// Points bw at the current detail's properties and the given view. Any exception is
        /// ignored, including the one thrown when bw is null.
        /// </summary>
        internal static void preferencesChanged(CyCore.IView processIView)
        {

            try
            {
                var detail = checkForPsiDetail3DElement(); 
                if(detail != null)
                {
                    bw.SetPsiDetailPropertiesReference(detail.DetailProps, processIView);
                }
            }
            catch { }

        }
    }
}
