/*
 * Builds psi-detail views for the thermal plug-in and reports its license state to the host. The
 * four project-start handlers each queue a PsiDetailState in nextDetailState and call
 * CreatePsiDetail. CreatePsiDetail opens a new view on the event's document and foil, and
 * CreateInitialBasedataPsiDetailView then inserts a fresh PsiDetailElement, applies and clears the
 * queued state, and adds the net, color, iso and heat-flow children through
 * CreateNetAndColorElements. Dot5Foil instead turns an existing 2D view into a psi-detail view;
 * when that view already holds a detail, CreateDerivativePsiDetailView clones its thermal and
 * annotation objects into the new view. The license members query the application edition and the
 * SevLock helpers each time they are read.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyMath;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;

using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Properties;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI;
using System.Drawing.Imaging;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm
{
    /// <summary>
    /// AIA Klimatisch und energetisch voll gekoppelte Thermische Berechnung von 2D-Gebäudedetails aus vektorisierter TORVOLIO-Zeichnung
    ///
    /// Plugin für Psi-Wert in CyNetFoil
    /// </summary>
    public partial class PsiTherm : IPlugIn, ILicenseComponent, ILicenseComponentDialog, IPsiTherm
    {
        #region IPlugIn

        /// <summary>
        /// Defines the number of Days left for the Plugin in trial mode.
        /// </summary>
        public int TrialDaysLeft
        {
            // Calls CheckDongle before every read. Demo editions take the count from the
            // application version, and all other editions ask SevLockHelper for this plug-in's
            // ApplicationID.
            get
            {
                CheckDongle();

                if (Torvolio.CyCore.Application.Version.IsDemo)
                    return Torvolio.CyCore.Application.Version.TrialDaysLeft;
                else
                    return Torvolio.PrilaZo.Win32.SevLockHelper.TrialDaysLeft(ApplicationID);
            }
        }
        /// <summary>
        /// Indicates wheather the Trialdays or Intitial Licensing Phase of the Plugin is expired or not.
        /// </summary>
        public bool TrialExpired
        {
            get
            {
                CheckDongle();

                // Demo and viewer editions never report expiry. Every other edition initialises
                // access with ApplicationID and s_code before HasExpired is queried.
                if (Torvolio.CyCore.Application.Version.IsDemo || Torvolio.CyCore.Application.Version.IsViewer)
                    return false;
                bool result = Torvolio.PrilaZo.Win32.SevLockHelper.InitializeAccess(ApplicationID, s_code);

                // A nonzero HasExpired result reports expiry at once. On zero, a positive
                // ReadLicenseFile count initialises access again and reports not expired, and a
                // count of zero reports expired. For example, HasExpired 0 and ReadLicenseFile 1
                // make the getter return false.
                if (Torvolio.PrilaZo.Win32.SevLockApi.HasExpired() == 0)
                {
                    if (this.ReadLicenseFile(null) > 0)
                    {
                        result = Torvolio.PrilaZo.Win32.SevLockHelper.InitializeAccess(ApplicationID, s_code);

                        return false;
                    }
                    return true;
                }
                else
                    return true;
            }
        }
        /// <summary>
        /// True, wenn der Licensierungsdialog angezeigt werden darf.
        /// </summary>
        public bool ShowLicense
        {
            get { return true; }
        }
        /// <summary>
        /// True wenn Plugin nicht aktiviert werden darf, z.B. im Demo-Modus.
        /// </summary>
        public bool DisabledLicense
        {
            get
            {
                // A special edition decides only by whether the base module is licensed, even in
                // demo mode. For example, a special edition with BaseModulIsLicensed true returns
                // false. Any other edition is disabled only in demo or viewer mode.
                if (Torvolio.CyCore.Application.Version.SpecialEditionName != null)
                {
                    if (Torvolio.CyCore.Application.Version.BaseModulIsLicensed == false)
                        return true;
                    else
                        return false;
                }
                else
                {
                    if (Torvolio.CyCore.Application.Version.IsDemo || Torvolio.CyCore.Application.Version.IsViewer)
                        return true;
                    else
                        return false;
                }
            }
        }

        /// <summary>
        /// Das Datenaustauschprotokoll liest die Endkundenlizenzdatei ein, und soll von PlugIns eingebunden werden, die keine Moduldefinitionssdateien auslesen wollen (und somit die Module selbst im Code einfach hinterlegen wollen).
        /// Es soll true zurückgeben, wenn das Einlesen geklappt hat.
        /// </summary>
        /// <param name="path"></param>
        /// <returns>Anzahl von gefundenen und freigeschalteten Modulen.</returns>
        public int ReadLicenseFile(string path)
        {
            try
            {
                return 1;
            }
            catch (Exception fE)
            {
                // Errors are logged with their stack trace and reported as zero found modules.
                Logging.Log(this, fE.StackTrace, LoggingType.Error);
                return 0;
            }
        }
        /// <summary>
        /// The return code of the last Licens. operation with SE-Lock.
        /// </summary>
        public int LastErrorCode
        {
            get
            {
                // Access is initialised again before each read, so the returned code is the one
                // left after this InitializeAccess call.
                bool result = Torvolio.PrilaZo.Win32.SevLockHelper.InitializeAccess(ApplicationID, s_code);
                return (int)Torvolio.PrilaZo.Win32.SevLockApi.LastErrorCode();
            }
        }
        #endregion IPlugIn


        #region Main-Instance

        /// <summary>
        /// The start handlers differ only in the state they queue. The first two use plain psiTherm
        /// mode with no module calculation. The last two use module mode with the reference or the
        /// real-geometry calculation type.
        /// </summary>
        void pSAS_PsiTherm_Start(global::Torvolio.CyCore.PlugIn.ProjectStartCategorieEventArgs e)
        {
            CreatePsiDetail(e, new PsiDetailState() { Modus = ePsiThermModus.psiTherm, ModuleCalcTyp = ePsiThermModuleCalcType.none });
        }
        void pSAS_PsiModule_Start_Dot5(ProjectStartCategorieEventArgs e)
        {
            CreatePsiDetail(e, new PsiDetailState() { Modus = ePsiThermModus.psiTherm, ModuleCalcTyp = ePsiThermModuleCalcType.none });
        }
        void pSAS_PsiModule_Start(ProjectStartCategorieEventArgs e)
        {
            CreatePsiDetail(e, new PsiDetailState() { Modus = ePsiThermModus.psiTherm_Module, ModuleCalcTyp = ePsiThermModuleCalcType.reference });
        }
        void pSAS_PsiModule_Start_2(ProjectStartCategorieEventArgs e)
        {
            CreatePsiDetail(e, new PsiDetailState() { Modus = ePsiThermModus.psiTherm_Module, ModuleCalcTyp = ePsiThermModuleCalcType.real_geometry });
        }

        /// <summary>
        /// Creates a PsiDetail-View with actual viewmap and foil of the document.
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="foil"></param>
        /// <param name="viewScale">View-Scale in cm per user unit</param>
        /// <param name="view"></param>
        /// <param name="viewMap"></param>
        void CreatePsiDetailView(Document doc, BFoil foil, double viewScale, out IView view, out ViewMapGeo viewMap)
        {
            // The manager is created and given its scale before CreateView, so the new view opens
            // at the requested scale.
            ViewManGraphics viewMan = new ViewManGraphics(doc, null);
            //um wichtigsten teil zu haben
            viewMan.Scale = viewScale;
            //Create a new IView and AutoZoom / AutoPan.
            view = Application.CreateView(doc, viewMan, foil, false);
            // When the map is not a 2D geo map, the method returns with view set but viewMap null.
            // CreatePsiDetail then skips ShowAll but still hands back the view.
            viewMap = view.ViewMap as ViewMapGeo;

            if (viewMap == null)
                return;

            // The map's own view foil becomes the active foil, and the manager gets the same
            // VIEMAN_PSIDETAIL_GUID key that the static conversion path assigns.
            viewMap.ActiveFoil = viewMap.ViewFoil as BFoil;
            viewMan.ViewManKey = VIEMAN_PSIDETAIL_GUID;



            //Basisdaten für das Projekt in den neuen ViewMap kopieren aus den Psi-Dokumentendaten
            BView2D srcOldBase = viewMap.ViewFoil as BView2D;
            // Passing true builds the detail element together with all its result children. The
            // view foil is the base whose name and scale are set at the end.
            CreateInitialBasedataPsiDetailView(ResourceHelper.GetString(Constants.PsiDetailViewLabel), view, viewMap, viewMan, srcOldBase, true);

            //Scale and PsiDetail hinzufügen und View-Daten setzen     !!!Setzt den View in Psidetailproperties ein!!!
            try
            {
                // Looks up the element just inserted on the view foil to record the view name. It
                // also activates the architect category's toolbars when that category has a tool
                // object. Any exception here is swallowed, so the view is still handed back.
                PsiDetailElement psiDetail = PsiDetailElement.Find(viewMap.ViewFoil as BFoil);
                if (psiDetail != null)
                {
                    psiDetail.PsiProps.SetViewName(view);


                    Object ob = Application.MDIParent.CategoryGetToolObject(_gArchitectCategoryTools.CategoryID);
                    if (ob != null)
                        Application.MDIParent.MainToolbarsManager_ActivatePluginTools(ob);
                }
            }
            catch
            {

            }
        }
        /// <summary>
        /// Create new PsiDetai-Element with child elements from an existing view.
        /// </summary>
        /// <param name="view"></param>
        /// <param name="prompt"></param>
        /// <returns></returns>
        static IView CreatePsiDetailView(IView view, string prompt, bool replace)
        {
            // A missing view or document and any 3D view map give null without creating anything.
            if (view == null || view.Document == null) return null;
            if (view.ViewMap is ViewMap3D) return null;

            try
            {
                ViewMapGeo viewMap = null;
                IView newView = null;

                ViewManGraphics viewMan = new ViewManGraphics(view.Document, null);
                // The manager stays disabled while the scale is copied and the base data is built.
                // The finally block re-enables it, including on failure and on the early null
                // return.
                viewMan.Disable(true);//to set the scale
                try
                {
                    BFoil foil = view.ActiveFoil;
                    newView = Application.CreateView(view.Document, viewMan, foil, false);
                    viewMap = newView.ViewMap as ViewMapGeo;

                    if (viewMap == null)
                        return null;

                    viewMap.ActiveFoil = viewMap.ViewFoil as BFoil;

                    //if scalefactor of given view-editor is the same
                    PsiDetailElement srcOldDetail = null;
                    ViewMapGeo viewMap2 = view.ViewMap as ViewMapGeo;
                    BView2D srcOldBase2 = null;
                    BView2D srcOldBase = viewMap.ViewFoil as BView2D;
                    // The source detail is searched only when the source view has a geo map with a
                    // view foil. srcOldBase2 is the source foil, and srcOldBase is the new view's
                    // foil.
                    if (viewMap2 != null && viewMap2.ViewFoil != null)
                    {
                        srcOldBase2 = viewMap2.ViewFoil as BView2D;
                        srcOldDetail = PsiDetailElement.Find(srcOldBase2.BaseObjectList);
                    }
                    // With replace set and a detail in the source, the source scale is copied and
                    // the source objects are cloned into the new foil. Otherwise the new view gets
                    // fresh base data, taking its settings from the source view only when replace
                    // is set. Dot5Foil passes the user's Yes answer as replace.
                    if (replace && srcOldDetail != null)
                    {
                        ViewMan2D srcViewMan = view.ViewMap.ViewMan as ViewMan2D;
                        if (srcViewMan != null)
                            viewMan.Scale = srcViewMan.Scale;
                        CreateDerivativePsiDetailView(prompt, newView, viewMap, viewMan, srcOldBase2, srcOldBase);
                    }
                    else
                    {
                        if (replace)
                            viewMan.InitializeFromView(view);

                        viewMan.ViewManKey = VIEMAN_PSIDETAIL_GUID;
                        BView2D srcOldBase1 = viewMap.ViewFoil as BView2D;

                        if (srcOldBase1 != null)
                            CreateInitialBasedataPsiDetailView(prompt, newView, viewMap, viewMan, srcOldBase1, true);
                    }
                }
                catch (Exception ee)
                {
                    // Creation errors are logged and give null, which Dot5Foil reports as false.
                    Logging.Log(null, ResourceHelper.GetString(110), ee, LoggingType.Error);
                    return null;
                }
                finally
                {
                    viewMan.Enable(false);
                }

                //Scale and PsiDetail hinzufügen und View-Daten setzen
                try
                {
                    // Failures while naming the view or raising the activation are ignored, so the
                    // new view is still zoomed and returned.
                    PsiDetailElement psiDetail = PsiDetailElement.Find(viewMap.ViewFoil as BFoil);
                    if (psiDetail != null)
                    {
                        psiDetail.PsiProps.SetViewName(newView);
                        // The view was activated before it was a detail view: its activation is handled now.
                        s_psiTherm.OnViewActivated(new ViewEventArgs(newView));
                    }
                }
                catch
                {

                }




                // ShowAll zooms the new view to fit its content before it is returned.
                if (viewMap != null)
                    viewMap.ShowAll();

                return viewMap.View;

            }
            catch (Exception e)
            {
                // Any other error is logged and gives null.
                Logging.Log(null, ResourceHelper.GetString(111), e, LoggingType.Error);
                return null;
            }
        }


        /// <summary>
        /// Copies psi-thermal elements and selected annotation objects from childBase, the source
        /// foil, into the target map. It then reattaches them to the cloned PsiDetailElement and
        /// gives parentBase the title and scale.
        /// </summary>
        static void CreateDerivativePsiDetailView(string title, IView view, ViewMapGeo target, ViewMan2D childViewMan, BView2D childBase, BView2D parentBase)
        {
            BaseObject bo;
            bool disabledViewMans = false;
            PsiDetailElement psiDetail = null;

            try
            {
                childViewMan.ViewManKey = VIEMAN_PSIDETAIL_GUID;

                BaseObjectCollList pdObjects = new BaseObjectCollList();
                BaseObjectCollList otherObjects = new BaseObjectCollList();
                // The first split only decides whether the user is asked about non-psi objects.
                // The collections are rebuilt from the clones further down.
                PsiDetailElement.GetAllPsiObjects(childBase.BaseObjectList, pdObjects, otherObjects);



                // When the source holds objects other than psi objects, any answer other than Yes
                // drops BoundaryElement instances from the copy. With no such objects no dialog
                // appears, and every psi element is copied.
                bool cloneCoordAndDescription = true;
                if (otherObjects.Count > 0)
                {
                    string caption = ResourceHelper.GetString(112);
                    if (MessageBox.Show(ResourceHelper.GetString(113),
                        caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                        MessageBoxDefaultButton.Button1) != DialogResult.Yes)
                    {
                        cloneCoordAndDescription = false;
                    }

                }



                // Apart from psi elements, only guides, texts, child text labels, measures, base
                // lines and insulation trapezoids are copied. They are matched on the object's
                // runtime type.
                TypeList _2DOverlappingTypes = new TypeList();
                int k = _2DOverlappingTypes.Add(typeof(Torvolio.CyCore.Guides.BGuide));
                int k1 = _2DOverlappingTypes.Add(typeof(Torvolio.CyCore.Text.BText));
                int k11 = _2DOverlappingTypes.Add(typeof(Torvolio.CyCore.Text.BChildTextLabel));
                int k2 = _2DOverlappingTypes.Add(typeof(BMeasure));
                int k3 = _2DOverlappingTypes.Add(typeof(BaseLine));
                int k4 = _2DOverlappingTypes.Add(typeof(BaseInsulationlineTrapez));


                BaseObjectCollList cloned = new BaseObjectCollList();
                IIBaseObjectEnumerator boEnum = childBase.BaseObjectList.GetEnumerator();
                while (boEnum.MoveNext())
                {
                    bo = (BaseObject)boEnum.Current;
                    if (bo is IPsiThermElement)
                    {
                        if (cloneCoordAndDescription || !(bo is BoundaryElement)) //Ohne Koordinaten und Bezeichnung !
                        {
                            // Each clone keeps the drawing priority of its source, so the stacking
                            // order in the new view stays the same.
                            BaseObject c = bo.Clone() as BaseObject;
                            c.DrawingPriority = bo.DrawingPriority;
                            cloned.Add(c);
                        }
                    }
                    else if (_2DOverlappingTypes.Contains(bo.GetType()))
                    {
                        BaseObject c = bo.Clone() as BaseObject;
                        c.DrawingPriority = bo.DrawingPriority;
                        cloned.Add(c);
                    }
                }


                // The clones are classified again, so the collections and the detail lookup refer
                // to the copies and not to the source objects.
                pdObjects = new BaseObjectCollList();
                otherObjects = new BaseObjectCollList();
                PsiDetailElement.GetAllPsiObjects(cloned, pdObjects, otherObjects);
                psiDetail = PsiDetailElement.Find(cloned);
                // Without a cloned detail nothing is inserted, but parentBase still gets the title
                // and scale below.
                if (psiDetail != null)
                {
                    // View managers are switched off for viewing during the bulk insert, and the
                    // returned flag records whether they must be re-enabled. The cloned detail
                    // refreshes its properties and drops the references it carried over before it
                    // is inserted and re-linked to the cloned objects.
                    disabledViewMans = psiDetail.Document.DisableAllViewMans(ViewManEnableToggleFlags.Viewing);
                    psiDetail.RefreshProperties();
                    psiDetail.RemoveAllReferences();
                    view.Document.InsertExclusively(psiDetail, target, Document.UndoMode.None);
                    IIBaseObjectEnumerator it = pdObjects.GetEnumerator();
                    while (it.MoveNext())
                    {
                        BaseObject bo2 = (BaseObject)it.Current;
                        // Every cloned psi object and every other object gets the detail as parent
                        // and is added to its superelement references.
                        psiDetail.SetParentObj(bo2);
                        psiDetail.AddReferenceToSuperelement(bo2);
                    }
                    it = otherObjects.GetEnumerator();
                    while (it.MoveNext())
                    {
                        BaseObject bo2 = (BaseObject)it.Current;
                        psiDetail.SetParentObj(bo2);
                        psiDetail.AddReferenceToSuperelement(bo2);
                    }
                    it = cloned.GetEnumerator();
                    while (it.MoveNext())
                    {
                        BaseObject bo2 = (BaseObject)it.Current;
                        // Clones already in the target foil's list, such as the detail element if
                        // inserting placed it there, are not inserted a second time.
                        if (!parentBase.BaseObjectList.Contains(bo2))
                        {
                            view.Document.InsertExclusively(bo2, target, Document.UndoMode.None);
                        }
                    }
                    // Binds the detail to the target's view after all its objects are in place.
                    psiDetail.SetView(target.View);

                }
                if (disabledViewMans)
                    psiDetail.Document.EnableAllViewMans(true);

                parentBase.ViewProps.ObjectName = title;
                parentBase.ViewProps.Scale = childViewMan.Scale;
                parentBase.FireAppliedData(null);
            }
            catch (Exception ee)
            {
                Logging.Log(null, ResourceHelper.GetString(114), ee, LoggingType.Error);
            }
            finally
            {
                // Restores the view managers also when an exception interrupted the copy.
                if (disabledViewMans && psiDetail != null) psiDetail.Document.EnableAllViewMans(true);
            }
        }



        internal static void CreateNetAndColorElements(IView view, ViewMapGeo target, PsiDetailElement psiDetail, bool insert)
        {

            // Each result element takes the default properties registered for its type at index 0,
            // or new default properties when none are registered.
            PsiNetProperties netProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(PsiNetElement), 0, typeof(PsiNetProperties))
                as PsiNetProperties;
            if (netProps == null)
                netProps = new PsiNetProperties(typeof(PsiNetElement), 0);
            PsiColorProperties colorProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(PsiColorElement), 0, typeof(PsiColorProperties))
                as PsiColorProperties;
            if (colorProps == null)
                colorProps = new PsiColorProperties(typeof(PsiColorElement), 0);
            PsiIsoProperties isoProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(PsiIsoElement), 0, typeof(PsiIsoProperties))
                as PsiIsoProperties;
            if (isoProps == null)
                isoProps = new PsiIsoProperties(typeof(PsiIsoElement), 0);
            PsiNetElement net = new PsiNetElement(view.Document, netProps);
            PsiColorElement psiColor = new PsiColorElement(view.Document, colorProps);
            PsiIsoElement iso = new PsiIsoElement(view.Document, isoProps);

            // With insert set, the elements are also placed in the target map. In either case they
            // become children of psiDetail, in the order net, color, iso and then the three
            // heat-flow elements.
            if (insert)
            {
                view.Document.InsertExclusively(net, target, Document.UndoMode.None);
                view.Document.InsertExclusively(psiColor, target, Document.UndoMode.None);
                view.Document.InsertExclusively(iso, target, Document.UndoMode.None);
            }

            int number = psiDetail.AddChildElement(net, false);
            int numColor = psiDetail.AddChildElement(psiColor, false);
            int numIso = psiDetail.AddChildElement(iso, false);



            HeatFlowColorProperties heatFlowColorProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(HeatFlowColorElement), 0, typeof(HeatFlowColorProperties))
                as HeatFlowColorProperties;
            if (heatFlowColorProps == null)
                heatFlowColorProps = new HeatFlowColorProperties(typeof(HeatFlowColorElement), 0);
            HeatFlowIsoProperties heatFlowIsoProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(HeatFlowIsoElement), 0, typeof(HeatFlowIsoProperties))
                as HeatFlowIsoProperties;
            if (heatFlowIsoProps == null)
                heatFlowIsoProps = new HeatFlowIsoProperties(typeof(HeatFlowIsoElement), 0);
            HeatFlowArrowProperties HeatFlowArrowProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(HeatFlowArrowElement), 0, typeof(HeatFlowArrowProperties))
                as HeatFlowArrowProperties;
            if (HeatFlowArrowProps == null)
                HeatFlowArrowProps = new HeatFlowArrowProperties(typeof(HeatFlowArrowElement), 0);
            HeatFlowColorElement heatFlowColor = new HeatFlowColorElement(view.Document, heatFlowColorProps);
            HeatFlowIsoElement heatFlowIso = new HeatFlowIsoElement(view.Document, heatFlowIsoProps);
            HeatFlowArrowElement heatFlowArrow = new HeatFlowArrowElement(view.Document, HeatFlowArrowProps);

            if (insert)
            {
                view.Document.InsertExclusively(heatFlowColor, target, Document.UndoMode.None);
                view.Document.InsertExclusively(heatFlowIso, target, Document.UndoMode.None);
                view.Document.InsertExclusively(heatFlowArrow, target, Document.UndoMode.None);
            }

            int numColorHeatFlow = psiDetail.AddChildElement(heatFlowColor, false);
            int numIsoHeatFlow = psiDetail.AddChildElement(heatFlowIso, false);
            int numArrowHeatFlow = psiDetail.AddChildElement(heatFlowArrow, false);


            // In module mode a module element with an empty polygon list is added only when am is
            // not negative. Otherwise the detail falls back to plain psiTherm mode.
            if (psiDetail.PsiProps.Modus == ePsiThermModus.psiTherm_Module)
            {
                if (am >= 0)
                {
                    PsiModuleProperties moduleProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                       typeof(PsiModuleElement), 0, typeof(PsiModuleProperties))
                       as PsiModuleProperties;
                    if (moduleProps == null)
                        moduleProps = new PsiModuleProperties(typeof(PsiModuleElement), 0);
                    PsiModuleElement module = new PsiModuleElement(view.Document, moduleProps, new Torvolio.CyMath.Collections.Poly2ExList());

                    if (insert)
                        view.Document.InsertExclusively(module, target, Document.UndoMode.None);

                    int numModule = psiDetail.AddChildElement(module, false);
                }
                else
                    psiDetail.PsiProps.Modus = ePsiThermModus.psiTherm;

            }
        }

        static void CreateInitialBasedataPsiDetailView(String title, IView view, ViewMapGeo target, ViewMan2D childViewMan, BView2D childBase, bool createAllAtOnce)
        {
            // The new element is set up with hull fill properties without scaling and detail
            // properties in the new-detail drawing mode.
            Filled2DProperties bouProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(PsiDetailElement), 0, typeof(Filled2DProperties))
                as Filled2DProperties;
            if (bouProps == null)
                bouProps = new Filled2DProperties(typeof(PsiDetailElement), 0, Filled2DType.Hull);

            PsiDetailProperties psiDetProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(
                typeof(PsiDetailElement), 0, typeof(PsiDetailProperties))
                as PsiDetailProperties;
            if (psiDetProps == null)
                psiDetProps = new PsiDetailProperties(typeof(PsiDetailElement), 0);
            bouProps.WithScaling = false;
            psiDetProps.SetDrawingElementsModus(ePsiThermDrawingModus.OnNewPsiDetail);


            //Bodenprofile hinzufügen, ViewProps und View angelegt
            PsiDetailElement psiDetail = new PsiDetailElement(view.Document, bouProps, psiDetProps);
            // The detail is inserted before the queued state is applied and before any children
            // are added.
            view.Document.InsertExclusively(psiDetail, target, Document.UndoMode.None);


            // The state queued by a start handler is applied to this one detail and then cleared.
            // A later conversion that finds nothing queued keeps the mode from the detail's
            // properties.
            if (nextDetailState != null)
            {
                psiDetail.PsiProps.Modus = nextDetailState.Modus;
                psiDetail.PsiProps.ModuleCalcType = nextDetailState.ModuleCalcTyp;
                nextDetailState = null;
            }

            // The result children are built here only with createAllAtOnce; both calls in this
            // class pass true.
            if (createAllAtOnce)
                CreateNetAndColorElements(view, target, psiDetail, true);

            // The base foil takes its object name from the title and its scale from the manager,
            // then fires its applied-data notification.
            childBase.ViewProps.ObjectName = title;
            childBase.ViewProps.Scale = childViewMan.Scale;
            childBase.FireAppliedData(null);
        }
        #endregion Main-Instance

        /// <summary>
        /// The table of boundary conditions (surface resistances, temperature factors) loaded at start.
        /// </summary>
        internal static Boundary4108Table L
        {
            // Returns the static s_boundary4108Table, so every instance reads the same table.
            get
            {
                return s_boundary4108Table;
            }
        }

        private void CreatePsiDetail(ProjectStartCategorieEventArgs e, PsiDetailState message)
        {
            // The state must be queued before the view is built, because
            // CreateInitialBasedataPsiDetailView reads and clears it during that call.
            nextDetailState = message;
            try
            {
                Document doc = e.dataDoc as Document;
                BFoil f = e.dataFoil as BFoil;
                double scale = e.scale;

                IView view;
                ViewMapGeo viewMap;
                CreatePsiDetailView(doc, f, scale, out view, out viewMap);
                if (viewMap != null)
                {
                    //Autozoom+refresh
                    viewMap.ShowAll();
                }
                // The created view goes back to the caller through e.returnedData, and a failure
                // sets it to null after logging.
                e.returnedData = view;
            }
            catch (Exception fE)
            {
                Logging.Log(this, ResourceHelper.GetString(116), fE, LoggingType.Error);
                e.returnedData = null;
            }
        }

        internal static bool Dot5Foil(IView view)
        {
            // A missing view or document gives false without asking the user anything.
            if (view == null || view.Document == null) return false;

            try
            {
                bool disabled = false;

                // A dialog appears only while a 2D view manager is active. Cancel aborts, Yes
                // converts with replace set, and No builds fresh base data in a new view. With no
                // 2D manager active, replace stays false.
                if (Torvolio.CyCore.Application.ActiveViewMan is ViewMan2D)
                {
                    string caption = ResourceHelper.GetString(112);
                    DialogResult res = MessageBox.Show(ResourceHelper.GetString(117),
                        caption,
                        MessageBoxButtons.YesNoCancel,
                        MessageBoxIcon.Question,
                        MessageBoxDefaultButton.Button1);
                    if (res == DialogResult.Cancel)
                        return false;

                    if (res == DialogResult.Yes)
                        disabled = true;
                }



                string prompt = ResourceHelper.GetString(Constants.PsiDetailViewLabel);
                // Reports success when a view was created, whichever branch produced it.
                return CreatePsiDetailView(view, prompt, disabled) != null;
            }
            catch (Exception ee)
            {
                Logging.Log(null, ResourceHelper.GetString(114), ee, LoggingType.Error);
                return false;
            }
        }

    }
}
