/*
 * Builds the printed report and the report-designer session for the active 3D detail, using the
 * ListLabel component owned by the main control. The constructor sets the report language, builds
 * the two watermark strings, reads the project address objects and the optional logo, and hooks
 * the page event. That event then feeds the gathered values to the report as variables.
 * PrintReport and DesignReport both gather print items (one per detail that has print views),
 * resolve a template file per calculation type and culture, and bind the items to the report. The
 * static CreatePicture renders a view into a bitmap with per-picture-type visibility, and changes
 * the detail and plot properties only for the duration of the render.
 */
using System.Collections.Generic;
using evrilix.Reporting;
using Brivelin.CyAEC;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Text;
using Brivelin.CyCore.V2D;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Win32;
using Brivelin.PlugIns.PsiTherm3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Boundarys;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Superelements;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Text;
using Brivelin.PlugIns.PsiTherm3D.Forms;
using Brivelin.PlugIns.PsiTherm3D.MathTools.VisibleSurfaceDetection;
using Brivelin.PlugIns.PsiTherm3D.V2D;
using Brivelin.PlugIns.PsiTherm3D.Views;

#pragma warning disable 1591

namespace Brivelin.PlugIns.PsiTherm3D.Printout
{
    /// <summary>
    /// Report driver around a ListLabel instance. Each instance captures the active detail and its
    /// address objects once, at construction, and uses them later when pages are defined.
    /// </summary>
    internal class PsiTherm3DReport
    {
        /// <summary>
        /// Both texts are static and rebuilt by every constructor call. CreatePicture is static and
        /// reads WatermarkText, so it sees whatever text the most recently constructed report
        /// built.
        /// </summary>
        internal static string WatermarkText = "";
        internal static string DemoWatermarkText = "";
        public PsiTherm3DMainCrtl MainCtrl;
        public ListLabel Report;
        /// <summary>
        /// Looked up from the detail's document when the report is created. Stays null when there
        /// was no active detail, or when the document holds no object of that type.
        /// </summary>
        private ProjectSiteAdressData siteAddress;
        private ProjectPlannerAdressData plannerAddress;
        private PsiDetail3DElement detail;
        /// <summary>
        /// Filled only when PsiTherm3D.Options contains the logo option. Otherwise UseLogo and
        /// HasLogo keep the PrintLogoInfo defaults and Logo is not loaded.
        /// </summary>
        private PrintLogoInfo logoInfo = new PrintLogoInfo();
        /// <summary>
        /// Name of the report variable that carries licenceCompany. It is resolved once per
        /// instance from the string pool.
        /// </summary>
        private string licenceVariableName = StringPool.Get(27555);
        private string licenceCompany = "";

        /// <summary>
        /// Wires this report to the main control's ListLabel and captures the state that
        /// OnAutoDefineNewPage needs later. The active detail is read here and not again, so
        /// switching details afterwards needs a new report instance.
        /// </summary>
        public PsiTherm3DReport(PsiTherm3DMainCrtl mainCtrl) 
        { MainCtrl = mainCtrl; Report = mainCtrl.listLabel1;
            // German is used only when the current UI culture name contains the pooled substring;
            // every other culture gets English.
            if (System.Windows.Forms.Application.CurrentCulture.Name.IndexOf(StringPool.Get(27582)) >= 0) { Report.Language = LlLanguage.German; } else { Report.Language = LlLanguage.English; }
            licenceCompany = Application.Version.LicenceCompany;
            // Each text is reset to empty and then concatenated from pooled pieces. Repeated
            // construction therefore rebuilds the texts rather than growing them.
            WatermarkText = ""; WatermarkText += StringPool.Get(27589); WatermarkText += StringPool.Get(27592); WatermarkText += StringPool.Get(27595); WatermarkText += StringPool.Get(12974);
            DemoWatermarkText = ""; DemoWatermarkText += StringPool.Get(27589); DemoWatermarkText += StringPool.Get(27598); DemoWatermarkText += StringPool.Get(27601); DemoWatermarkText += StringPool.Get(27604); DemoWatermarkText += StringPool.Get(27607); DemoWatermarkText += StringPool.Get(27598); DemoWatermarkText += StringPool.Get(27610); DemoWatermarkText += StringPool.Get(27613); DemoWatermarkText += StringPool.Get(27616); DemoWatermarkText += StringPool.Get(27604); DemoWatermarkText += StringPool.Get(27619);
            // The handler is removed before it is added because several report instances can share
            // the same ListLabel from the main control. Without the removal, each construction
            // would add another subscription, and page variables would be registered once per
            // subscription.
            Report.AutoDefineNewPage -= new AutoDefineNewPageHandler(OnAutoDefineNewPage);
            Report.AutoDefineNewPage += new AutoDefineNewPageHandler(OnAutoDefineNewPage);
            // Can be null. The address fields then stay null, and the page handler's first
            // variable access throws into its own catch.
            detail = PsiTherm3D.GetActiveDetail();
            if (detail != null)
            { siteAddress = ((BaseObject)detail).Document.DataObjects.GetTypedObject(typeof(ProjectSiteAdressData)) as ProjectSiteAdressData;
                plannerAddress = ((BaseObject)detail).Document.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;
            }
            // Options is searched as text. The logo is loaded from an embedded resource next to
            // the PsiTherm3D type.
            if (PsiTherm3D.Options != null)
            { if (PsiTherm3D.Options.IndexOf(StringPool.Get(27622)) >= 0)
                { logoInfo.UseLogo = true;
                    // A missing or unreadable resource throws. The catch marks HasLogo false but
                    // leaves UseLogo true, so the template still receives the intent to use a
                    // logo.
                    try { logoInfo.Logo = new System.Drawing.Bitmap(typeof(PsiTherm3D), StringPool.Get(27637));
                        logoInfo.HasLogo = logoInfo.Logo != null;
                    }
                    catch (System.Exception ex) { logoInfo.HasLogo = false; Logging.Log(this, ex.StackTrace, LoggingType.Error); }
                }
            }
        }

