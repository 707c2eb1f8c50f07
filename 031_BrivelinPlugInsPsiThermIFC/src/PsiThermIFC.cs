/*
 * Plug-in that imports a 2D section from an IFC model into a detail element created through the
 * PsiTherm object. Initialize registers the settings element and its properties, hooks host and
 * document events, and adds a Tools menu entry and a tool button, both of which lead to
 * ToolTest1Function. That function checks the license, opens ImportDialog with the last stored IFC
 * file name and wires the control's events. An export with the create action reaches addSectional,
 * which asks for a position number and turns the section's lines into guides and its material
 * contours into heat areas. The last file name lives in IFCSettingsProperties and is written to
 * the user configuration whenever it changes and whenever a document closes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using System.IO;

using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Guides;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Brivelin.PlugIns.PsiTherm;
using Torvolio.CaltaRa;
using MelviZa.Ifc;
using Torvolio.CaltaRa.Materials;
using MelviZa.Controls;
using Brivelin.PlugIns.PsiTherm.Forms;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyCore.Licensing;
using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiThermIFC
{
    /// <summary>
    /// Das PlugIn zum Einlesen von IFC2X3-Set-Ups
    /// </summary>
    public class PsiThermIFC : IPlugIn, ILicenseComponent
    , ILicenseComponentDialog
    {
        #region ILicenseComponent-Grundlagen Members
        /// <summary>
        /// Fixed plug-in metadata, filled once in the constructor and returned unchanged by the
        /// Description, Author, Name and Version properties.
        /// </summary>
        private readonly string authorStr, descriptionStr, nameStr, versionStr;
        /// <summary>
        /// Host interface saved by Initialize; it stays null until the host calls Initialize.
        /// </summary>
        IPlugInHost plugInHost = null;

         /// <summary>
         /// Static indices into the shared ImageList, so they hold the values from the most recent
         /// constructor run; the category and the tool button read them in Initialize.
         /// </summary>
         private static int categoryImageIndex;
        private static int generateImageIndex;

        internal const int ReservedValue = 26;
        internal const int ReservedOffset = 5;
        private const string ksPlugInName = "PsiThermIFC";

        /// <summary>
        /// View the import works on; ToolTest1Function sets it, and addSectional overwrites it with
        /// the active view before creating the detail.
        /// </summary>
        private IView sourceView;
        /// <summary>
        /// Dialog currently shown by ToolTest1Function, or null when none is open; saveModel and
        /// the back branch of the export handler only act while it is set.
        /// </summary>
        private ImportDialog importDlg;
        /// <summary>
        /// Material looked up on the first addSectional call and cached across calls; the lookup is
        /// repeated as long as it stays null.
        /// </summary>
        private IAECMaterial nullMaterial;
        /// <summary>
        /// Last position number used; getNextPosNum proposes the next one, and addSectional
        /// replaces it with the number the user confirmed.
        /// </summary>
        private int PosNum;
        /// <summary>
        /// Set once InitialLEDs has found its feature string in the plug-in data, so later calls
        /// skip the whole license setup.
        /// </summary>
        private bool licsInitialized;
        private string strTempFile = string.Empty;

        /// <summary>
        /// Ctor
        /// </summary>
        public PsiThermIFC()
        {
            // Metadata is fixed here, and the icons go into static collections that every instance
            // of the plug-in shares.
            nameStr = ZXL.strPlugInName;
            descriptionStr = @"The PlugIn can import a 2D-setup, wich was created with IFC2X3.";
            authorStr = @"Example Institute / Example Software";
            versionStr = Assembly.GetExecutingAssembly().GetName().Version.ToString();

            #region Images für Help-Dialog hinzufügen
            // Add returns each image's index in the small list, and that same index is the key for
            // the matching large image, so small and large icons stay paired.
            categoryImageIndex = ImageList.Images.Add(ZXL.ifc_clipping16, ImageList.TransparentColor);
            generateImageIndex = ImageList.Images.Add(ZXL.ifc_clipping_start_16, ImageList.TransparentColor);
            LargeImages.Add(categoryImageIndex, ZXL.Image_P_031);
            LargeImages.Add(generateImageIndex, ZXL.Import_IFC);
            #endregion                    
        }
        /// <summary>
        /// Gibt das ImageList-Object der AddIn's und Tools zurück.
        /// </summary>
        private static ImageList ImageList = new ImageList();

        /// <summary>
        /// Mapping off the TooltipId to Big(large) Icons
        /// </summary>
        private static CategoryToolsData.LargeImageDic LargeImages = new CategoryToolsData.LargeImageDic();

        /// <summary>
        /// DemoFlag receives the plug-in data string read in InitialLEDs; DemoFlagTest receives the
        /// search string once it has been found in that data.
        /// </summary>
        internal static String DemoFlag = "";
        internal static String DemoFlagTest = "";
        /// <summary>
        /// Passed to SevLockHelper.InitializeAccess by TrialExpired and LastErrorCode.
        /// </summary>
        private static int FeatureFlag = 14;

        #endregion

        #region ILicenseComponent-Grundlagen Members

        /// <summary>
        /// Initialize
        /// um PlugIn-Funktionalität des Hosts zu erhalten
        /// muss die Initialize-Function des PlugIns überschrieben werden
        /// und dann kann auf Funktionalität des Host zugegriffen werden
        /// </summary>
        /// <param name="plugInHost">interface des Hosts</param>
        public void Initialize(IPlugInHost plugInHost)
        {
            // The host reference is stored before anything else so later handlers can use it; the
            // registrations below let FindBaseProperties return an IFCSettingsProperties for
            // IFCSettingsElement with index 0.
            this.plugInHost = plugInHost;
            string docCategory = ZXL.strMainCategoryName;

            plugInHost.RegisterBaseObjectType(docCategory, typeof(IFCSettingsElement), LocalizedTexts.IfcSetup);
            plugInHost.RegisterBasePropertiesObject(new IFCSettingsProperties());

            plugInHost.ApplicationClosing += new ApplicationClosingEventHandler(plugInHost_ApplicationClosing);
            plugInHost.MDIParentTool += new MDIParentToolEventHandler(plugInHost_MDIParent_Tool);


            // This is a static event raised for every property module, so the handler has to
            // filter for IFCSettingsProperties itself.
            BaseProperties.AddingDialogPages += new AddDialogPagesEventHandler(CyBaseProperties_AddingDialogPages);
            // Tries the license setup once at start-up; it returns immediately unless
            // SevLockHelper.IsHott is set, and does nothing after a successful run.
            InitialLEDs();

            #region Fügt einen Menüeintrag hinzu
            // The menu entry and the tool button both end in ToolTest1Function; menuClick only
            // adds its own logging around the call.
            PlugInMenuEntry peg = new PlugInMenuEntry(this, LocalizedTexts.IfcMenuEntry,
                                                      MenuCategories.Tools, SubMenuCategories.Isometrics, menuClick);
            peg.Activate = default(MenuEntryActivation);
            plugInHost.MenuAddEntry(peg);
            #endregion
            #region Category and Tools - fügt ein eigenes Tool-Fenster ein
            // The fixed GUID identifies this category to the host; the tool below has its own
            // fixed GUID.
            CategoryToolsData category = new CategoryToolsData(new Guid("{45E4BC5B-7793-456B-89BA-B7F210FD4297}"));
            // define your own category and you can be sure that your tool is added at main-menu view and User Tool's view
            category.CategoryPlugIn = (IPlugIn)this;
            category.CategoryAndToolsImageList = ImageList;
            category.CategoryAndToolsImageListLarge = LargeImages;
            category.CategoryImageIndex = categoryImageIndex;
            // Uses an image from  ImageList
            category.CategoryName = LocalizedTexts.IfcSetup;
            category.CategoryToolTipText = category.CategoryName;
            // Tool Tip text at Description view
            category.DocumentRelated = false;
            //DocumentRelated true to show the category only when an active document exist
            category.CategoryTools = new ToolsDataList();

            // adds Tools to the Category, the first Tool
            ToolsData tool1 = new ToolsData(new Guid("{1B917F3F-F1CD-421c-9361-F18EE64E1CE2}"));

            // Be shure you have a ToolClickEventHandler added to the Tool else you will get a null-Pointer exception
            tool1.ToolName = LocalizedTexts.IfcCategory;
            tool1.ToolType = ToolsData.TypeOfTool.Button;
            // Select a ToolType from "ToolsData.TypeOfTool
            tool1.ToolImageIndex = generateImageIndex;
            // Uses an image from  ImageList
            tool1.ToolTipText = tool1.ToolName;
            tool1.ToolClickHandler += new ToolClickEventHandler(ToolTest1Function);
            // ToolClickEventHandler for button type

            int toolIndex = category.CategoryTools.Add(tool1);
            // add the first tool to the category
            IFCRepository();

            plugInHost.CategoryAddTools(category);
            // add the hole category with its tools
            #endregion

            Application.DocManager.DocumentWritten += new DocumentEventHandler(Document_DocumentWritten);
            // Closing any document writes the current default file name to the user configuration
            // through eckbandSettingsDlg_Closed.
            Application.DocManager.DocumentClosed += new DocumentEventHandler(Doc_DocumentClosed);
        }

        /// <summary>
        /// Diese Event wird gefeuert vor der Anzeige eines Dialoges - dieser EVNET muss per AddHandler von den
        /// Eigenschaftenmodul die mit eigenen Dialogen provided haben angemeldet werden
        /// </summary>
        /// <param name="sender">Der Sender ist des Eigenschaftenmodul, was ein eigenen Dialog Provided</param>
        /// <param name="e">Der Namespace des Dialoges, default ist BaseProperty (case sensetiv) </param>
        void CyBaseProperties_AddingDialogPages(object sender, AddDialogPagesEventArgs e)
        {
            // Only the IFC settings module gets a page here; dialogs of every other property
            // module pass through unchanged.
            if (sender is IFCSettingsProperties)
            {
                IFCSettingsProperties settingsProp = sender as IFCSettingsProperties;
                                
                IFCSettingsPage Page = new IFCSettingsPage();
                Page.SetDataReference(settingsProp);

                // The page is nested under the given parent node when one is supplied, and
                // otherwise added at the top level of the page container.
                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(Page);
                }
                else
                {
                    CyPageNode node = e.PageContainer.PageNodes.Add(Page);
                }
            }

        }

        /// <summary>
        /// Callback-handler für den Main(PlugIn)Menü
        /// </summary>
        void plugInHost_MDIParent_Tool(MDIParentToolEventHandlerArgs e)
        {
            
        }

        void plugInHost_ApplicationClosing(CancelEventArgs e)
        {
            

        }
        /// <summary>
        /// Gibt den vorhanden Pfad + Dateiname zurück. Existiert noch kein Pfad, wird der Defaultpfad (laut docIO) + Dateiname erstellt.
        /// <br> Beispiel: C:\Temp\SettingsElementDefault.ifc  C:\CyPlugInData\C1Sno-PlugIn\SettingsElementDefault.ifc</br>
        /// </summary>
        string getDefaultFilename()
        {
            // Joins the last used generic-data path with the fixed name SettingsElementDefault
            // plus the .ifc extension.
            return Path.Combine(IOManager.IORegistry[CyFileType.GenericData].DefaultPaths.LastUsedPath, "SettingsElementDefault" + ImportDialog.FileExtension);
        }
        /// <summary>
        /// Setzt den übergebenen Pfad neu zusammen.
        /// Die Erweiterung muss .ifc sein.
        /// </summary>
        /// <param name="pathAndFilename"></param>
        string testFilename(string pathAndFilename)
        {
            // Null or empty input yields an empty string, which then fails File.Exists in
            // ToolTest1Function, so the dialog starts without a default.
            if (String.IsNullOrEmpty(pathAndFilename))
                return String.Empty;
            string directory = Path.GetDirectoryName(pathAndFilename);
            string filename = Path.GetFileName(pathAndFilename);

            // Forces the .ifc extension: C:\data\wall.txt becomes C:\data\wall.ifc, and a name
            // without an extension such as wall gets .ifc appended.
            return Path.ChangeExtension(Path.Combine(directory, filename), ImportDialog.FileExtension);
        }

        IFCSettingsProperties getEckbandSaveProperties()
        {
            // Looks up the properties registered for IFCSettingsElement with index 0; if none is
            // registered, a fresh, unregistered instance with an empty file name is returned
            // instead.
            IFCSettingsProperties settingsProp = (IFCSettingsProperties)Application.BaseProps.FindBaseProperties(typeof(IFCSettingsElement), 0);
            if (settingsProp == null)
                settingsProp = new IFCSettingsProperties();

            return settingsProp;
        }
        /// <summary>
        /// settings changed with OK - changed settings will set as default 
        /// im Registry vermerken wenn Settings geändert worden sind
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        internal void eckbandSettingsDlg_Closed(object sender, EventArgs e)
        {
            try
            {
                // Persists DefaultFilename: a settings page bound to the properties is built only
                // to construct the event args, the user-config category named by the properties is
                // fetched, and WriteDefaults stores the value there.
                IFCSettingsProperties settingsProp = getEckbandSaveProperties();
                ICyDialogDefaultsProvider props = settingsProp as ICyDialogDefaultsProvider;
                if (props != null)
                {
                    IFCSettingsPage page = new IFCSettingsPage();
                    page.SetDataReference(settingsProp);
                    CyDialogDefaultsEventArgs ev = new CyDialogDefaultsEventArgs(page);
                    string category = settingsProp.GetCategoryName(CyConfigCategoryType.UserConfig);
                    ev.ConfigCategory = GlobalConfig.Categories[category, true];

                    // write the default values to the registry for the eckband save properties
                    bool bRes = props.WriteDefaults(ev);
                }
            }
            catch (Exception exc)
            {
                // Failures are only logged, so both callers, the file-name change handler and the
                // document-close handler, carry on normally.
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }
        /// <summary>
        /// Callback-handler für die Tool-Fenster.<br>Dieser Handler ist wahlfrei.</br>
        /// </summary>
        /// <param name="view">Active view</param>
        /// <param name="actionID">Menu action ID of the IMenuUserClient instance</param>
        void ToolTest1Function(Torvolio.CyCore.IView view, Guid actionID)
        {

            try
            {
                // Without a license a message is shown and the method returns before any dialog is
                // created.
                if (!IsLicensed)
                {
                    MessageBox.Show(ZXL.strLicNo);
                    return;
                }
                IFCSettingsProperties settingsProp = getEckbandSaveProperties();

                // The stored name is forced to .ifc and dropped if that file does not exist, so
                // the dialog starts empty instead of pointing at a missing file.
                string defaultFilename = testFilename(settingsProp.DefaultFilename);
                if (!File.Exists(defaultFilename))
                    defaultFilename = string.Empty;
                sourceView = view;

                ImportDialog shownDlg = new ImportDialog(defaultFilename);
                // Kept in a field so the export handler and saveModel can reach the dialog while
                // the modal ShowDialog call is blocking.
                importDlg = shownDlg;
                importDlg.Text = LocalizedTexts.IfcSetup;
                // Handlers are attached before ShowDialog because the control raises these events
                // while the modal dialog is open.
                importDlg.IfcSectionalCtrl.OnExportSectional += new EventHandler<IfcSectionModelerCrtl.EventArgsExportSection>(IfcSectionalCtrl_OnExportSectional);
                importDlg.IfcSectionalCtrl.OnFilenameChanged += new EventHandler<IfcSectionModelerCrtl.EventArgsFilenameChanged>(IfcSectionalCtrl_OnFilenameChanged);
                // Only OK offers the save. If the export handler has already closed the dialog,
                // the result is not OK and importDlg is null, so the save prompt is not shown a
                // second time.
                if (importDlg.ShowDialog() == DialogResult.OK)
                {
                    saveModel();
                }
                // The local shownDlg keeps the reference needed for Dispose, because the export
                // handler may already have set importDlg to null.
                importDlg = null;
                shownDlg.Dispose();
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Frage, ob das Model gespeichert werden soll.
        /// Bei Zustimmung wird das Model unter dem zuletzt verwendeten Dateinamen gespeichert.
        /// </summary>
        private void saveModel()
        {
            // Does nothing without an open dialog; both the prompt text and the save use the
            // stored default file name forced to the .ifc extension.
            if (importDlg != null)
            {
                if (MessageBox.Show(string.Format(LocalizedTexts.BtnSaveModelMess, testFilename(getEckbandSaveProperties().DefaultFilename)),
                   LocalizedTexts.BtnSaveModel, MessageBoxButtons.YesNo,
                   MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    bool success = importDlg.SaveModel(testFilename(getEckbandSaveProperties().DefaultFilename));
                }
            }
        }

        void IfcSectionalCtrl_OnExportSectional(object sender, IfcSectionModelerCrtl.EventArgsExportSection e)
        {
            try
            {
                // create turns the section into a new detail; back only acts when an earlier
                // create has filled TheBackResults in addSectional.
                if (e.Action == IfcSectionModelerCrtl.eExportActions.create)
                {
                    addSectional(e.SectionalResults);
                }
                else if (e.Action == IfcSectionModelerCrtl.eExportActions.back)
                {
                    if (e.SectionalResults.TheBackResults != null)
                    {
                        // Any answer other than Yes ends the session: the model save is offered
                        // and the dialog is closed, whereas Yes leaves the dialog open for another
                        // export.
                        if (MessageBox.Show(LocalizedTexts.IfcQuestDoYouWantToExportAgain, LocalizedTexts.IfcQuest, 
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                            {
                                if (importDlg != null)
                                {
                                    saveModel();
                                    importDlg.Close();
                                    importDlg = null;
                                }
                        }
                        }
                }
            }
            catch (System.Exception)
            {
                // Any exception from either branch, including one thrown inside addSectional, is
                // reported to the user as an invalid IFC message.
                MessageBox.Show(LocalizedTexts.IfcMessNoValidIfc, LocalizedTexts.IfcQuest, 
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        void IfcSectionalCtrl_OnFilenameChanged(object sender, IfcSectionModelerCrtl.EventArgsFilenameChanged e)
        {
            // Each file name reported by the control is stored forced to .ifc and written to the
            // user configuration right away.
            getEckbandSaveProperties().DefaultFilename = testFilename(e.Filename);
            eckbandSettingsDlg_Closed(this, new EventArgs());
        }
        /// <summary>
        /// Gibt die nächste PosNum mit 1 beginnend als string zurück
        /// </summary>
        string getNextPosNum()
        {
            // The field itself is incremented, so a cancelled dialog still advances the counter:
            // with PosNum at 3 the dialog proposes 4, and cancelling leaves PosNum at 4.
            ++PosNum;
            return PosNum.ToString();
        }

        int convertPosNumIntoInt(string newPosNum)
        {
            try
            {
                // Non-numeric input such as A12, or a value too large for an int, makes ToInt32
                // throw, and the already incremented PosNum is kept; a null string converts to 0.
                return System.Convert.ToInt32(newPosNum);
            }
            catch
            {
                return PosNum;
            }
        }

        /// <summary>
        /// Die Methode addSectional wertet das übergebene Schnittmodelel aus.
        /// Es öffnet den Dialog zur Eingabe der Positionsnummer und des Beschreibungstextes.
        /// Aus dem Schnittmodell werden Linien, Polygone und Schichten des Models ausgelesen und
        /// als BaseObject bereitgestellt.
        /// </summary>
        /// <param name="sectionalResults">neues Schnittmodellobjekt</param>
        /// <returns>true, wenn die Übernahme erfolgreich war</returns>
        bool addSectional(IfcSectional sectionalResults)
        {
            // Kopie der aktiven View
            sourceView = Application.ActiveView;

            // Needs both the PsiTherm object and a newly created detail element; if either is
            // missing the method returns false before any dialog is shown.
            IPsiTherm psiTherm = PsiTherm.PsiTherm.PsiThermObject;
            if (psiTherm == null)
                return false;

            // The detail is created in the active view; the guides and heat areas below go into
            // its document, foil and element.
            IPsiDetailElement defaultElement = psiTherm.CreatePsiThermView(this.sourceView, 20.0);
            if (defaultElement == null)
                return false;

            
			if (nullMaterial == null)
			{
				nullMaterial = AECManager.MaterialDatabase.FindMaterial("September-012");
			}
            PosNumDescriptionDialog dlg = new PosNumDescriptionDialog(getNextPosNum(), "");
            dlg.StartPosition = FormStartPosition.CenterParent;
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                // The confirmed number becomes the new counter, so the next proposal follows it:
                // entering 10 here makes the next proposal 11.
                PosNum = convertPosNumIntoInt(dlg.PositionNumber);
                defaultElement.SetPostionLettering(dlg.PositionNumber, dlg.Description);
                // Recording the position text and the detail's GUID in TheBackResults is what
                // later lets the back action offer the final save.
                sectionalResults.TheBackResults = new IfcSectional.BackResults
                    {
                        PosNum = dlg.PositionNumber,
                        PosTxt = dlg.Description,
                        GuidId = defaultElement.ObjectGuid
                    };
                dlg.Dispose();
            }
            else
            {
                // Cancelling returns false after the detail element has already been created, so
                // it stays in the view without any imported geometry.
                dlg.Dispose();
                return false;
            }
            #region Schnittmodell mit Linien
            {
                GuideLineType guideLineType = GuideLineType.Segment;
                // Guide settings come from the registered BGuide module, or from a new default
                // instance after a logged warning, and are then set to solid, dark-green
                // horizontal segments.
                GuideProperties guideProps = (GuideProperties)Application.BaseProps.FindBaseProperties(
                                    typeof(BGuide), 0);
                if (guideProps == null)
                {
                    Logging.Log(this, LocalizedTexts.IfcMessGuide, LocalizedTexts.IfcMessGuideCont, LoggingType.Warning);
                    guideProps = new GuideProperties();
                }
                guideProps.GuideType = GuideType.Horizontal;
                guideProps.LineType = guideLineType;
                guideProps.LineProps.LineStyle = LineStyle.Solid;
                guideProps.LineProps.PenStyle = PenStyle.Massiv_Level1;
                guideProps.LineProps.LineColor = Color.DarkGreen;


                // Each section line becomes a guide on the detail's foil. UndoMode.None keeps these
                // insertions out of undo.
                foreach (Line2 line in sectionalResults.TheResults.Lines)
                {

                    Vector3 pt1 = new Vector3(line.p1);
                    Vector3 pt2 = new Vector3(line.p2);

                    BGuide newBphGuide = new BGuide(defaultElement.ParentDocument, true,
                        GuideType.Horizontal, GuideLineExtensionType.Tangent,
                        guideLineType, guideProps, pt1, pt2);
                    defaultElement.ParentDocument.Insert(newBphGuide, defaultElement.ParentFoil,
                        Document.UndoMode.DontRecord);
                }
            }

            #endregion
            #region Schnittmodell mit Materialschichten (Flächen)
            foreach (IfcSectional.PsiThermContour pC in sectionalResults.TheResults.Contours)
            {
                // Contours whose material keyword matches either of these two choices are skipped
                // and create no heat area. A null material skips these comparisons.
                if (pC.Material != null && pC.Material.ElementKeyWord == LocalizedTexts.IfcChoice2)
                    continue;
                if (pC.Material != null && pC.Material.ElementKeyWord == LocalizedTexts.IfcChoice3)
                    continue;

                // The database entry with the contour's material name is cloned, or the default
                // material is cloned and renamed, and only the clone is changed below; contours
                // without a material keep null here and add no heat areas.
                AECMaterial material = null;
                if (pC.Material != null)
                {
                    AECMaterial materialMy = AECManager.MaterialDatabase.FindMaterial(pC.Material.C1MaterialName);
                    if (materialMy != null)
                    {
                        material = materialMy.Clone() as AECMaterial;
                    }
                    else
                    {
                        material = AECMaterial.Default.Clone() as AECMaterial;
                        material.Name = pC.Material.C1MaterialName;
                    }

                }
                if (material != null)
                {
                    // Conductivity and fill color taken from the IFC contour replace the cloned
                    // values, and every polygon of the contour becomes its own heat area with this
                    // material.
                    material.SetThermalConductivity(pC.Material.Lambda);
                    material.FillStyle.FillColor = pC.Material.HeatColor;
                    foreach (Poly2 poly in pC.PolyList)
                    {
                        defaultElement.CreateHeatArea(poly, material, false, eMeshDensity.Normal, false);
                    }
                }
            }
            #endregion
            // Zooms the detail to show all inserted content before reporting success.
            defaultElement.ZoomAll();
            return true;
        } // addSectional()

        /// <summary>
        /// Hinzufügen der Iso-Anzeige im Menu Isometry
        /// </summary>
        private void IFCRepository()
        {

        }
        #endregion ILicenseComponent-Grundlagen Members
        #region ILicenseComponent members

        /// <summary>
        /// Dispose IPlugIn things
        /// </summary>
        public void Dispose()
        {
        }

        /// <summary>
        /// Description of the PlugIn
        /// </summary>
        public string Description
        {
            get
            {
                return (descriptionStr);
            }
        }

        /// <summary>
        /// Author of the PlugIn
        /// </summary>
        public string Author
        {
            get
            {
                return (authorStr);
            }
        }

        /// <summary>
        /// Name of the PlugIn
        /// </summary>
        public string Name
        {
            get
            {
                return (nameStr);
            }
        }

        /// <summary>
        /// Version of the PlugIn
        /// </summary>
        public string Version
        {
            get
            {
                return (versionStr);
            }
        }
        #endregion ILicenseComponent Members

        #region Callback-Handler

        void Document_DocumentWritten(DocumentEventArgs e)
        {
        }
        void Doc_DocumentClosed(DocumentEventArgs e)
        {
            // Every closed document writes the current default file name, whether or not it has
            // changed.
            eckbandSettingsDlg_Closed(this, new EventArgs());
        }
        /// <summary>
        /// Aufgerufen wenn auf den Menüeinträge unter Project-Menu geklickt wird
        /// </summary>
        /// <param name="view">die aktuelle View </param>
        void menuClick(IView view, string key)
        {
            try
            {
                // The menu path reuses the tool handler; the handler does not use its action ID,
                // so Guid.Empty is passed.
                ToolTest1Function(view, Guid.Empty);
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }

        void viewActivated(IView view)
        {

        }
        #endregion Callback-Handler



        /// <summary>
        /// Key passed to every SevLockHelper call in this class and written into the license
        /// properties string in InitialLEDs.
        /// </summary>
        public string ApplicationID
        {
            get { return "IFC-Plugin"; }
        }

        static void SetExportPath()
        {
        }

        #region IPlugIn Members

        public bool IsLicensed
        {
            get
            {
                InitialLEDs();
                // Licensed means at least one trial day is left for this ID: a count of 0 or below
                // returns false, and 1 or more returns true.
                if (SevLockHelper.TrialDaysLeft(ApplicationID) < 1)
                {
                    return false;
                }
                return true;
            }
        }

        #endregion

        #region ILicenseComponent Members


        /// <summary>
        /// PluIns are only used in demo version
        /// </summary>
        public int TrialDaysLeft
        {
            get
            {
                InitialLEDs();
                // Demo builds report the application's own count, which InitialLEDs may have
                // filled; all others ask the lock helper for this ID.
                if (Application.Version.IsDemo)
                {
                    return Application.Version.TrialDaysLeft;
                }
                return SevLockHelper.TrialDaysLeft(ApplicationID);
            }
        }

        public bool TrialExpired
        {
            get
            {
                InitialLEDs();
                // Access is initialized before the expiry query; any nonzero result from
                // HasExpired counts as expired.
                bool res = SevLockHelper.InitializeAccess(ApplicationID, FeatureFlag);
                return SevLockApi.HasExpired() != 0;
            }
        }

        public bool ShowLicense
        {
            get { return true; }
        }

        public bool DisabledLicense
        {
            get
            {
                // Without a special edition only a demo version disables the license; with a
                // special edition it is disabled only when the base module is unlicensed.
                if (Application.Version.SpecialEditionName == null)
                {
                    if (Torvolio.CyCore.Application.Version.IsDemo)
                    {
                        return true;
                    }

                    return false;
                }

                if (!Application.Version.BaseModulIsLicensed)
                {
                    return true;
                }

                return false;
            }
        }

        public int ReadLicenseFile(string path)
        {
            try
            {
                return 1;
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
                return 0;
            }
        }

        public int LastErrorCode
        {
            get
            {
                // InitializeAccess runs before the error code is read, so each query reports the
                // state after a fresh access attempt for this ID and FeatureFlag.
                bool res = SevLockHelper.InitializeAccess(ApplicationID, FeatureFlag);
                return (int)SevLockApi.LastErrorCode();
            }
        }
        #endregion


        void InitialLEDs()
        {
            // Returns at once unless SevLockHelper.IsHott is set, and after one successful match
            // every later call also returns here.
            if (!SevLockHelper.IsHott)
                return;
            if (licsInitialized)
                return;
            // The concatenated feature keys form one search string that has to occur in the host's
            // plug-in data for this plug-in.
            String pathAndFeatureFlags = "";
            pathAndFeatureFlags += @"<FEATURE_KEY_1>";
            pathAndFeatureFlags += @"<FEATURE_KEY_2>";
            pathAndFeatureFlags += @"<FEATURE_KEY_3>";
            pathAndFeatureFlags += @"<FEATURE_KEY_3>";
            DemoFlag = Torvolio.CyCore.Application.PlugInHost.GetPluginDataString(this);
            // A null data string or a missing match leaves licsInitialized false, so the next call
            // tries the whole setup again.
            if (DemoFlag != null)
                if (DemoFlag.IndexOf(pathAndFeatureFlags) >= 0)
                {
                    licsInitialized = true;
                    String strHot = SevLockHelper.StrHot;
                    String strStud = SevLockHelper.KeyStudent;
                    String strDemo = SevLockHelper.KeyDemo;
                    DemoFlagTest = pathAndFeatureFlags;
                    // An upper-cased copy of the data is searched for the demo and student keys.
                    String flagValue = DemoFlag.ToUpper();
                    bool isDemo = flagValue.IndexOf(strDemo) >= 0;
                    bool isStudent = flagValue.IndexOf(strStud) >= 0;
                    int featureFlag = 270;
                    // Built as semicolon-separated key=value pairs: the application ID, the
                    // feature flag, student and demo as True or False, and the product version.
                    String propertiesString = SevLockHelper.KeyAppID + "=" +
                        ApplicationID +
                        ";" + strHot + "=" + featureFlag.ToString() +
                        ";" + strStud + "=" + isStudent.ToString() +
                        ";" + strDemo + "=" + isDemo.ToString() +
                        ";" + SevLockHelper.KeyVersion + "=" + System.Windows.Forms.Application.ProductVersion
                        ;

                    // Demo is cleared first and set again only if InitSevlock returns 1 and the
                    // demo key was found; Student is only ever set here, never cleared.
                    Application.Version.Demo = false;
                    if (SevLockHelper.InitSevlock(propertiesString) == 1)
                    {
                        if (isDemo)
                            Application.Version.Demo = true;
                        if (isStudent)
                            Application.Version.Student = true;
                        // The trial days are copied from the lock helper so that TrialDaysLeft can
                        // return them on demo builds.
                        Application.Version.TrialDaysLeft = SevLockHelper.TrialDaysLeft(ApplicationID);
                    }
                }
        }

    }
}
