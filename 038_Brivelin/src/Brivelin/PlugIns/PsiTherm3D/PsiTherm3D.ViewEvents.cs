/*
 * Reacts to main-window events for the 3D detail plug-in: view activation, view creation for a
 * project category, a project view becoming active, toolbar clicks, help requests and document
 * closing. On activation it passes the active detail element's properties to the bw control and
 * shows or hides toolbar categories according to the view manager's key or type. The category
 * handler builds a new 3D view, keys it as the detail view, hides shell foils in it and creates
 * the detail element over the document's internal foil. The bw control is created on demand before
 * use, and the bz flag makes the plug-in tools activate once per document until the close handler
 * clears it. Most handlers catch exceptions and log them, so a failing step does not reach the
 * caller.
 */
using System;

using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.CyMath;

using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections.Shadowed;
using Brivelin.CyCore.Collections.Unshadowed;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.SpecialServices.MeFem;

using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinToolbars;

using Brivelin.CyGUI;
using Brivelin.CyVisu;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Superelements;
using Brivelin.PlugIns.PsiTherm3D.MeFem.Visualization;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Meshelements;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Manholes;
using Brivelin.BridaRen;
using Brivelin.PlugIns.PsiTherm3D.Forms;
using Brivelin.CyCore.Commands;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.OxyPlus;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Application = Brivelin.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm3D
{
    public partial class PsiTherm3D : IPlugIn, ILicenseComponent, ILicenseComponentDialog
  {


      /// <summary>
      /// Leaves early, with no changes, when the view, its map, its manager is missing or its form
      /// is hidden. The view is then split into three groups: the perspective and section keys, the
      /// detail key or a ViewMan3D, and everything else. Each group gets its own toolbar visibility
      /// and property panel state.
      /// </summary>
      void MDIParent_ViewActivationChanged(ViewEventArgs args)
      {
          try
          {




              if (args.View == null)
                  return;

              if (args.View.ViewMap == null)
                  return;
              if (!args.View.ViewMap.ViewForm.Visible)
                  return;

              
                

                  if (args.View.ViewMap.ViewMan == null)
                      return;

                  // Only the detail and perspective keys, top views and section views get the
                  // element property setup below; every other view goes to the document viewer
                  // branch.
                  if (args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PSIDETAIL3D_GUID ||
                      args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PERSPECTIVE_GUID ||
                      args.View.ViewMap.ViewMan is ViewManTopView ||
                      args.View.ViewMap.ViewMan is ViewManSection
                      )
                  {

                        BView bd = args.View.ViewMap.ViewFoil;

                      // A perspective or section view whose foil carries a Plot2DElement without
                      // properties gets a fresh Plot2DProperties added, so the property panel has
                      // something to show.
                      if (args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PERSPECTIVE_GUID ||
                          args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_SECTIONVIEW_GUID
                          )
                      {
                          Elements3D.Plot2DElement p2DE = Elements3D.Plot2DElement.GetFromView((BFoil)args.View.ViewMap.ViewFoil);
                          if (p2DE != null && p2DE.Plot2DProps == null)
                          {
                              int id = p2DE.Properties.Add(new Elements3D.Plot2DProperties(typeof(Elements3D.Plot2DElement), 0));
                          }
                      }

                      // Only when an active detail element exists are bw, the toolbox and the
                      // property panel set up.
                      PsiDetail3DElement psiDetail3DElement = this.GetActiveDetail3DElement();
                      if (psiDetail3DElement != null)
                      {

                          // When bw is null, CreateInstaceOfHandlerCrtl is called before bw is
                          // used on the next line.
                          if (bw == null)
                              CreateInstaceOfHandlerCrtl();
                          bw.SetPsiDetailPropertiesReference(psiDetail3DElement.DetailProps, args.View);
                          Application.MDIParent.ActivateToolboxItem(bw);
                          // The second argument is true only for the perspective and section keys,
                          // not for the detail key or the top and section view managers matched by
                          // type.
                          this.ShowElementProperties(true, args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PERSPECTIVE_GUID || args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_SECTIONVIEW_GUID);
                          // bz stays true after the first pass, so the plug-in tool category is
                          // activated only once until MDIParent_ProjectDocumentRequestClosed
                          // resets it.
                          if (!bz)
                          {
                              bz = true;
                              object o = Application.MDIParent.CategoryGetToolObject(r.CategoryID);
                              if (o != null)
                                  Application.MDIParent.MainToolbarsManager_ActivatePluginTools(o);
                          }

                      }
                  }
                  else
                  {
                      Application.MDIParent.ActivateToolboxItemDocViewer();
                      // pdp is null when no detail element is active, and bw is called only if it
                      // already exists; it is not created here.
                      PsiDetail3DProperties pdp = this.GetActiveDetail3DElement()?.DetailProps;
                      bw?.SetPsiDetailPropertiesReference(pdp, args.View);
                      this.ShowElementProperties(false, false);
                  }

                  // The perspective and section keys are tested first, so a ViewMan3D carrying
                  // either key takes this block and not the next one. Of these categories the
                  // block shows only MASSVD.
                  if (args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PERSPECTIVE_GUID || args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_SECTIONVIEW_GUID)
                  {

                      Application.MDIParent.CategoryVisibleTool("MALP", false);
                      Application.MDIParent.CategoryVisibleTool("MAPP", false);
                      Application.MDIParent.CategoryVisibleTool("MASP", false);
                      Application.MDIParent.CategoryVisibleTool("MAWP", false);
                      Application.MDIParent.CategoryVisibleTool("MAEP", false);
                      Application.MDIParent.CategoryVisibleTool("MACP", false);
                      Application.MDIParent.CategoryVisibleTool("MASPI", false);
                      Application.MDIParent.CategoryVisibleTool("MASSVD", true);

                  }
                  else if (args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PSIDETAIL3D_GUID
                        || args.View.ViewMap.ViewMan is ViewMan3D)
                  {
                      Application.MDIParent.CategoryVisibleTool("MALP", true);
                      Application.MDIParent.CategoryVisibleTool("MAPP", true);
                      Application.MDIParent.CategoryVisibleTool("MASP", false);
                      Application.MDIParent.CategoryVisibleTool("MAWP", false);
                      Application.MDIParent.CategoryVisibleTool("MAEP", false);
                      Application.MDIParent.CategoryVisibleTool("MACP", false);
                      Application.MDIParent.CategoryVisibleTool("MASPI", false);
                      Application.MDIParent.CategoryVisibleTool("MASSVD", false);
                  }
                  else
                  {
                      Application.MDIParent.CategoryVisibleTool("MALP", true);
                      Application.MDIParent.CategoryVisibleTool("MAPP", false);
                      Application.MDIParent.CategoryVisibleTool("MASP", true);
                      Application.MDIParent.CategoryVisibleTool("MAWP", true);
                      Application.MDIParent.CategoryVisibleTool("MAEP", true);
                      Application.MDIParent.CategoryVisibleTool("MACP", true);
                      Application.MDIParent.CategoryVisibleTool("MASPI", true);
                      Application.MDIParent.CategoryVisibleTool("MASSVD", true);
                      Application.MDIParent.CategoryVisibleTool("MSIMR", true);
                  }

                  // A second visibility table for other categories, using the same order of tests
                  // but matching ViewMan3D by type only, without the detail key. Each branch ends
                  // with UpdateUI so the new visibility is applied.
                  if (args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PERSPECTIVE_GUID || args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_SECTIONVIEW_GUID)
                  {
                      Application.MDIParent.CategoryVisibleTool("MPHI", false);
                      Application.MDIParent.CategoryVisibleTool("MSIMR", true);
                      Application.MDIParent.CategoryVisibleTool("MSF", true);
                      Application.MDIParent.CategoryVisibleTool("MAG", true);
                      Application.MDIParent.CategoryVisibleTool("MPL", false);
                      Application.MDIParent.CategoryVisibleTool("MSM", false);
                      Application.MDIParent.CategoryVisibleTool("MADH", false);
                      Application.MDIParent.CategoryVisibleTool("MADT", false);
                      Application.MDIParent.CategoryVisibleTool("MAA", false);
                      Application.MDIParent.CategoryVisibleTool("MADS", false);
                      Application.MDIParent.UpdateUI();
                  }
                  else if (args.View.ViewMap.ViewMan is ViewMan3D)
                  {
                      
                      Application.MDIParent.CategoryVisibleTool("MPHI", false);
                      Application.MDIParent.CategoryVisibleTool("MSIMR", true);
                      Application.MDIParent.CategoryVisibleTool("MSF", true);
                      Application.MDIParent.CategoryVisibleTool("MAG", false);
                      Application.MDIParent.CategoryVisibleTool("MPL", true);
                      Application.MDIParent.CategoryVisibleTool("MSM", true);
                      Application.MDIParent.CategoryVisibleTool("MADH", false);
                      Application.MDIParent.CategoryVisibleTool("MADT", false);
                      Application.MDIParent.CategoryVisibleTool("MAA", false);
                      Application.MDIParent.CategoryVisibleTool("MADS", true);
                      Application.MDIParent.UpdateUI();
                  }
                  else
                  {
                      Application.MDIParent.CategoryVisibleTool("MPHI", true);
                      Application.MDIParent.CategoryVisibleTool("MSIMR", true);
                      Application.MDIParent.CategoryVisibleTool("MSF", true);
                      Application.MDIParent.CategoryVisibleTool("MAG", true);
                      Application.MDIParent.CategoryVisibleTool("MPL", false);
                      Application.MDIParent.CategoryVisibleTool("MSM", false);
                      Application.MDIParent.CategoryVisibleTool("MADH", true);
                      Application.MDIParent.CategoryVisibleTool("MADT", true);
                      Application.MDIParent.CategoryVisibleTool("MAA", true);
                      Application.MDIParent.CategoryVisibleTool("MADS", true);
                      Application.MDIParent.UpdateUI();
                  }

          }
            catch (Exception ex)
          {
              // Only the stack trace is logged; the exception message is not passed on.
              Logging.Log(this, ex.StackTrace, LoggingType.Error);


          }

      }


      /// <summary>
      /// The body is empty, so the arguments are left as the caller passed them.
      /// </summary>
      void MDIParent_ViewRequestClosing(ViewEventArgs args)
      {

      }




      void MDIParent_ProjectDocumentRequestClosed(DocumentEventArgs args)
      {

          // Clearing bz lets the next qualifying view activation activate the plug-in tool
          // category again.
          bz = false;

      }

      /// <summary>
      /// The view argument is not used. The help file name comes from resources and opens at its
      /// table of contents, and any exception from the help call is swallowed.
      /// </summary>
      void ShowPlugInHelp(CyCore.IView view)
      {
          try
          {
              System.Windows.Forms.Help.ShowHelp((System.Windows.Forms.Control)Application.MDIForm, ResourceHelper.GetString("HelpFile"), System.Windows.Forms.HelpNavigator.TableOfContents);
          }
          catch
          {
          }
      }



      /// <summary>
      /// Builds the 3D detail view for a new category and returns it through args.returnedData. A
      /// null view throws BaseException, which the catch below logs while setting returnedData to
      /// null. A view map that is not a ViewMap3D ends the method without setting returnedData.
      /// </summary>
      void MDIParent_CategoryCreatedXYZ(ProjectStartCategorieEventArgs args)
      {

          try
          {

              #region Init

              CyCore.Document doc = args.dataDoc as CyCore.Document;

              CyCore.BFoil bfoil = args.dataFoil as CyCore.BFoil;

              // The scale is kept in a field so it outlives this call.
              scaleForPerspectiveDrawings = args.scale;

              CyCore.ViewMan viewMan = null;

              viewMan = new ViewMan3D(doc);

              CyCore.IView view = Application.MDIParent.CreateView(doc, viewMan, bfoil, false);


              if (view == null)
                  throw new BaseException("MAIM_V_3D");

              ViewMap3D viewMap = view.ViewMap as ViewMap3D;
              if (viewMap == null)
                  return;

              viewMap.ActiveFoil = (BFoil)viewMap.ViewFoil;
              //config
              viewMan.ViewManKey = VIEMAN_PSIDETAIL3D_GUID;

              BView3D viewFoil = viewMap.ViewFoil as BView3D;
              string viewTitle = ResourceHelper.GetString("PDTW");
              viewFoil.ViewProps.ObjectName = viewTitle;
              SetVisuPropertiesForViewFoil(viewFoil);
              // Shell foils are excluded from this manager before the detail element is created
              // and the view is shown.
              AddExcludeFoilsPsiDetailViewMan(doc, viewMan);


              // bfoilInternal can be null when the document has no internal foil; it is passed on
              // as is.
              BFoilInternal bfoilInternal = GetBFoilInternal(doc);
              CreateDetailElement(viewTitle, view, viewMap, bfoilInternal);

              // The view is shown once before FireAppliedData and once after it.
              viewMap.ShowAll();
              viewFoil.FireAppliedData(null);

              if (viewMap != null)
                  viewMap.ShowAll();

              args.returnedData = view;
              #endregion
          }
          catch (Exception ex)
          {
              Logging.Log(this, "MFWCPD", ex, LoggingType.Error);
              args.returnedData = null;
          }

      }

      /// <summary>
      /// Returns null for a null document or when no BFoilInternal is in the list. The whole list
      /// is scanned and the last match wins: for [internal A, shell B, internal C] the result is C.
      /// </summary>
      private static BFoilInternal GetBFoilInternal(CyCore.Document doc)
      {
          if (doc == null)
              return null;

          BFoilInternal bfi = null;

          foreach (CyCore.BaseObject bo in doc.DocumentGroup.BaseObjectList)
          {
              if (bo is BFoilInternal)
                  bfi = bo as BFoilInternal;
          }

          return bfi;
      }

      /// <summary>
      /// Adds each BFoilShell of the document to the manager's excluded foils. The Contains check
      /// keeps the list free of duplicates when this runs again for the same manager, as it does
      /// from MDIParent_ProjectViewActive.
      /// </summary>
      private static void AddExcludeFoilsPsiDetailViewMan(CyCore.Document doc, CyCore.ViewMan viewMan)
      {
          foreach (CyCore.BaseObject bo in doc.DocumentGroup.BaseObjectList)
          {
              if (bo is BFoilShell)
              {
                  if (!viewMan.ViewVisibilities.ExcludedFoils.Contains(bo))
                      viewMan.ViewVisibilities.ExcludedFoils.Add(bo);
              }
          }
      }

      /// <summary>
      /// A null foil is ignored. Otherwise the view is set to shaded rendering with edges on a
      /// plain white background.
      /// </summary>
      static private void SetVisuPropertiesForViewFoil(BView3D viewFoil)
      {
          if (viewFoil == null)
              return;
          viewFoil.VisuProps.DisplayMode = CyVisu.Public.DisplayMode.ShadingWithEdges;
          viewFoil.VisuProps.BackgroundMode = CyVisu.Public.BackgroundMode.SingleColor;
          viewFoil.VisuProps.BackgroundColor = Color.White;
      }

      /// <summary>
      /// A view keyed as the detail view is only zoomed to fit. Any other ViewMap3D first gets the
      /// same visual settings and shell exclusion as a newly created detail view. Views without a
      /// 3D map are left unchanged.
      /// </summary>
      void MDIParent_ProjectViewActive(ViewEventArgs args)
      {

          

          try
          {
              if (args.View.ViewMap.ViewMan.ViewManKey == VIEMAN_PSIDETAIL3D_GUID)
              {
                  ViewMap3D viewMap = args.View.ViewMap as ViewMap3D;
                  if (viewMap != null)
                      viewMap.ZoomAll();
              }
              else if (args.View.ViewMap is ViewMap3D)
              {

                  SetVisuPropertiesForViewFoil(args.View.ViewMap.ViewFoil as BView3D);
                  AddExcludeFoilsPsiDetailViewMan(args.View.Document, args.View.ViewMap.ViewMan);
                  ViewMap3D viewMap = args.View.ViewMap as ViewMap3D;
                  if (viewMap != null)
                      viewMap.ZoomAll();
              }


          }
          catch (Exception ex)
          {
              Logging.Log(this, "MFAPVA", ex, LoggingType.Error);
          }




      }


      void MDIParent_MDIParentToolEventHandler(MDIParentToolEventHandlerArgs args)
      {
          try
          {
              // bw is ensured before the click is examined, so it exists even for events that are
              // ignored below.
              if(bw == null)
                CreateInstaceOfHandlerCrtl();

              // Only left-button clicks on a ToolBase are handled; other event types, buttons or
              // tool objects do nothing.
              if (args.typ == eMDIParentToolEventHandlerTyp.Click && args.button == MouseButtons.Left)
              {
                  ToolBase toolbase = args.eventTool as ToolBase;

                  if (toolbase != null)
                  {
                      string key = toolbase.Key;
                      switch (key)
                      {
                          case ResourceHelper.MCR:
                              BFoilInternal bfoil = GetBFoilInternal(Application.ActiveDocument);
                              if (bfoil != null)
                              {
                                  // Nothing happens when the active document has no internal foil
                                  // or no detail element is found for it.
                                  PsiDetail3DElement psi3d = PsiDetail3DElement.Find(bfoil);
                                  if (psi3d != null)
                                  {

                                      CyCore.Document document = psi3d.Document;
                                      // The element is removed from the document's view managers
                                      // and then inserted again; the insert has to follow the
                                      // removal.
                                      document.ViewManRemove(psi3d, true);
                                      document.ViewManInsert(psi3d, true);
                                  }
                              }
                              break;
                          case ResourceHelper.MSIMR:
                              Brivelin.CyCore.ViewMan viewMan = Application.ActiveViewMan;
                              if (viewMan != null)
                              {
                                  Brivelin.CyCore.Visibility vs = viewMan.ViewVisibilities;
                                  // Each click flips the visibility of GuideRoofElement objects in
                                  // the active view manager, so two clicks restore the first
                                  // state.
                                  if (vs.IsBaseObjectTypeVisible(typeof(GuideRoofElement)))
                                      vs.SetBaseObjectTypeInvisible(typeof(GuideRoofElement));
                                  else
                                      vs.SetBaseObjectTypeVisible(typeof(GuideRoofElement));

                                  // Removing and reinserting all objects, then adjusting
                                  // visibility, rebuilds the view's contents so the changed type
                                  // visibility applies to objects already shown.
                                  viewMan.RemoveAllObjects(true);
                                  viewMan.InsertAllObjects();
                                  viewMan.AdjustVisibility();
                              }


                              // Keys other than these two fall through the switch with no action.
                              break;


                      }
                  }


              }

          }
          catch (Exception ex)
          {
              // As in the activation handler, only the stack trace is logged.
              Logging.Log(this, ex.StackTrace, LoggingType.Error);
          }

      }



    }

}
