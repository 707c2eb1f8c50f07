/*
 * Menu and tool callbacks for the PsiTherm3D plug-in, plus licence setup, element construction and
 * the entry points for heat-flow, chi-value and FEM-net work. Each tool callback checks that there
 * is a graphic view with a document, builds a tool and pushes it onto that document's ToolStack;
 * errors are logged and never rethrown. The calculation entry points first pass the
 * SolarLockInitialize(true) gate and then work on the detail element that FindPsiDetail3DElement()
 * returns. State is shared through static fields such as bw, which CreatePsiTherm3DMainCrtl fills.
 * The legend, colour-bar and ShowPsithermControl paths read bw, so they rely on that method having
 * run first.
 */
using System;
using System.Collections.Generic;
using System.Text;


using System.Windows.Forms;

using Brivelin.CyPlugIn;
using Brivelin.CyCore;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Settings;
//-------------------------
using Brivelin.PrilaZo;

using Brivelin.PrilaZo.Win32;

//----------------------------
using Brivelin.CyGUI.Drawing;
using Brivelin.CyAEC.Elements;

using A;

using Brivelin.CyCore.Licensing;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Forms;

using Brivelin.PlugIns.PsiTherm3D.Elements3D.Tools;

using Brivelin.PlugIns.PsiTherm3D.Mesh;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.ColorBar;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.MaterialLegend;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.BoundaryLegend;
using Brivelin.PlugIns.PsiTherm3D.ChiValue;
using Brivelin.AECPlus;

using Brivelin.PlugIns.PsiTherm3D.Views;

using Tool = Brivelin.CyCore.Tools.Tool;

namespace Brivelin.PlugIns.PsiTherm3D
{
    public partial class PsiTherm3D: IPlugIn, ILicenseComponent, ILicenseComponentDialog
    {
        // 
        // Callbacks for userdefined Tools (MenuStructure.ini - ToolsList)
        //