        /// <summary>
        /// Called by ListLabel when a new page is defined. It publishes the site address, office
        /// line, region, logo data, page numbering settings and licence company as report variables
        /// for the template to reference.
        /// </summary>
        private void OnAutoDefineNewPage(object sender, AutoDefineNewPageEventArgs e)
        {
            // Any failure here, such as a null siteAddress, plannerAddress or detail, stops the
            // remaining variable registrations. It is logged and shown as a single message box
            // rather than aborting the print.
            try
            { Report.Variables.Add(StringPool.Get(26840), siteAddress.Title);
                Report.Variables.Add(StringPool.Get(26875), siteAddress.Name);
                Report.Variables.Add(StringPool.Get(26908), siteAddress.Street1);
                Report.Variables.Add(StringPool.Get(26947), siteAddress.Street2);
                Report.Variables.Add(StringPool.Get(26986), siteAddress.Town);
                Report.Variables.Add(StringPool.Get(27019), siteAddress.Remarks);
                // Office line precedence: for a student version, the licence company; otherwise a
                // fixed office line, when it has more than one character; otherwise the planner
                // address's office line.
                if (Application.Version.Student) { Report.Variables.Add(StringPool.Get(27058), Application.Version.LicenceCompany); }
                else if (SevLockHelper.FixOfficeLine != null && SevLockHelper.FixOfficeLine.Length > 1) { Report.Variables.Add(StringPool.Get(27058), SevLockHelper.FixOfficeLine); }
                else
                { Report.Variables.Add(StringPool.Get(27058), plannerAddress.OfficeLine);
                }
                Report.Variables.Add(StringPool.Get(27103), PsiTherm3D.BoundaryTypeTable4108.region);
                Report.Variables.Add(StringPool.Get(27140), logoInfo.Logo);
                Report.Variables.Add(StringPool.Get(27211), logoInfo.HasLogo);
                Report.Variables.Add(StringPool.Get(27266), logoInfo.UseLogo);
                // Page numbering comes from the detail captured in the constructor. These values
                // reflect what PrintReport wrote back from the dialog, because both refer to the
                // same DetailProps object when the active detail has not changed.
                Report.Variables.Add(StringPool.Get(27327), detail.DetailProps.PrintStartNumber);
                Report.Variables.Add(StringPool.Get(27376), detail.DetailProps.PrintPageUnitText);
                Report.Variables.Add(licenceVariableName, licenceCompany);
            }
            catch (System.Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(20223))); }
        }

        /// <summary>
        /// Builds the template path from the first default template directory, an optional culture
        /// subfolder and a file name chosen by calculation type. Returns null, after telling the
        /// user the full path, when that file does not exist.
        /// </summary>
        private string GetProjectFile()
        {
            // Only the first configured default path for templates is used. A registry entry with
            // no default paths throws here.
            string text = Brivelin.PrilaZo.IO.IOManager.IORegistry[Brivelin.PrilaZo.IO.CyFileType.Template].DefaultPaths[0].Path;
            PsiDetail3DElement psiDetail3DElement = PsiTherm3D.GetActiveDetail();
            string text2;
            // The fValue calculation type selects one template name; every other calculation type
            // shares the other.
            if (psiDetail3DElement.DetailProps.CalcType == ePsiTherm3DTypeOfCalculation.fValue)
            {
                text2 = StringPool.Get(27460);
            }
            else
            {
                text2 = StringPool.Get(27427);
            }
            // For example, with culture name "fr-FR" the path becomes base\fr-FR\name. For the one
            // culture name matching the pooled value, the template is taken directly from the base
            // folder.
            string name = System.Windows.Forms.Application.CurrentCulture.Name;
            if (name != StringPool.Get(27493))
            {
                text = System.IO.Path.Combine(text, name);
            }
            text = System.IO.Path.Combine(text, text2);
            if (!System.IO.File.Exists(text))
            {
                System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(25866)) + text + StringPool.Get(1) + ResourceHelper.GetString(StringPool.Get(23663)));
                return null;
            }
            return text;
        }

        /// <summary>
        /// Interactive print: it validates that a detail exists, offers to generate missing print
        /// views, lets the user adjust print options in a dialog, and then prints through the
        /// resolved template. The order matters because GetPrintItems only includes details that
        /// have print views at the time it runs.
        /// </summary>
        public void PrintReport()
        {
            try
            {
                PsiDetail3DElement psiDetail3DElement = PsiTherm3D.GetActiveDetail();
                // Without an active detail there is nothing to print. The same message is reused
                // below when no print items result.
                if (psiDetail3DElement == null)
                {
                    System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(25120)));
                    return;
                }
                // No print views: the user may generate them from the detail's view definitions.
                // Declining falls through to the dialog, but GetPrintItems will then find no views
                // and stop with the "nothing to print" message.
                if (psiDetail3DElement.GetPrintViews().Count < 1)
                {
                    if (System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(25151)), ResourceHelper.GetString(StringPool.Get(25097)), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
                    {
                        ViewGenerator.CreateViews(psiDetail3DElement.GetViewDefinitions());
                        // Views were created, so the user is asked once more whether to go on. If
                        // creation produced no views, the code continues without asking and later
                        // stops at the empty item list.
                        if (psiDetail3DElement.GetPrintViews().Count > 0)
                        {
                            if (System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(25208)), ResourceHelper.GetString(StringPool.Get(25097)), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Asterisk) != System.Windows.Forms.DialogResult.Yes)
                            {
                                return;
                            }
                        }
                    }
                }
                // The dialog is seeded from the detail's stored print settings. They are written
                // back only when the user confirms, so cancelling leaves DetailProps untouched.
                PsiPrintoutDlg3D psiPrintoutDlg3D = new PsiPrintoutDlg3D();
                psiPrintoutDlg3D.PrintWithDataSheet = psiDetail3DElement.DetailProps.PrintWithDataSheet;
                psiPrintoutDlg3D.PrintWithInputData = psiDetail3DElement.DetailProps.PrintWithInputData;
                psiPrintoutDlg3D.PrintWithCalcProtocol = psiDetail3DElement.DetailProps.PrintWithCalcProtocol;
                psiPrintoutDlg3D.PrintStartNumber = psiDetail3DElement.DetailProps.PrintStartNumber;
                psiPrintoutDlg3D.PrintPageUnitText = psiDetail3DElement.DetailProps.PrintPageUnitText;
                psiPrintoutDlg3D.ShowDialog();
                if (!psiPrintoutDlg3D.ContinueToPrint)
                {
                    return;
                }
                // Stored before printing, so OnAutoDefineNewPage reads the start number and page
                // unit text just chosen in the dialog.
                psiDetail3DElement.DetailProps.PrintWithDataSheet = psiPrintoutDlg3D.PrintWithDataSheet;
                psiDetail3DElement.DetailProps.PrintWithInputData = psiPrintoutDlg3D.PrintWithInputData;
                psiDetail3DElement.DetailProps.PrintWithCalcProtocol = psiPrintoutDlg3D.PrintWithCalcProtocol;
                psiDetail3DElement.DetailProps.PrintStartNumber = psiPrintoutDlg3D.PrintStartNumber;
                psiDetail3DElement.DetailProps.PrintPageUnitText = psiPrintoutDlg3D.PrintPageUnitText;
                List<PsiTherm3DItem> list = GetPrintItems();
                if (list.Count < 1)
                {
                    System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(25120)));
                    return;
                }
                // The template path is resolved after the item check, so a missing template is
                // only reported when there is something to print.
                string text = GetProjectFile();
                Report.SetDataBinding(list, string.Empty);
                // AsVariables exposes the fields of the bound master item as variables.
                // AutoProjectFile and the explicit file argument both point at the same resolved
                // template.
                Report.AutoMasterMode = LlAutoMasterMode.AsVariables;
                Report.LicensingInfo = StringPool.Get(27504);
                Report.AutoProjectFile = text;
                Report.Print(LlProject.List, text, false);
                // Runs after Print returns and only if no exception was thrown. Cancelled print
                // paths above never reset the calculation results.
                psiDetail3DElement.ResultsPsiCalc.ResetAfterPrint();
            }
            catch (System.Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(20223))); }
        }

        /// <summary>
        /// Opens the report designer on the same template and data binding as PrintReport. It skips
        /// the view generation prompt and the options dialog, and only requires that some print
        /// items exist.
        /// </summary>
        public void DesignReport()
        {
            // The read-only object list is concatenated from pooled pieces and added as a single
            // entry to the designer workspace.
            string readOnlyObjects = StringPool.Get(27515);
            readOnlyObjects += StringPool.Get(27522);
            readOnlyObjects += StringPool.Get(27533);
            readOnlyObjects += StringPool.Get(27542);
            // The designer needs bound data to show fields, so an empty item list stops here with
            // the same message as printing.
            List<PsiTherm3DItem> list = GetPrintItems();
            if (list.Count < 1)
            {
                System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(StringPool.Get(25120)));
                return;
            }
            string text = GetProjectFile();
            Report.SetDataBinding(list, string.Empty);
            Report.AutoMasterMode = LlAutoMasterMode.AsVariables;
            Report.LicensingInfo = StringPool.Get(27504);
            Report.DesignerWorkspace.ReadOnlyObjects.Add(readOnlyObjects);
            Report.Design(StringPool.Get(13347), LlProject.List, text, false);
        }

        /// <summary>
        /// Wraps the active detail and the main control's view reference into a one-entry list for
        /// CreatePrintItems. Any exception, for instance from a null active detail, yields an empty
        /// list, which callers treat as "nothing to print".
        /// </summary>
        private List<PsiTherm3DItem> GetPrintItems()
        {
            try
            {
                PsiDetail3DElement psiDetail3DElement = PsiTherm3D.GetActiveDetail();
                List<PrintDetailEntry> list = new List<PrintDetailEntry>();
                list.Add(new PrintDetailEntry(psiDetail3DElement, this.MainCtrl.TheViewRef));
                return CreatePrintItems(list, psiDetail3DElement.DetailProps);
            }
            catch
            {
                // Errors are swallowed without logging here. Logging happens only inside
                // CreatePrintItems.
                return new List<PsiTherm3DItem>();
            }
        }

        public void Prepare()
        {
        }

        public void Release()
        {
        }

        /// <summary>
        /// Turns print entries into report items. Each entry whose detail has at least one print
        /// view becomes one PsiTherm3DItem, and entries without views are skipped. Every item
        /// shares the same detailProps instance passed in, not its own detail's properties.
        /// </summary>
        public List<PsiTherm3DItem> CreatePrintItems(List<PrintDetailEntry> entries, PsiDetail3DProperties detailProps)
        {
            List<PsiTherm3DItem> list = new List<PsiTherm3DItem>();
            List<PsiTherm3DItem> result;
            try
            {
                // Entries are processed in list order, so the report items keep the order of the
                // entries.
                foreach (PrintDetailEntry current in entries)
                {
                    List<BView2D> list2 = current.Detail.GetPrintViews();
                    if (list2.Count > 0)
                    {
                        PsiTherm3DItem item = new PsiTherm3DItem(current.Detail, detailProps, list2);
                        list.Add(item);
                    }
                }
                // The partial list is returned only when the whole loop succeeds. An exception in
                // any entry discards earlier items and returns an empty list.
                result = list;
            }
            catch (System.Exception ex)
            { Logging.Log(this, ex.StackTrace, LoggingType.Error); result = new List<PsiTherm3DItem>(); }
            return result;
        }

        /// <summary>
        /// Flattens every V2D object list held in the main view's ViewMan2D dictionary into one
        /// list, in dictionary enumeration order. The cast to ViewMan2D is unchecked, so a view
        /// manager of another type yields null and throws.
        /// </summary>
        private V2DObjectList CollectViewObjects()
        {
            V2DObjectList objects = new V2DObjectList();
            // Each dictionary value is a per-base-object list; AddRange appends its objects
            // without deduplication.
            foreach (BaseObjectV2DObjectListPair current in (MainCtrl.TheViewRef.ViewMap.ViewMan as ViewMan2D).ObjectV2DDictionary)
            {
                ((V2DObjectCollList)objects).AddRange((V2DObjectCollList)current.Value);
            }
            return objects;
        }

        /// <summary>
        /// Loads the embedded bitmap that CreatePicture also falls back to when rendering fails.
        /// </summary>
        public System.Drawing.Bitmap GetPicture(string name)
        {
            System.Drawing.Bitmap result;
            try
            {
                result = new System.Drawing.Bitmap(typeof(PsiTherm3D), StringPool.Get(26137));
            }
            catch (System.Exception ex) { Logging.Log(null, ex.StackTrace, LoggingType.Error); result = new System.Drawing.Bitmap(typeof(PsiTherm3D), StringPool.Get(26137)); }
            return result;
        }

        /// <summary>
        /// Convenience overload that renders without extra data. The STRUCTURE and SYSTEM cases
        /// therefore draw only the normal representations.
        /// </summary>
        public static System.Drawing.Bitmap CreatePicture(PsiTherm3DPlotPictureTypes pictureType, IView view)
        {
            return PsiTherm3DReport.CreatePicture(pictureType, view, null);
        }

        /// <summary>
        /// Renders the given view off-screen into a bitmap for the requested picture type. It
        /// snapshots the detail and plot properties, builds a print view sized from the detail's
        /// pixel settings, sets type visibility and drawing flags per picture type, and inserts
        /// objects. When the licence level is below 1 it adds the watermark text, then renders and
        /// copies the snapshots back. Returns null only when there is no active detail; a rendering
        /// failure returns the embedded fallback bitmap.
        /// </summary>
        public static System.Drawing.Bitmap CreatePicture(PsiTherm3DPlotPictureTypes pictureType, IView view, object data)
        {
            System.Drawing.Bitmap bitmap = null;
            try
            {
                ViewMap2D viewMap2D = view.ViewMap as ViewMap2D;
                ViewMan2D viewMan2D = view.ViewMap.ViewMan as ViewMan2D;
                PsiDetail3DElement psiDetail3DElement = PsiTherm3D.GetActiveDetail();
                if (psiDetail3DElement == null)
                {
                    return null;
                }
                // The clone holds the detail's drawing settings as they were before the switch
                // statements below change them. The settings are restored from this clone after
                // rendering.
                PsiDetail3DProperties dlgForPictureCopy = psiDetail3DElement.DetailProps.Clone() as PsiDetail3DProperties;
                Plot2DProperties plot2DProperties = null;
                // The plot element is searched for among the objects on the view's foil. When none
                // exists, a fresh Plot2DProperties is created only so that the later restore step
                // has a value; it is copied back only if a plot element exists.
                Plot2DElement plot2DElement = Plot2DElement.Find(viewMap2D.ViewFoil.BaseObjectList);
                if (plot2DElement != null)
                {
                    plot2DProperties = (plot2DElement.Plot2DProps.Clone() as Plot2DProperties);
                }
                else
                {
                    plot2DProperties = new Plot2DProperties(typeof(Plot2DElement), 0);
                }
                // An optional print box on the foil decides both the render bounds and the
                // bitmap's aspect ratio.
                PsiPrintBoxElement psiPrintBoxElement = PsiPrintBoxElement.Find(view.ViewMap.ViewFoil);
                BBox3 rect = PsiTherm3DReport.GetPrintBounds(viewMan2D, psiDetail3DElement, dlgForPictureCopy, psiPrintBoxElement);
                int num;
                int num2;
                PrintViewContext printView;
                // The returned pixel width and height are not used further here; the print view
                // already carries its own pixel rectangle.
                PsiTherm3DReport.CreatePrintView(viewMap2D, viewMan2D, psiDetail3DElement, psiPrintBoxElement, rect, out num, out num2, out printView);
                Visibility viewVisibilities = printView.ViewMan.ViewVisibilities;
                // First pass: sets which base object types the print view draws and adjusts the
                // shared detail and plot properties. These adjustments are global until they are
                // restored, which is why the snapshots above are taken first.
                switch (pictureType)
                {
                    // SYSTEM and STRUCTURE show the same types: bars, slabs and the plot element
                    // in outline mode, with result drawing turned off. They differ only in the
                    // extra geometry the second switch inserts.
                    case PsiTherm3DPlotPictureTypes.SYSTEM:
                        printView.DrawResults = false;
                        viewVisibilities.SetNoTypesVisible();
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(Plot2DElement));
                        psiDetail3DElement.DetailProps.RepMode = eDrawingElementRepresentationMode.onlyOutline;
                        break;
                    case PsiTherm3DPlotPictureTypes.STRUCTURE:
                        printView.DrawResults = false;
                        viewVisibilities.SetNoTypesVisible();
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(Plot2DElement));
                        psiDetail3DElement.DetailProps.RepMode = eDrawingElementRepresentationMode.onlyOutline;
                        break;
                    // RESULTS starts from the on-screen view's exclusion list rather than from
                    // "nothing visible". It then forces bars and slabs on and hides colour, label,
                    // detail, boundary, iso, net and print-box objects. Section view symbols
                    // follow the plot's own setting.
                    case PsiTherm3DPlotPictureTypes.RESULTS:
                        viewVisibilities.ExcludedBaseObjectTypes.Clear();
                        viewVisibilities.ExcludedBaseObjectTypes.AddRange(viewMan2D.ViewVisibilities.ExcludedBaseObjectTypes);
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiColorElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(TemperatureLabel));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiDetail3DElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(BoundarySlabElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiIsoElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiNetElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiPrintBoxElement));
                        if (plot2DElement.Plot2DProps.DrawSectionViewSymbols)
                        {
                            viewVisibilities.SetBaseObjectTypeVisible(typeof(SectionViewElement3D));
                        }
                        else
                        {
                            viewVisibilities.SetBaseObjectTypeInvisible(typeof(SectionViewElement3D));
                        }
                        psiDetail3DElement.DetailProps.DrawSchematicRepresentation = true;
                        psiDetail3DElement.DetailProps.DrawFillElements = true;
                        break;
                    // EXTENSION shows the colour fill and FEM net over the structure, turns
                    // isotherms off, and sets a fill transparency factor of 0.65.
                    case PsiTherm3DPlotPictureTypes.EXTENSION:
                        viewVisibilities.SetNoTypesVisible();
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(PsiColorElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(PsiNetElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiDetail3DElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiPrintBoxElement));
                        psiDetail3DElement.DetailProps.SetDrawingElementsModus(1);
                        plot2DElement.Plot2DProps.DrawIsotherms = false;
                        plot2DElement.Plot2DProps.DrawFillColor = true;
                        plot2DElement.Plot2DProps.DrawFEMElements = true;
                        plot2DElement.Plot2DProps.DrawFillTransparentFactor = 0.65;
                        break;
                    // TEMPERATURE is like EXTENSION but shows temperature labels instead of the
                    // net and leaves the isotherm and FEM flags as they are.
                    case PsiTherm3DPlotPictureTypes.TEMPERATURE:
                        viewVisibilities.SetNoTypesVisible();
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(PsiColorElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(TemperatureLabel));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiDetail3DElement));
                        viewVisibilities.SetBaseObjectTypeInvisible(typeof(PsiPrintBoxElement)); psiDetail3DElement.DetailProps.SetDrawingElementsModus(1);
                        plot2DElement.Plot2DProps.DrawFillColor = true;
                        plot2DElement.Plot2DProps.DrawFillTransparentFactor = 0.65;
                        break;
                    // ISOTHERMS shows iso lines and temperature labels with fill colour off and
                    // the schematic representation on.
                    case PsiTherm3DPlotPictureTypes.ISOTHERMS:
                        viewVisibilities.SetNoTypesVisible();
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(PsiIsoElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(TemperatureLabel));
                        psiDetail3DElement.DetailProps.DrawSchematicRepresentation = true;
                        plot2DElement.Plot2DProps.DrawIsotherms = true;
                        plot2DElement.Plot2DProps.DrawFillColor = false;
                        break;
                    // WIRE_MODEL and ALL show only bars and slabs, and leave the properties
                    // unchanged.
                    case PsiTherm3DPlotPictureTypes.WIRE_MODEL:
                        viewVisibilities.SetNoTypesVisible();
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        break;
                    case PsiTherm3DPlotPictureTypes.ALL:
                        viewVisibilities.SetNoTypesVisible();
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperBarElement));
                        viewVisibilities.SetBaseObjectTypeVisible(typeof(SuperSlabElement));
                        break;
                    // Any other picture type makes every base object type visible.
                    default:
                        viewVisibilities.SetAllTypesVisible();
                        break;
                }
                LineProperties lineProperties;
                List<ISuperElement3D> list;
                // Second pass: inserts geometry into the print view. STRUCTURE and SYSTEM first
                // add extra fixed objects taken from the data argument, and every type then
                // inserts the representations of the detail's children and the foil objects.
                switch (pictureType)
                {
                    case PsiTherm3DPlotPictureTypes.STRUCTURE:
                        lineProperties = new LineProperties();
                        // For STRUCTURE, data is expected to be a list of super elements. With
                        // null data, other data or no plot element, the hidden-surface geometry is
                        // skipped and only the representations are drawn.
                        list = (data as List<ISuperElement3D>);
                        if (plot2DElement != null && list != null)
                        {
                            SuperElement3DProperties superElement3DProperties = null;
                            Poly3ExList list2 = new Poly3ExList();
                            foreach (ISuperElement3D current in list)
                            {
                                foreach (Brivelin.CySolid.Solid current2 in current.Solids)
                                {
                                    list2.AddRange(current2.FacesPolys());
                                }
                                // Fill style comes from the first super element in the list; later
                                // elements contribute faces but not style.
                                if (superElement3DProperties == null)
                                {
                                    superElement3DProperties = current.SuperProps;
                                }
                            }
                            if (superElement3DProperties != null)
                            {
                                FillProperties fillProperties = superElement3DProperties.FillProps.Clone() as FillProperties;
                                System.Drawing.Color fillColor = fillProperties.FillColor;
                                // Alpha 178 of 255 makes the fill about 70 percent opaque while
                                // keeping the element's RGB colour; for example, red (255,0,0)
                                // becomes (178,255,0,0).
                                fillProperties.FillColor = System.Drawing.Color.FromArgb(178, (int)fillColor.R, (int)fillColor.G, (int)fillColor.B);
                                // Widens a default LineProperties by 0.2, so the computed visible
                                // contours draw slightly heavier than the defaults.
                                lineProperties.Width += 0.2f;
                                Matrix4 transform = printView.ViewMan.Transform;
                                // Faces are moved by the inverse view transform before visible
                                // surface detection and moved back afterwards. The detection
                                // therefore runs in the frame that the inverse transform produces,
                                // and its contours come back in view coordinates.
                                Matrix4 transformation = new Matrix4(transform.Inverse());
                                VisibleSurfaceDetectionCpp surfaceDetection = new VisibleSurfaceDetectionCpp();
                                foreach (Poly3Ex current3 in list2)
                                {
                                    current3.Transform(transformation);
                                    surfaceDetection.AddFace(current3, null);
                                }
                                // Each visible surface's contours are inserted as a fixed polygon
                                // under the plot element, using the semi-transparent fill.
                                foreach (VisibleSurface current4 in surfaceDetection.Compute())
                                {
                                    current4.Conturs.Transform(transform);
                                    printView.ViewMan.InsertPoly3Ex(plot2DElement, current4.Conturs, lineProperties, fillProperties, V2DObjectBehaviorFlags.Fixed);
                                }
                            }
                        }
                        // Representations are inserted after the visible surfaces, for the
                        // null-data case as well.
                        PsiTherm3DReport.InsertRepresentations(viewMap2D, psiDetail3DElement, printView);
                        break;
                    // For SYSTEM, data is expected to be extension plot data. A mesh face group
                    // tinted with the boundary colour at alpha 178 is added only when a plot
                    // element and a boundary both exist. The plot element's drawing priority is
                    // raised to 5 in that case.
                    case PsiTherm3DPlotPictureTypes.SYSTEM:
                        {
                            ExtensionPlotTempData extensionPlotTempData = data as ExtensionPlotTempData;
                            if (plot2DElement != null && extensionPlotTempData != null)
                            {
                                if (extensionPlotTempData.Boundary != null)
                                {
                                    plot2DElement.DrawingPriority = 5;
                                    System.Drawing.Color boundColor = extensionPlotTempData.Boundary.BoundColor;
                                    System.Drawing.Color fillColor2 = System.Drawing.Color.FromArgb(178, (int)boundColor.R, (int)boundColor.G, (int)boundColor.B);
                                    V2DMeshFaceGroup v2DObject = new V2DMeshFaceGroup(extensionPlotTempData, printView.ViewMan as ViewManSection, fillColor2, V2DObjectBehaviorFlags.Fixed);
                                    printView.ViewMan.InsertV2DObject(plot2DElement, v2DObject);
                                }
                            }
                            PsiTherm3DReport.InsertRepresentations(viewMap2D, psiDetail3DElement, printView);
                            break;
                        }
                    default:
                        PsiTherm3DReport.InsertRepresentations(viewMap2D, psiDetail3DElement, printView);
                        break;
                }
                // Without a print box, the print view is fitted to all its content; with one, the
                // bounds given to the print view are kept.
                if (psiPrintBoxElement == null)
                {
                    printView.ViewMap.ShowAll();
                }
                // Below licence level 1, a centred semi-transparent grey text is drawn over the
                // picture, sized from the print box or detail bounds.
                if (PsiTherm3D.LicenceLevel < 1L)
                {
                    Document document = null;
                    // The text object needs a document; the first foil object that has one
                    // supplies it, and null is used when none does.
                    foreach (BaseObject current5 in viewMap2D.ViewFoil.BaseObjectList)
                    {
                        if (current5.Document != null)
                        {
                            document = current5.Document;
                            break;
                        }
                    }
                    BBox3 bBox;
                    if (psiPrintBoxElement != null)
                    {
                        bBox = psiPrintBoxElement.GetPoly3D().GetBBox();
                    }
                    else
                    {
                        bBox = psiDetail3DElement.GetBBox(viewMan2D, false);
                    }
                    // Text width is the bounds' diagonal divided by the view scale, or 0.1 when
                    // the scale is at most 1e-6, and then reduced to 90 percent. Height is one
                    // fifth of that width. For example, a diagonal of 5 at scale 0.05 gives 100,
                    // then 90 wide and 18 high.
                    double num3 = 0.1;
                    if (viewMan2D.Scale > 1E-06)
                    {
                        num3 = bBox.min.GetDistanceTo(bBox.max) / viewMan2D.Scale;
                    }
                    num3 *= 0.9;
                    double textHeight = num3 / 5.0;
                    // The text is anchored at the bounds' centre with centre and middle alignment,
                    // so it sits in the middle of the picture.
                    Vector3 position = (bBox.min + bBox.max) * 0.5;
                    TextProperties textProperties = new TextProperties(typeof(BText), 0);
                    textProperties.Text = PsiTherm3DReport.WatermarkText;
                    textProperties.TextData.Color = System.Drawing.Color.FromArgb(150, System.Drawing.Color.Gray);
                    textProperties.TextData.HAlign = HAlignment.Center;
                    textProperties.TextData.VAlign = VAlignment.Middle;
                    BText bText = new BText(document, view, true, position, textProperties);
                    // Priority 20 is higher than the plot element's 5 set above, so the text is
                    // drawn over the mesh.
                    bText.DrawingPriority = 20;
                    printView.ViewMan.InsertText(bText, position, textProperties, textHeight, num3, V2DObjectBehaviorFlags.Fixed | V2DObjectBehaviorFlags.NotSelectable);
                }
                // A render that yields no Bitmap is replaced by the embedded fallback image, so
                // callers always get a picture when a detail exists.
                bitmap = (printView.PrintViewToImage() as System.Drawing.Bitmap);
                if (bitmap == null)
                {
                    bitmap = new System.Drawing.Bitmap(typeof(PsiTherm3D), StringPool.Get(26137));
                }
                // Restores the drawing settings that both switch statements changed, using the
                // snapshots taken before them.
                psiDetail3DElement.DetailProps.CopyValuesFrom(dlgForPictureCopy);
                if (plot2DElement != null)
                {
                    plot2DElement.Plot2DProps.CopyValuesFrom(plot2DProperties);
                }
            }
            catch (System.Exception ex) { Logging.Log(null, ex.StackTrace, LoggingType.Error); bitmap = new System.Drawing.Bitmap(typeof(PsiTherm3D), StringPool.Get(26137)); }
            return bitmap;
        }

        /// <summary>
        /// Adds the drawable representation of every child of the detail, followed by every object
        /// on the view's foil, to the print view's manager.
        /// </summary>
        private static void InsertRepresentations(ViewMap2D viewMap2D, PsiDetail3DElement psiDetail3DElement, PrintViewContext printView)
        {
            foreach (BaseObject baseObject in psiDetail3DElement.Children)
            {
                printView.ViewMan.InsertRepresentation(baseObject);
            }
            foreach (BaseObject baseObject2 in viewMap2D.ViewFoil.BaseObjectList)
            {
                printView.ViewMan.InsertRepresentation(baseObject2);
            }
        }

        /// <summary>
        /// Sizes the output bitmap and creates the print view context over the given bounds. Both
        /// pixel sizes are at least 100 even if the detail stores smaller values.
        /// </summary>
        internal static void CreatePrintView(ViewMap2D viewMap2D, ViewMan2D viewMan2D, PsiDetail3DElement psiDetail3DElement, PsiPrintBoxElement psiPrintBoxElement, BBox3 bounds, out int width, out int height, out PrintViewContext printView)
        {
            width = System.Math.Max(100, psiDetail3DElement.DetailProps.PrintPixelWidth1);
            height = System.Math.Max(100, psiDetail3DElement.DetailProps.PrintPixelHeight1);
            // With a print box, the pixel size is shrunk to the box's width-to-depth ratio on its
            // shorter side. For example, 800 by 600 pixels with a box 2 wide and 4 deep gives a
            // ratio of 0.5 and a width of 400. A square box keeps both sizes.
            if (psiPrintBoxElement != null)
            {
                if (bounds.Width < bounds.Depth)
                {
                    double num = bounds.Width / bounds.Depth;
                    width = (int)((double)width * num);
                }
                if (bounds.Width > bounds.Depth)
                {
                    double num2 = bounds.Depth / bounds.Width;
                    height = (int)((double)height * num2);
                }
            }
            // The print view covers the pixel rectangle at origin (0,0) and takes over the
            // on-screen view's scale, so scale-dependent sizes match the screen.
            printView = new PrintViewContext(bounds, new System.Drawing.Rectangle(0, 0, width, height), viewMap2D.ViewFoil);
            printView.ViewMan.Scale = viewMan2D.Scale;
        }

        /// <summary>
        /// Chooses the region to render: the print box polygon's bounding box in the given view,
        /// when a print box exists, otherwise the detail's own bounding box in that view.
        /// </summary>
        internal static BBox3 GetPrintBounds(ViewMan2D viewMan2D, PsiDetail3DElement psiDetail3DElement, PsiDetail3DProperties detailProps, PsiPrintBoxElement psiPrintBoxElement)
        {
            BBox3 result = null;
            double num = detailProps.PrintBorderTop;
            if (detailProps.PrintDependedFromScale)
            {
                num *= viewMan2D.Scale;
            }
            Vector3 zero = new Vector3(0.0, 0.0, 0.0);
            // A print box takes precedence over the detail's extent, whichever is larger.
            if (psiPrintBoxElement != null)
            {
                result = psiPrintBoxElement.GetPoly3D(viewMan2D).GetBBox();
                result.min -= zero;
                result.max += zero;
            }
            else
            {
                // The detail's bounds are requested with the flag set to true here.
                // CreatePicture's watermark sizing calls the same method with false.
                result = psiDetail3DElement.GetBBox(viewMan2D, true);
                result.min -= zero;
                result.max += zero;
            }
            return result;
        }
    }
}
