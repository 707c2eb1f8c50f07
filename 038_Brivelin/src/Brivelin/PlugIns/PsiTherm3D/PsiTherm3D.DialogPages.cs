/*
 * Supplies the plug-in's property-dialog pages, drawing guides and the guide-roof input tool.
 * OnAddDialogPages looks at the runtime type of the dialog data object and attaches the matching
 * editor pages to the dialog's page tree. OnAddGuides fills a caller-supplied list with guide rays
 * taken from the active psi detail and from guide-roof elements. OnGuideRoofInput builds a
 * two-point bar tool, hooks OnAddGuides to that tool's guide event, and pushes the tool onto the
 * document's tool stack, so the guides are asked for while the tool runs. Each of the three
 * non-empty handlers catches any exception and logs its stack trace instead of rethrowing.
 */
using Brivelin.Application;
using Brivelin.CyCore;
using Brivelin.CyCore.Licensing;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.BridaRen.Daillons;
using Brivelin.BridaRen.Laminar;
using Brivelin.BridaRen.Lib3D;
using Brivelin.BridaRen.Nca3D.Torvolio;
using Brivelin.BridaRen.Nca3D.Nc;
using Brivelin.BridaRen.Nca3D.S3D;
using Brivelin.BridaRen.Properties;
using Brivelin.BridaRen.Strck;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Database;
using Brivelin.PrilaZo.Units;
using Brivelin.CyVisu.Visualizations.Direct3D;
using Brivelin.DraraLio.V2._1.StructuralAnalysis;
using Brivelin.DraraLio.V2._1.StructuralAnalysis.EP;
using Brivelin.DraraLio.V2._1.StructuralAnalysis.Foil3D;
using Brivelin.DraraLio.V2._1.StructuralAnalysis.IF;
using Brivelin.DraraLio.V2._1.StructuralAnalysis.IF.OxySSP;
using Brivelin.PlugIns.PsiTherm3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Boundarys;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.BoundaryLegend;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure.CalOxyPsiDetail;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure.CalOxySuperMaterial;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure.CalOxySuperSection;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure.CalOxySuperSlabOpening;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure.CalOxy;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure.CalOxyBoundarySlab;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure.CalOxySuperSlab;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Azure;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.CalOxySuperBarProps;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Calculation.Data;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.ColorBar;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.DwgElements;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.MaterialLegend;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Pages;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Render.Model;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.RoofGuide.ConnectingLine;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Superelements;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Tools;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.UValue;
using Brivelin.PlugIns.PsiTherm3D.ElementsUI;
using Brivelin.PlugIns.PsiTherm3D.Finishing;
using Brivelin.PlugIns.PsiTherm3D.MenuIDs;
using Brivelin.PlugIns.PsiTherm3D.PowerControlObjects;
using Brivelin.PlugIns.PsiTherm3D.Tool;
using Brivelin.PlugIns.PsiTherm3D.WorkSpace;
using DortaRo.Common;
using DortaRo.Common.Tools;
using DortaRo.Elements;
using DortaRo.Elements.BarElements;
using DortaRo.Elements.BarSeam;
using DortaRo.Elements.BarTools;
using DortaRo.Elements.Edit;
using DortaRo.Elements.Pages;
using DortaRo.Elements.SlabElements;
using DortaRo.Elements.SlabTools;
using DortaRo.Elements.Tools;
using DortaRo.Elements.Tools.RoofWindows;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Text;
using System.Timers;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm3D
{
    public partial class PsiTherm3D :
      IPlugIn,
      ILicenseComponent,
      ILicenseComponentDialog
    {
        /// <summary>
        /// The type checks are separate ifs, not else-ifs, so an object that matches several of the
        /// tested types gets the pages of every matching block, in the order written here. Each
        /// page is bound to the dialog data, given a 16-pixel tree bitmap, a 32-pixel list bitmap
        /// and a resource title. It goes under ParentPageNode when that is set and otherwise at the
        /// top level of PageContainer. An object that matches none of the types adds no pages.
        /// </summary>
        private void OnAddDialogPages(object obj, AddDialogPagesEventArgs add)
        {
            // A failure while building pages is logged and swallowed, and pages already added
            // before the failure stay in the dialog.
            try
            {
                if (obj is SuperElement3DProperties)
                {
                    SuperElement3DProperties superElemProps = obj as SuperElement3DProperties;
                    SuperElement3DPage page = new SuperElement3DPage();
                    page.SetDataReference(superElemProps);
                    page.TreeImage = ResourceHelper.LoadBitmap(58, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(59, 32);
                    page.Text = ResourceHelper.GetString("A010");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                // Bar properties always get the base page. They get a position page first only
                // when the owning element is a SuperBarElement whose 3D tool is a BarToolBase, so
                // in that case the position page is listed above the base page.
                if (obj is BarBaseProperties)
                {
                    BarBaseProperties props = obj as BarBaseProperties;
                    // The as-cast yields null when the dialog data has no parent or its parent is
                    // some other element type, which makes the check below false and leaves only
                    // the base page.
                    SuperBarElement element = ((CyDialogData)props).Parent as SuperBarElement;
                    if (element != null && ((BarNcBaseElement)element).universalTool3D is BarToolBase)
                    {
                        BarElePositionPage pagePos = new BarElePositionPage();
                        pagePos.SetDataReference((CyDialogData)props);
                        pagePos.TreeImage = ResourceHelper.LoadBitmap(31, 16);
                        pagePos.ListImage = ResourceHelper.LoadBitmap(32, 32);
                        pagePos.Text = ResourceHelper.GetString("A049");
                        if (add.ParentPageNode != null)
                            add.ParentPageNode.PageNodes.Add(pagePos);
                        else
                            add.PageContainer.PageNodes.Add(pagePos);
                    }
                    BarEleBasePage page = new BarEleBasePage();
                    page.SetDataReference(obj as BarBaseProperties);
                    page.TreeImage = ResourceHelper.LoadBitmap(33, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(34, 32);
                    page.Text = ResourceHelper.GetString("A050");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                // Same pattern as bars: a position page when the parent SuperSlabElement uses a
                // SlabToolBase, then always the slab base page.
                if (obj is SuperSlabProperties)
                {
                    SuperSlabProperties superSlab = obj as SuperSlabProperties;
                    SuperSlabElement element = ((CyDialogData)superSlab).Parent as SuperSlabElement;
                    if (element != null && element.universalTool3D is SlabToolBase)
                    {
                        SlabElePositionPage pagePos = new SlabElePositionPage();
                        pagePos.SetDataReference((CyDialogData)superSlab);
                        pagePos.TreeImage = ResourceHelper.LoadBitmap(35, 16);
                        pagePos.ListImage = ResourceHelper.LoadBitmap(36, 32);
                        pagePos.Text = ResourceHelper.GetString("A051");
                        if (add.ParentPageNode != null)
                            add.ParentPageNode.PageNodes.Add(pagePos);
                        else
                            add.PageContainer.PageNodes.Add(pagePos);
                    }
                    SlabEleBasePage page = new SlabEleBasePage();
                    page.SetDataReference(obj as SuperSlabProperties);
                    page.TreeImage = ResourceHelper.LoadBitmap(38, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(39, 32);
                    page.Text = ResourceHelper.GetString("A052");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                // Boundary slabs reuse the slab position and base page types with the same bitmaps
                // and title keys as super slabs, so both kinds of slab show identical page
                // entries. Only the parent element type checked differs.
                if (obj is BoundarySlabProperties)
                {
                    BoundarySlabProperties boundarySlab = obj as BoundarySlabProperties;
                    BoundarySlabElement element = ((CyDialogData)boundarySlab).Parent as BoundarySlabElement;
                    if (element != null && element.universalTool3D is SlabToolBase)
                    {
                        SlabElePositionPage pagePos = new SlabElePositionPage();
                        pagePos.SetDataReference((CyDialogData)boundarySlab);
                        pagePos.TreeImage = ResourceHelper.LoadBitmap(35, 16);
                        pagePos.ListImage = ResourceHelper.LoadBitmap(36, 32);
                        pagePos.Text = ResourceHelper.GetString("A051");
                        if (add.ParentPageNode != null)
                            add.ParentPageNode.PageNodes.Add(pagePos);
                        else
                            add.PageContainer.PageNodes.Add(pagePos);
                    }
                    SlabEleBasePage page = new SlabEleBasePage();
                    page.SetDataReference(obj as BoundarySlabProperties);
                    page.TreeImage = ResourceHelper.LoadBitmap(38, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(39, 32);
                    page.Text = ResourceHelper.GetString("A052");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                // Boundary element properties and boundary area properties below share the same
                // bitmaps and title key, but each gets its own page type.
                if (obj is BoundaryPropertries3D)
                {
                    BoundaryPropertries3D props = obj as BoundaryPropertries3D;
                    BoundaryElementPage3D page = new BoundaryElementPage3D();
                    page.SetDataReference(props);
                    page.TreeImage = ResourceHelper.LoadBitmap(40, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(41, 32);
                    page.Text = ResourceHelper.GetString("A053");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                if (obj is BoundaryAreaProperties)
                {
                    BoundaryAreaProperties props = obj as BoundaryAreaProperties;
                    BoundaryAreaPage page = new BoundaryAreaPage();
                    page.SetDataReference(props);
                    page.TreeImage = ResourceHelper.LoadBitmap(40, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(41, 32);
                    page.Text = ResourceHelper.GetString("A053");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                if (obj is UValueAreaProperties)
                {
                    UValueAreaProperties props = obj as UValueAreaProperties;
                    UValueAreaPage page = new UValueAreaPage();
                    page.SetDataReference(props);
                    page.TreeImage = ResourceHelper.LoadBitmap(42, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(43, 32);
                    page.Text = ResourceHelper.GetString("A054");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                // With a parent element the roof already exists, so each of its sections gets its
                // own page. Without a parent, one unnumbered page for section 0 is added.
                if (obj is GuideRoofProperties)
                {
                    GuideRoofProperties props = obj as GuideRoofProperties;
                    if (((CyDialogData)props).Parent != null)
                    {
                        // Titles use the 1-based section index, not a running count of pages. For
                        // example, with sections 0 and 2 not verges and section 1 a verge, the
                        // titles end in 1 and 3, and no page is made for section 1.
                        for (int index = 0; index < props.RoofSections.Count; ++index)
                        {
                            // Only the first crease of a section decides whether it gets a page.
                            if (!props.RoofSections[index].RoofCreases[0].IsVerge)
                            {
                                // All section pages share the same properties object. The index
                                // passed to the constructor is what ties each page to its own
                                // section.
                                GuideRoofSectionPage page = new GuideRoofSectionPage(index);
                                page.SetDataReference(obj as GuideRoofProperties);
                                page.TreeImage = ResourceHelper.LoadBitmap(44, 16);
                                page.ListImage = ResourceHelper.LoadBitmap(45, 32);
                                page.Text = ResourceHelper.GetString("A055") + " " + (index + 1).ToString();
                                if (add.ParentPageNode != null)
                                    add.ParentPageNode.PageNodes.Add(page);
                                else
                                    add.PageContainer.PageNodes.Add(page);
                            }
                        }
                    }
                    else
                    {
                        GuideRoofSectionPage page = new GuideRoofSectionPage(0);
                        page.SetDataReference(obj as GuideRoofProperties);
                        page.TreeImage = ResourceHelper.LoadBitmap(44, 16);
                        page.ListImage = ResourceHelper.LoadBitmap(45, 32);
                        page.Text = ResourceHelper.GetString("A055");
                        if (add.ParentPageNode != null)
                            add.ParentPageNode.PageNodes.Add(page);
                        else
                            add.PageContainer.PageNodes.Add(page);
                    }
                }
                if (obj is TrimCutProperties)
                {
                    TrimCutProperties props = obj as TrimCutProperties;
                    TrimCutPage page = new TrimCutPage();
                    page.SetDataReference(props);
                    page.TreeImage = ResourceHelper.LoadBitmap(46, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(47, 32);
                    page.Text = ResourceHelper.GetString("A056");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                if (obj is ColorBar3DProperties)
                {
                    ColorBar3DProperties props = obj as ColorBar3DProperties;
                    ColorBar3DPage page = new ColorBar3DPage();
                    page.SetDataReference(props);
                    page.TreeImage = ResourceHelper.LoadBitmap(48, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(49, 32);
                    page.Text = ResourceHelper.GetString("A057");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                if (obj is MaterialLegend3DProperties)
                {
                    MaterialLegend3DProperties props = obj as MaterialLegend3DProperties;
                    MaterialLegend3DPage page = new MaterialLegend3DPage();
                    page.SetDataReference(props);
                    page.TreeImage = ResourceHelper.LoadBitmap(50, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(51, 32);
                    page.Text = ResourceHelper.GetString("A058");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
                if (obj is BoundaryLegend3DProperties)
                {
                    BoundaryLegend3DProperties props = obj as BoundaryLegend3DProperties;
                    BoundaryLegend3DPage page = new BoundaryLegend3DPage();
                    page.SetDataReference(props);
                    page.TreeImage = ResourceHelper.LoadBitmap(52, 16);
                    page.ListImage = ResourceHelper.LoadBitmap(53, 32);
                    page.Text = ResourceHelper.GetString("A059");
                    if (add.ParentPageNode != null)
                        add.ParentPageNode.PageNodes.Add(page);
                    else
                        add.PageContainer.PageNodes.Add(page);
                }
            }
            catch (Exception ex)
            {
                // Only the stack trace is logged, not the exception message, and the dialog goes
                // on with whatever pages were added.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Event handler for the tool's guide request. It appends to the list the caller passes in
        /// and never clears it, so guides the caller or other handlers already put there are kept.
        /// Psi-detail grid and axis lines are added first, then the grid lines of guide-roof
        /// elements.
        /// </summary>
        private void OnAddGuides(
          Document doc,
          List<RayXYZ> guides)
        {
            try
            {
                // When there is no active inner foil, or no PsiDetail3DElement is found for it,
                // the psi-detail lines are skipped but the guide-roof scan below still runs.
                BFoilInternal activeInnerFoil = GetActiveInnerFoil(doc);
                PsiDetail3DElement psiDetail3DElement;
                if (activeInnerFoil != null 
                    && (psiDetail3DElement = PsiDetail3DElement.Find((BFoil) activeInnerFoil)) != null)
                {
                    // Each grid line and then each axis line becomes one ray built from the line's
                    // two endpoints.
                    foreach (Line3 gridLine in psiDetail3DElement.GridLines)
                        guides.Add(new RayXYZ(true, gridLine.p1, gridLine.p2));
                    foreach (Line3 axisLine in psiDetail3DElement.AxisLines)
                        guides.Add(new RayXYZ(true, axisLine.p1, axisLine.p2));
                }
                // The scan uses the application's global active foil, not the doc parameter. A
                // direct cast is used, so an active foil that is not a BGroup throws, and the
                // exception is caught below.
                foreach (BaseObject baseObject in ((BGroup) Brivelin.CyCore.Application.ActiveFoil).BaseObjectList)
                {
                    // Only GuideRoofElement objects contribute guides here, and only their grid
                    // lines; other objects in the foil are ignored.
                    if (baseObject is GuideRoofElement)
                    {
                        foreach (Line3 gridLine in (baseObject as GuideRoofElement).GridLines)
                            guides.Add(new RayXYZ(true, gridLine.p1, gridLine.p2));
                    }
                }
            }
            catch (Exception ex)
            {
                // Guides appended before the failure remain in the caller's list.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Takes the tool-command signature but does nothing when invoked.
        /// </summary>
        private void OnPsiFunction(IView activeView, Guid guidTool)
        {
        }

        /// <summary>
        /// Starts interactive guide-roof input as a two-point bar tool that shows the plug-in's
        /// guides while the user picks points.
        /// </summary>
        private void OnGuideRoofInput(IView activeView, Guid guidTool)
        {
            try
            {
                // Reuses the stored bar properties registered for SuperBarElement with index 0
                // when they exist. Otherwise a new BarBaseProperties object is built for the tool.
                BarBaseProperties props = Brivelin.CyCore.Application.BaseProps.FindBaseProperties(typeof (SuperBarElement), 0, typeof (BarBaseProperties)) as BarBaseProperties;
                if (props == null)
                    props = new BarBaseProperties(typeof (SuperBarElement), 0, true);
                // The tool works on the active view's document and foil and takes its title from
                // resource key A024.
                SuperBarTool2P gridTool = new SuperBarTool2P(activeView.Document, activeView.ActiveFoil, ResourceHelper.GetString("A024"), null, 0, props);
                // The handler is attached before the push so guides are available as soon as the
                // tool becomes active. Each call creates a fresh tool, so subscriptions do not
                // pile up across calls.
                gridTool.OnAddGuides += new TorvolioTool3dUniversal.OnAddGuidesEventHandler(this.OnAddGuides);
                // Pushing onto the document's tool stack is what makes the new tool the one that
                // receives the user's input.
                activeView.Document.ToolStack.Push(gridTool, true);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }
    }
}