        private void CallbackCalculateChiValue(IView pView, System.Guid ToolID)
        {
            // Passes onlyNet as false. Any exception is logged with its stack trace only, so
            // nothing propagates back to the host that invoked the menu callback.
            try
            {
                CalculateChiValue(pView, false);

            } 
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// ToolID is ignored. The work is delegated to GenerateFemNet, and failures end up only in
        /// the log.
        /// </summary>
        private void CallbackGenerateFemNet(IView pView, System.Guid ToolID)
        {
            try
            {
                GenerateFemNet(pView);

            } 
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }


        private static void CallbackPsiTemperatureTool(IView pView, System.Guid ToolID)
        {
            try
            {
                // A null view, a non-graphic view or a view without a document makes the callback
                // do nothing, with no message to the user.
                if (pView != null)
                {


                    if (pView.IsGraphicView)
                    {
                        if (pView.Document != null)
                        {
                            // The tool is bound to the view's own document and active foil and
                            // gets a localized label as its text.
                            Tool pTool = new Elements3D.Tools.ToolTemperatureLabel(pView.Document, pView.ActiveFoil, ResourceHelper.GetString(ResIds.PSITHERM3D_TEXTTEMPERATURE));
                            pView.Document.ToolStack.Push(pTool, true);
                        }

                    }
                }

            } 
            catch (Exception exc)
            {
                // The method is static, so there is no instance to pass as the log sender and null
                // is used instead.
                Logging.Log(null, exc.StackTrace, LoggingType.Error);
            }
        }

        private static void CallbackPsiPrintBoxCreateTool(IView pView, System.Guid ToolID)
        {
            try
            {
                if (pView != null)
                {

                    if (pView.IsGraphicView)
                    {
                        if (pView.Document != null)
                        {
                            // The constants 2 and rtRoundOrUnion are passed to ToolPrintBox
                            // unchanged; how they are used is decided inside that tool.
                            Tool pTool = new Elements3D.Tools.ToolPrintBox(pView.Document, pView.ActiveFoil, ResourceHelper.GetString(ResIds.PSITHERM3D_PRINTBOX),
                                                                        2, ToolRectangle.RectType.rtRoundOrUnion);
                            pView.Document.ToolStack.Push(pTool, true);
                        }

                    }
                }

            } 
            catch (Exception exc)
            {
                Logging.Log(null, exc.StackTrace, LoggingType.Error);
            }
        }

        private static void CallbackCreateColorBarTool(IView pView, System.Guid ToolID)
        {
            try
            {
                if (pView != null)
                {

                    if (pView.IsGraphicView)
                    {
                        if (pView.Document != null)
                        {
                            // The Plot2DElement is looked up on the foil of bw.TheViewRef's view
                            // map, not on pView's foil. If bw or its view reference is null, or
                            // ViewFoil is not a BFoil, the resulting exception is caught below and
                            // only logged.
                            Tool pTool = new Elements3D.ColorBar.ToolColorBar(Plot2DElement.Find((BFoil)bw.TheViewRef.ViewMap.ViewFoil), pView,
                                                                          ResourceHelper.GetString(ResIds.PSITHERM3D_COLORBAR),
                                                                          Tool.ExclusiveMode.emExclusive);
                            pView.Document.ToolStack.Push(pTool, true);
                        }

                    }
                }

            } 
            catch (Exception exc)
            {

                Logging.Log(null, exc.StackTrace, LoggingType.Error);
            }
        }

        private static void CallbackCreateMaterialLegendTool(IView pView, System.Guid ToolID)
        {
            try
            {

                if (pView != null)
                {
                    if (pView.IsGraphicView)
                    {
                        if (pView.Document != null)
                        {
                            // Like the colour bar, this tool takes its foil from bw.TheViewRef
                            // rather than from pView, but passes ViewFoil without a cast.
                            Tool pTool = new Elements3D.MaterialLegend.ToolMaterialLegend(bw.TheViewRef.ViewMap.ViewFoil, pView,
                                                                          ResourceHelper.GetString(ResIds.PSITHERM3D_MATERIALLEGEND),
                                                                          Tool.ExclusiveMode.emExclusive);
                            pView.Document.ToolStack.Push(pTool, true);
                        }

                    }
                }

            } 
            catch (Exception exc)
            {
                Logging.Log(null, exc.StackTrace, LoggingType.Error);
            }
        }

        private static void CallbackCreateBoundaryLegendTool(IView pView, System.Guid ToolID)
        {
            try
            {
                if (pView != null)
                {
                    if (pView.IsGraphicView)
                    {
                        if (pView.Document != null)
                        {
                            // Follows the same pattern as the material legend, with the
                            // boundary-legend label.
                            Tool pTool = new Elements3D.BoundaryLegend.ToolBoundaryLegend(bw.TheViewRef.ViewMap.ViewFoil, pView,
                                                                          ResourceHelper.GetString(ResIds.PSITHERM3D_BOUNDARYLEGEND),
                                                                          Tool.ExclusiveMode.emExclusive);
                            pView.Document.ToolStack.Push(pTool, true);
                        }
                    }
                }
            }
            catch (Exception lexception)
            {

                Logging.Log(null, lexception.StackTrace, LoggingType.Error);
            }
        }

        private void CallbackPsiDetail3DCreateTool(IView pView, System.Guid ToolID)
        {
            try
            {
                // Returns silently when the licence gate fails; no tool is created and the user
                // gets no message from this method.
                if (!SolarLockInitialize(true))
                {
                    return;
                }

                SectionViewFunctions3D.CreateSectionViewTool(pView);
            } 
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }

        private void CallbackPsiDetail3DSectionViewTool(IView pView, System.Guid ToolID)
        {
            try
            {
                if (!SolarLockInitialize(true))
                {
                    return;
                }
                // The section tool draws with ToolPolygon.PolyType.ptTriPoly in exclusive mode,
                // uses the view's document and active foil, and passes null for its fourth
                // argument.
                SectionViewTool3D pSectionViewTool = new SectionViewTool3D(pView.Document, pView.ActiveFoil,
                                ResourceHelper.GetString(ResIds.PSITHERM3D_MENUSECTIONVIEW_TOOLTIP), null,
                                Tool.ExclusiveMode.emExclusive, ToolPolygon.PolyType.ptTriPoly);
                // events delegieren - da SectionViewTool3D Objekt TorvolioTool3dUniversal verwendet
                // und man auf dieser Ebene deshalb auch auf das Ereignis Reagiert
                pSectionViewTool.OnAddGuides += OnTorvolioTool3dUniversalAddGuides;
                // The guide handler is attached before the push, so any OnAddGuides event raised
                // while the tool is active reaches this class.
                pView.Document.ToolStack.Push(pSectionViewTool, true);
            } 
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }

        // Event, das von undervlying FFCAD3DTool kommt
        void OnTorvolioTool3dUniversalAddGuides(object sender, Brivelin.CyCore.CompleteContextMenuEventArgs e)
        {
            int iFound = ca.Count;
        }


        private bool OnMoveTransformTransform(object sender, TransformEventArgs e)
        {
            try
            {
                // The "as" cast yields null when the active view is not a 3D view map; this null
                // is what the following check tests.
                ViewMap3D pv = e.ActiveView.ViewMap as ViewMap3D;

                // wir brauchen auch ein 3dMoveAndCopyTool wenn wir ein Bezugspunkt
                // haben, das von außen her kommt
                if ((e.WithReferencePoint == false) && (pv == null))
                {
                    // With neither a reference point nor a 3D view, no tool is built and false
                    // goes back to the caller.
                    return (false);
                }

                // Only ttMove creates a tool; any other transform type leaves bSuccess false and
                // the method returns false.
                bool bSuccess = false;

                // MoveAndRotate
                if (e.Type == TransformEventArgs.eTransformtype.ttMove)
                {
                    // "hier Verschieben (MoveAndCopy-Tool)
                    // ActiveDocument, da wir nicht Schreibschutz eingrenzen wollen
                    DortaRo.Elements.MoveAndCopy.Tool3DMoveXYZ pTransformTool = new DortaRo.Elements.MoveAndCopy.Tool3DMoveXYZ(2,
                                                                  e.Objects, Brivelin.CyCore.Application.ActiveDocument, Brivelin.CyCore.Application.ActiveFoil,
                                                                  ResIds.PSITHERM3D_SELECT_MOVE, null, Tool.ExclusiveMode.emExclusive);

                    // The move tool is built on the application's ActiveDocument and ActiveFoil,
                    // not on e.ActiveView, and it shares the same guide handler as the section
                    // tool.
                    pTransformTool.OnAddGuides += OnTorvolioTool3dUniversalAddGuides;
                    Brivelin.CyCore.Application.ActiveDocument.ToolStack.Push(pTransformTool, true);
                    bSuccess = true;
                }

                // MoveAndCopy
                return (bSuccess);
            } 
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
                // After logging, true is returned, so the caller gets the same result as for a
                // successful push.
                return (true);
            }
        }



        /// <summary>
        /// Sets the application's Demo, Student and TrialDaysLeft flags from the host's plug-in
        /// data string and the SevLockHelper calls.
        /// </summary>
        private void UpdateSolarLockInformation()
        {
            // The method does nothing unless SevLockHelper.IsHott is set.
            if (!SevLockHelper.IsHott)
                return;
            // cf becomes true once the plug-in data has matched, so the rest of the method runs at
            // most once while cf stays set.
            if (cf)
                return;

            // The marker text is built by joining resource constants; the plug-in data must
            // contain it as a substring for any licence processing to happen.
            string DemoStr = "";
            DemoStr += ResIds.STSTH_SIGNED_1;
            DemoStr += ResIds.STSTH_SIGNED_2;
            DemoStr += ResIds.STSTH_SIGNED_3;
            DemoStr += ResIds.STSTH_SIGNED_3;

            aa = Brivelin.CyCore.Application.PlugInHost.GetPluginDataString(this);
            if (aa != null)
            {
                // If aa is null or lacks the marker, the method leaves all version flags
                // unchanged.
                if (aa.IndexOf(DemoStr) >= 0)
                {
                    cf = true;
                    string version_str = SevLockHelper.StrHot;
                    string StudentKeyValue = SevLockHelper.KeyStudent;
                    string DemoKeyValue = SevLockHelper.KeyDemo;
                    ab = DemoStr;
                    // Only the data string is upper-cased and IndexOf here is case-sensitive, so a
                    // key is found only in the form it has after that upper-casing.
                    string versionToUppercase = aa.ToUpper();
                    bool DemoFlag = versionToUppercase.IndexOf(DemoKeyValue) >= 0;
                    bool StudentFlag = versionToUppercase.IndexOf(StudentKeyValue) >= 0;
                    // sev lock object
                    int AppID = 248;	// psitherm

                    // The key is a chain of name-assign-value pairs joined by SEVLOCK_DELIMITER.
                    // bool.ToString gives "True" or "False", so with DemoFlag true and StudentFlag
                    // false the demo pair ends in "True" and the student pair ends in "False".
                    string key_str = SevLockHelper.KeyAppID + ResIds.SEVLOCK_APPID;

                    key_str += ResIds.SEVLOCK_DELIMITER + version_str + ResIds.SEVLOCK_ASSIGN + AppID.ToString();
                    key_str += ResIds.SEVLOCK_DELIMITER + StudentKeyValue + ResIds.SEVLOCK_ASSIGN + StudentFlag.ToString();
                    key_str += ResIds.SEVLOCK_DELIMITER + DemoKeyValue + ResIds.SEVLOCK_ASSIGN + DemoFlag.ToString();
                    key_str += ResIds.SEVLOCK_DELIMITER + SevLockHelper.KeyVersion + ResIds.SEVLOCK_ASSIGN + System.Windows.Forms.Application.ProductVersion;

                    // Demo is reset before InitSevlock runs, so an earlier value does not survive
                    // when the init result is not 1.
                    Brivelin.CyCore.Application.Version.Demo = false;
                    int i = SevLockHelper.InitSevlock(key_str);
                    // Demo, Student and TrialDaysLeft are updated only when InitSevlock returns
                    // exactly 1.
                    if (i == 1)
                    {
                        if (DemoFlag)
                        {
                            Brivelin.CyCore.Application.Version.Demo = true;
                        }
                        if (StudentFlag)
                        {
                            Brivelin.CyCore.Application.Version.Student = true;
                        }
                        Brivelin.CyCore.Application.Version.TrialDaysLeft = SevLockHelper.TrialDaysLeft(ResIds.PSITHERM3D_NAME);
                    }

                    // This check runs whatever InitSevlock returned; a failed IsLicensed forces
                    // Demo to true even after a successful init.
                    if (!SevLockHelper.IsLicensed(ResIds.PSITHERM3D_NAME, 14, ""))
                    {
                        Brivelin.CyCore.Application.Version.Demo = true;
                    }
                }
            }
        }

        //-------------------------------


        private void OnAcine(object sender, AECEventArgs e)
        {
            // Only super bar and super slab senders are handled. For them, a GetHashLineProperties
            // request is answered with a new default LineProperties; every other sender or
            // description leaves e untouched.
            if ((sender is Elements3D.Superelements.SuperBarElement)
                                        || (sender is Elements3D.Superelements.SuperSlabElement))
            {
                if (e.description == eAECEventArgsDescription.GetHashLineProperties)
                {
                    LineProperties lp = new LineProperties();
                    e.returnedData = lp;
                }
            }
        }


        private void PsiTherm3D_NewDocumentInitialize(DocumentEventArgs e)
        {
        }

        private static void DoPopup(string Txt, IView pView, ViewMap3D PV3D, BFoil pActualFoil)
        {
            // Uses the registered base properties for PsiDetail3DElement, or fresh defaults when
            // none are registered.
            PsiDetail3DProperties pPDP = (PsiDetail3DProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(
                                            typeof(PsiDetail3DElement), 0, typeof(PsiDetail3DProperties));
            if (pPDP == null)
            {
                pPDP = new PsiDetail3DProperties();
            }
            pPDP.SetDrawingElementsModus(2);
            PsiDetail3DElement pPDEl = new PsiDetail3DElement(pView.Document, pPDP);
            // The solid geometry is built before the element is inserted into the document on the
            // given foil.
            pPDEl.ConstructSolidGeometry();
            pView.Document.Insert(pPDEl, pActualFoil);

            PsiCollisionProperties PCP = (PsiCollisionProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(
                                            typeof(PsiCollisionElement), 0, typeof(PsiCollisionProperties));
            if (PCP == null)
            {
                PCP = new PsiCollisionProperties(typeof(PsiCollisionElement), 0);
            }
            PsiCollisionElement PCEl = new PsiCollisionElement(pView.Document, PCP);
            // The collision element is first attached as a child of the detail, without layout,
            // and then inserted on the same foil as its own document entry.
            int Zahl = pPDEl.AddChildElement(PCEl, /*doLayout=*/false);
            pView.Document.Insert(PCEl, pActualFoil);
        }


        // Menue Einstellungen
        private void SetPsiColorGUISettings()
        {
            // Sets static toolbar flags: every listed entry is set to Show except
            // ModificationBar.setting, which is set to NotVisible. Any exception is logged.
            try
            {
                ToolBarSettings.StandardBar.showRoofDetails = eToolBarSetting.Show;
                ToolBarSettings.StandardBar.grid = eToolBarSetting.Show;
                ToolBarSettings.StandardBar.snap = eToolBarSetting.Show;
                ToolBarSettings.StandardBar.showLineWidth = eToolBarSetting.Show;
                ToolBarSettings.StandardBar.showGuides = eToolBarSetting.Show;
                ToolBarSettings.WindowsBar.tabbedMDI = eToolBarSetting.Show;
                ToolBarSettings.WindowsBar.mdiLayoutCascade = eToolBarSetting.Show;
                ToolBarSettings.WindowsBar.mdiLayoutHorizontalTile = eToolBarSetting.Show;
                ToolBarSettings.WindowsBar.mdiLayoutVerticalTile = eToolBarSetting.Show;
                ToolBarSettings.ModificationBar.deleteWizard = eToolBarSetting.Show;
                ToolBarSettings.ModificationBar.selectWizard = eToolBarSetting.Show;
                ToolBarSettings.ModificationBar.setting = eToolBarSetting.NotVisible;
                ToolBarSettings.MainMenu.OutputMenu.ReportsMenu.lists = eToolBarSetting.Show;
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
            }
        }


        
        private static void CreatePsiTherm3DMainCrtl()
        {
            string psithermlabelname = ResourceHelper.GetString(ResIds.USER_FFDATA);
            // Bitmap(Type, string) loads a manifest resource from the assembly of PsiTherm3D,
            // scoped by that type's namespace, and throws ArgumentException if the resource is
            // missing.
            System.Drawing.Bitmap HeatFlowBitmap = new System.Drawing.Bitmap(typeof(PsiTherm3D), ResIds.BMP_PSITHERM3D);

            // bw is replaced on each call. The previous control keeps its event subscriptions, and
            // one more toolbox item is added each time.
            bw = new PsiTherm3DMainCrtl();
            bw.OnChangeDrawingProperties += new PsiTherm3DEvents.OnChangeDrawingPropertiesEventHandler(OnSetDrawingElementsPropertiesForPsiDetail);
            bw.OnChangeCalculateProperties += new PsiTherm3DEvents.OnChangeCalculatePropertiesEventHandler(OnSetCalculateElementsPropertiesForPsiDetail);

            // The control is registered with the MDI parent as a toolbox item, using the localized
            // label and the bitmap.
            ToolboxItemData data = new ToolboxItemData(bw, psithermlabelname, HeatFlowBitmap);
            Brivelin.CyCore.Application.MDIParent.AddToolboxItem(data);

        }


        // Zeigt ein vorhandenes Psi Detail in der Werkzeugpalette an. 
        internal static void ShowPsithermControl()
        {
            try
            {
                // Without a view bound to bw there is nothing to show. If bw itself is null, the
                // resulting exception is caught and logged below.
                if (bw.TheViewRef == null)
                {
                    return;
                }

                PsiDetail3DElement pPsiEl = FindPsiDetail3DElement();
                if (pPsiEl == null)
                    return;
                // The control receives the detail's properties together with the view before it is
                // activated, so the palette shows that detail.
                bw.SetPsiDetailPropertiesReference(pPsiEl.DetailProps, bw.TheViewRef);
                Brivelin.CyCore.Application.MDIParent.ActivateToolboxItem(bw);
            }
            catch (Exception exc)
            {
                Logging.Log(null, "in PsiTherm3D ShowPsithermControl()", exc, LoggingType.Error);
            }
        }

        /// <summary>
        /// Does the same as the Document overload, using the application's active document. Null is
        /// returned when that document has no detail foil or no detail element on it.
        /// </summary>
        internal PsiDetail3DElement FindPsiDetail3DElementOfActiveDocument()
        {
            BFoilInternal fDetail = FoilOfDocument(Brivelin.CyCore.Application.ActiveDocument);
            if (fDetail != null)
            {
                PsiDetail3DElement pPsiEl = PsiDetail3DElement.Find(fDetail);
                if (pPsiEl != null)
                {
                    return pPsiEl;
                }
            }
            return (null);
        }


        /// <summary>
        /// Gets the document's detail foil from FoilOfDocument and searches it for the
        /// PsiDetail3DElement; null is returned when either lookup fails.
        /// </summary>
        internal PsiDetail3DElement FindPsiDetail3DElement(Document pDoc)
        {
            BFoilInternal fDetail = FoilOfDocument(pDoc);
            if (fDetail != null)
            {
                PsiDetail3DElement pPsiEl = PsiDetail3DElement.Find(fDetail);
                if (pPsiEl != null)
                {
                    return pPsiEl;
                }
            }
            return (null);
        }


        internal static void OnSetDrawingElementsPropertiesForPsiDetail(IView pView, ViewMapGeo pGeoViewMap, 
                                        PsiDetail3DElement pPsiDetail, bool addToDocument)
        {
            // - View Properties anlegen / holen
            Plot2DProperties pPlot2DProps = (Plot2DProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(
                                            typeof(Plot2DElement), 0, typeof(Plot2DProperties));
            // Each of the four property lookups falls back to fresh defaults for its element type
            // when none are registered.
            if (pPlot2DProps == null)
            {
                pPlot2DProps = new Plot2DProperties(typeof(Plot2DElement), 0);
            }
            PsiNetProperties pPsiNetProps = (PsiNetProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(
                                            typeof(PsiNetElement), 0, typeof(PsiNetProperties));
            if (pPsiNetProps == null)
            {
                pPsiNetProps = new PsiNetProperties(typeof(PsiNetElement), 0);
            }
            PsiColorProperties pPsiColorProps = (PsiColorProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(
                                            typeof(PsiColorElement), 0, typeof(PsiColorProperties));
            if (pPsiColorProps == null)
            {
                pPsiColorProps = new PsiColorProperties(typeof(PsiColorElement), 0);
            }
            PsiIsoProperties pPsiIsoProps = (PsiIsoProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(
                                            typeof(PsiIsoElement), 0, typeof(PsiIsoProperties));
            if (pPsiIsoProps == null)
            {
                pPsiIsoProps = new PsiIsoProperties(typeof(PsiIsoElement), 0);
            }

            // - View Element bilden
            Plot2DElement pPlot2DElement = new Plot2DElement(pView.Document, pPlot2DProps);

            // - Net / Color / Iso Element bilden
            PsiNetElement pPsiNetElement = new PsiNetElement(pView.Document, pPsiNetProps);
            PsiColorElement pPsiColorElement = new PsiColorElement(pView.Document, pPsiColorProps);
            PsiIsoElement pPsiIsoElement = new PsiIsoElement(pView.Document, pPsiIsoProps);

            // - View Element einfügen - Rest kommt dahinter
            int ii = pPsiDetail.AddChildElement(pPlot2DElement, /*doLayout=*/false);
            // - Rest hinter dem View Element einfügen
            int iPos = pPlot2DElement.AddChildElement(pPsiNetElement, /*doLayout=*/false);
            iPos = pPlot2DElement.AddChildElement(pPsiColorElement, /*doLayout=*/false);
            iPos = pPlot2DElement.AddChildElement(pPsiIsoElement, /*doLayout=*/false);

            // - und ins Dokument einfügen
            if (addToDocument)
            {
                pView.Document.InsertExclusively(pPlot2DElement, pGeoViewMap, Document.UndoMode.doUndo);
                pView.Document.InsertExclusively(pPsiNetElement, pGeoViewMap, Document.UndoMode.doUndo);
                pView.Document.InsertExclusively(pPsiColorElement, pGeoViewMap, Document.UndoMode.doUndo);
                pView.Document.InsertExclusively(pPsiIsoElement, pGeoViewMap, Document.UndoMode.doUndo);
            }
        }


        private void UpdateCategoryTools(bool enable, bool proVersion)
        {
            // The method does nothing when r or its CategoryTools list is missing.
            if (r == null)
            {
                return;
            }
            if (r.CategoryTools == null)
            {
                return;
            }

            for (int i = 0; i < r.CategoryTools.Count; i++)
            {
                ToolsData pToolsData = r.CategoryTools[i];
                if (pToolsData != null)
                {
                    Brivelin.CyCore.Application.MDIParent.CategoryEnableTool(pToolsData.ToolID, enable);
                }
                // Disabling a tool first makes it visible. The membership checks below then set
                // visibility again, so the final state comes from them.
                if (!enable)
                {
                    Brivelin.CyCore.Application.MDIParent.CategoryVisibleTool(pToolsData.ToolID, true);
                }

                // Tools contained in cc stay visible. For the others, visibility depends on cb:
                // pro shows exactly the tools in cb and non-pro hides them. So a tool in cb and
                // not in cc is visible in pro and hidden otherwise, even when it has just been
                // disabled.
                if (cc.Contains(pToolsData))
                {
                    Brivelin.CyCore.Application.MDIParent.CategoryVisibleTool(pToolsData.ToolID, true);
                }
                else if (proVersion)
                {
                    Brivelin.CyCore.Application.MDIParent.CategoryVisibleTool(pToolsData.ToolID, cb.Contains(pToolsData));
                }
                else
                {
                    Brivelin.CyCore.Application.MDIParent.CategoryVisibleTool(pToolsData.ToolID, !cb.Contains(pToolsData));
                }
            }
        }


        public static void CalculateHeatFlow(IView activeView, bool onlyNet)
        {
            // A missing view or document returns before the licence gate is checked.
            if (activeView == null || activeView.Document == null)
            {
                return;
            }

            if (!SolarLockInitialize(true))
                return;

            try
            {
                PsiDetail3DElement pPsiEl = FindPsiDetail3DElement();
                if (pPsiEl == null)
                {
                    DialogResult dr = MessageBox.Show(ResourceHelper.GetString(ResIds.PSITHERM3D_MISSING_DETAIL));
                    return;
                }

                 
                // check on non-positiv LambdaMaterial
                List<ISuperElement3D> LISE3D = pPsiEl.GetAllISuperElement3D();
                List<ISuperElement3D> lActual = new List<ISuperElement3D>();
                // A conductivity below 0.0001 counts as non-positive. For example, 0.00005 is
                // collected and 0.0001 passes.
                foreach (ISuperElement3D ise in LISE3D)
                {
                    if (ise.SuperProps.LambdaMaterial < 0.0001)
                    {
                        lActual.Add(ise);
                    }
                }

                // check if there was at least one zero-LambdaMaterial-value
                if (lActual.Count > 0)
                {
                    string msg = ResourceHelper.GetString(ResIds.PSITHERM3D_HEATFLOW_ERROR);
                    msg += "\n";
                    msg += ResourceHelper.GetString(ResIds.PSITHERM3D_ZERO_MATERIAL_CONDUCTIVE);
                    msg += "\n";
                    // Every offending element adds its material name on its own line, so one
                    // material can appear several times. The calculation stops after the error box
                    // is shown.
                    foreach(ISuperElement3D ise in lActual)
                    {
                        msg += ise.SuperProps.Material.Name;
                        msg += "\n";
                    }
                    MessageBox.Show(msg, ResourceHelper.GetString(ResIds.PSITHERM3D_HEATFLOW_CAPTION), 
                                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

              
                // start if MacroMesh was empty for calculation
                if ((pPsiEl.DataMacroMesh == null) || (pPsiEl.DataMacroMesh.coords.Count < 1))
                {
                    bool bAEC = pPsiEl.GenerateMacroMesh();
                    if (pPsiEl.DataMacroMesh.coords.Count < 1)
                    {
                        return;
                    }
                }

                // Kontrolle der Ansprüche hier, so wird diese Meldung nur am Anfang der Berechnung kommen
                if (cd)
                {
                    if (!pPsiEl.CheckFormalCriteria(true))
                    {
                        DialogResult dr = MessageBox.Show(ResourceHelper.GetString(ResIds.PSITHERM3D_FORMAL_CRITERIA_FAILED));
                        return;
                    }

                    if (!pPsiEl.CheckMaterials(true))
                    {
                        MessageBox.Show(ResourceHelper.GetString(ResIds.PSITHERM3D_FORMAL_CRITERIA_FAILED));
                        return;
                    }
                }
                // The argument-free CheckMaterials call and CheckAndLinkSuperElement(true) run
                // whether or not cd is set.
                pPsiEl.CheckMaterials();

                pPsiEl.CheckAndLinkSuperElement(true);
            } 
            catch (Exception exc)
            {
                Logging.Log(null, ResIds.PSITHERM3D_CALC_HEAT_FLOW_COLON, exc, LoggingType.Error);
            }
        }
  



        // Berechnung des EHmer chi-Wertes.




        public static void CalculateChiValue(IView activeView, bool onlyNet)
        {
            try
            {
                // The detail is looked up before the view is checked, so the missing-detail
                // message can appear even when activeView is null.
                PsiDetail3DElement pPsiEl = FindPsiDetail3DElement();
                if (pPsiEl == null)
                {
                    DialogResult dr = MessageBox.Show(ResourceHelper.GetString(ResIds.PSITHERM3D_MISSING_DETAIL));
                    return;
                }
                if ((activeView == null) || (activeView.Document == null))
                {
                    return;
                }

                if (!SolarLockInitialize(true))
                    return;

                // Chi Wert machen, auch wenn noch kein Mesh erzeugt ist.
                if (pPsiEl.DetailProps.CalcType != CalculationMethodType.ctEhmer)
                {
                    System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(ResIds.PSITHERM3D_NO_EHMERCALC), 
                                                            ResourceHelper.GetString(ResIds.STPTP_CAPT), 
                                                            MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                // wenn wir kein erfolgreiche Berechnung haben, dann Hinweis und Berechnung
                if (!pPsiEl.IsCalculated())
                {
                    if (System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(ResIds.PSITHERM3D_CALC_BEFORE_EHMER), 
                                                    ResourceHelper.GetString(ResIds.STPTP_CAPT), 
                                                    MessageBoxButtons.YesNo, MessageBoxIcon.Information) != DialogResult.Yes)
                    {
                        return;
                    }
                    try
                    {
                        // CalculateHeatFlow logs exceptions raised inside its own try block, so
                        // this catch, and with it ClearAfterFail, sees only exceptions raised
                        // outside that block.
                        CalculateHeatFlow(activeView, onlyNet);

                    }catch
                    {
                        pPsiEl.ClearAfterFail();
                        return;
                    }


                    // A calculation can end without a result, for example through an abort, so the
                    // status is checked again before the dialog opens.
                    if (!pPsiEl.IsCalculated()) 	// bei der Berechnung kann auch ein Abbruch herauskommen.
                        return;
                }

                // Results are written back only when the dialog returns OK and its chi-U component
                // exists.
                A.PFEMC_FLUX_WINDOW pDlg = new A.PFEMC_FLUX_WINDOW(pPsiEl);
                if (pDlg.ShowDialog() == DialogResult.OK)
                {
                    if (pDlg.m_oChiUComponent != null)
                    {
                        PsiDetail3DProperties pPsiDetailProps = pPsiEl.DetailProps;
                        // The list is cleared first and then refilled with copies of the
                        // non-frozen rows. For example, three rows with one frozen leave two new
                        // copies.
                        pPsiDetailProps.ChiUValueList.Clear();
                        foreach (UValueRowData pRowOld in pDlg.m_oChiUComponent.m_oUValuesList)
                        {
                            if (!pRowOld.IsFrozen)
                            {
                                UValueRowData pRowNew = new UValueRowData(pRowOld);
                                pPsiDetailProps.ChiUValueList.Add(pRowNew);
                            }
                        }
                        // die chi Werte werden auch gleich beim oUViewComponent gesetzt, deswegen
                        // müssen wir sie nur noch in die Properties umladen
                        pPsiDetailProps.ChiPsiValueList.CopyValuesFrom(pDlg.m_oChiUComponent.m_oChiPsiList);
                        bool bAEC = pPsiEl.ApplyChiPsiValueListInAEC();
                        pPsiEl.ShowCalculationProtocol();
                    }
                }
            } 
            catch (Exception exc)
            {
                Logging.Log(null, ResourceHelper.GetString(ResIds.PSITHERM3D_CALC_CHI_VALUE_COLON), exc, LoggingType.Error);
            }
        }

        public static void GenerateFemNet(IView activeView)
        {
            if (activeView == null || activeView.Document == null)
            {
                return;
            }

            // Without a passed licence gate, no mesh is generated and no message is shown here.
            if (!SolarLockInitialize(true))
                return;

            try
            {
                PsiDetail3DElement pPsiEl = FindPsiDetail3DElement();
                if (pPsiEl == null)
                {
                    DialogResult dr = MessageBox.Show( ResourceHelper.GetString(ResIds.PSITHERM3D_MISSING_DETAIL) );
                    return;
                }

                // damit wir immer ein frisches Netz haben
                pPsiEl.DetailProps.CalcWithFemCalculation = false;

                bool bAEC = pPsiEl.GenerateMacroMesh();

                pPsiEl.GenerateExistingFEMNet();
            } 
            catch (Exception exc)
            {
                Logging.Log(null, ResIds.PSITHERM3D_GENERATING_FEM_NET_COLON, exc, LoggingType.Error);
            }
        }
    


    }
}
