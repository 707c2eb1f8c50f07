/*
 * Connects the plug-in's tool commands and its IPsiTherm members to the host application. Most
 * command handlers share one shape: they build a drawing tool for the given view's document and
 * active foil, titled with a resource string, and push it onto that document's tool stack through
 * pushTool. A few handlers first call bq.atv or bq.atz and build the tool only when that call
 * returns false. InsertModule loads a graphics file as a module symbol and pushes a module tool
 * only if its calc type and version match. The IPsiTherm members find, create or calculate the
 * detail element of a view through PsiDetailElement.Find on the view's foil.
 */
using System;
using System.Windows.Forms;

using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;
using Brivelin.PlugIns.PsiTherm.Elements.ColorBar;
using Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend;
using Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend;
using Brivelin.PlugIns.PsiTherm.Resources;

using Brivelin.PlugIns.PsiTherm.Elements.Tools;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Licensing;

using Torvolio.CyPlugIn;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm
{
  public partial class PsiTherm:IPlugIn,ILicenseComponent,ILicenseComponentDialog,IPsiTherm
  {

    #region Tool commands - Methods

    /// <summary>
    /// The factory runs only for a graphic view that has a document, so tool constructors can use
    /// v.Document and v.ActiveFoil without checks of their own. Any exception from the factory or
    /// the push is logged with its stack trace and not rethrown, so a failing tool command never
    /// reaches the caller.
    /// </summary>
    private static void pushTool(IView view, Func<IView, Tool> createTool)
    {
      try
      {
        if (view != null && view.IsGraphicView && view.Document != null)
        {
          view.Document.ToolStack.Push(createTool(view), true);
        }
      }
      catch (Exception err)
      {
        Logging.Log(null, err.StackTrace, LoggingType.Error);
      }
    }

    private static void OnToolCrossSection(IView view, Guid id)
    {
      pushTool(view, v => new ToolEleCrossSec(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10046))));
    }

    private static void OnToolSuperElementRect(IView view, Guid id)
    {
      pushTool(view, v => new ToolSuperElementRect(v.Document, v.ActiveFoil, ResourceHelper.GetString("strToolBoxNet")));
    }

    private static void OnToolSuperElementPoly(IView view, Guid id)
    {
      pushTool(view, v => new ToolSuperElementPoly(v.Document, v.ActiveFoil, ResourceHelper.GetString("strToolBoxNetPoly")));
    }

    private static void OnToolHeatSource(IView view, Guid id)
    {
      pushTool(view, v => new ToolHeatSource(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10095))));
    }

    private static void OnToolBoundaryOutsideLine(IView view, Guid id)
    {
      // Each boundary kind has a Line and a Polyline handler that share a resource title. The two
      // differ only in the last argument, which is 2 here and 9999 in the Polyline handler.
      pushTool(view, v => new ToolBoundaryNPts(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10138)), ToolPolygon.PolyType.Polyline, BoundaryType.outside, 2));
    }

    private static void OnToolBoundaryOutsidePolyline(IView view, Guid id)
    {
      pushTool(view, v => new ToolBoundaryNPts(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10138)), ToolPolygon.PolyType.Polyline, BoundaryType.outside, 9999));
    }

    private static void OnToolBoundaryInsideLine(IView view, Guid id)
    {
      pushTool(view, v => new ToolBoundaryNPts(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10191)), ToolPolygon.PolyType.Polyline, BoundaryType.inside, 2));
    }

    private static void OnToolBoundaryInsidePolyline(IView view, Guid id)
    {
      pushTool(view, v => new ToolBoundaryNPts(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10191)), ToolPolygon.PolyType.Polyline, BoundaryType.inside, 9999));
    }

    private static void OnToolBoundaryFreeLine(IView view, Guid id)
    {
      pushTool(view, v => new ToolBoundaryNPts(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10242)), ToolPolygon.PolyType.Polyline, BoundaryType.free, 2));
    }

    private static void OnToolBoundaryFreePolyline(IView view, Guid id)
    {
      pushTool(view, v => new ToolBoundaryNPts(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10242)), ToolPolygon.PolyType.Polyline, BoundaryType.free, 9999));
    }

    private static void OnToolTrialEvaluationLine(IView view, Guid id)
    {
      pushTool(view, v => new A.ToolTrialEvaluationLine(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10289))));
    }

    private static void OnToolTemperatureLabel(IView view, Guid id)
    {
      pushTool(view, v => new ToolTemperatureLabel(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(10344))));
    }

    private static void OnToolEvaluationLine(IView view, Guid id)
    {
      // The outer try also covers the bq.atv call, which runs before pushTool's own try.
      try
      {
        if (!bq.atv(true))
        {
          pushTool(view, v => new ToolEvaluationLine(v.Document, v.ActiveFoil,
            ResourceHelper.GetString(MyString.d(3439))));
        }
      }
      catch (Exception err)
      {
        Logging.Log(null, err.StackTrace, LoggingType.Error);
      }
    }

    private static void OnToolPrintBox(IView view, Guid id)
    {
      pushTool(view, v => new ToolPrintBox(v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(9952)), 2, ToolRectangle.RectType.Normal));
    }

    private static void OnToolColorBar(IView view, Guid id)
    {
      try
      {
        if (!bq.atz(true))
        {
          // The detail handed to the color bar is looked up on bq.TheViewRef.ViewMap.ViewFoil, not
          // on the foil of v.
          pushTool(view, v => new ToolColorBar(PsiDetailElement.Find(bq.TheViewRef.ViewMap.ViewFoil),
            v.Document, v.ActiveFoil, ResourceHelper.GetString(MyString.d(10413)), Tool.ExclusiveMode.Nestable));
        }
      }
      catch (Exception err)
      {
        Logging.Log(null, err.StackTrace, LoggingType.Error);
      }
    }

    private static void OnToolMaterialLegend(IView view, Guid id)
    {
      try
      {
        // These are the same view checks as in pushTool, written inline. The empty catch discards
        // any exception without logging it.
        if (!bq.atv(true) && view != null && view.IsGraphicView && view.Document != null)
        {
          Tool tool = new ToolMaterialLegend(PsiDetailElement.Find(bq.TheViewRef.ViewMap.ViewFoil),
            view.Document, view.ActiveFoil, ResourceHelper.GetString(MyString.d(4367)), Tool.ExclusiveMode.Nestable);
          view.Document.ToolStack.Push(tool, true);
        }
      }
      catch
      {
      }
    }

    private static void OnToolBoundaryLegend(IView view, Guid id)
    {
      try
      {
        // This handler mirrors the material-legend handler, but builds a boundary legend with a
        // different resource title.
        if (!bq.atv(true) && view != null && view.IsGraphicView && view.Document != null)
        {
          Tool tool = new ToolBoundaryLegend(PsiDetailElement.Find(bq.TheViewRef.ViewMap.ViewFoil),
            view.Document, view.ActiveFoil, ResourceHelper.GetString(MyString.d(4609)), Tool.ExclusiveMode.Nestable);
          view.Document.ToolStack.Push(tool, true);
        }
      }
      catch
      {
      }
    }

    private static void OnToolExtendDetailRect(IView view, Guid id)
    {
      // The rectangle and slope handlers build the same ExtendPsiDetailTool. They differ only in
      // the extend type, which is rectFree here and pointsInSlope in the slope handler.
      pushTool(view, v => new ExtendPsiDetailTool(v.ViewMap, v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(4851)), null, Tool.ExclusiveMode.Nestable, 5,
        ToolRectangle.RectType.Rotated, true,
        ExtendPsiDetailTool.ePsiDetailExtendType.rectFree, ExtendPsiDetailTool.ePsiDetailHandleType.all));
    }

    private static void OnToolExtendDetailSlope(IView view, Guid id)
    {
      pushTool(view, v => new ExtendPsiDetailTool(v.ViewMap, v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(5018)), null, Tool.ExclusiveMode.Nestable, 5,
        ToolRectangle.RectType.Rotated, true,
        ExtendPsiDetailTool.ePsiDetailExtendType.pointsInSlope, ExtendPsiDetailTool.ePsiDetailHandleType.all));
    }

    private static void OnToolExtendDetailPoint(IView view, Guid id)
    {
      // The point and boundary-point handlers share the title and settings. They differ only in
      // the handle type, which is all here and boundaryAndUValues in the boundary-point handler.
      pushTool(view, v => new ExtendPsiDetailToolPoint(v.ViewMap, v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(5136)), null, Tool.ExclusiveMode.Nestable, 2, false,
        ExtendPsiDetailToolPoint.ePsiDetailHandleType.all));
    }

    private static void OnToolExtendDetailAddPoint(IView view, Guid id)
    {
      // The guard is inline and there is no try, so an exception from the tool constructor or from
      // the push reaches the caller.
      if (view != null && view.IsGraphicView && view.Document != null)
      {
        Tool tool = new ExtendPsiDetailToolAddPoint(view.ViewMap, view.Document, view.ActiveFoil,
          ResourceHelper.GetString(MyString.d(5254)), null, Tool.ExclusiveMode.Nestable, 2);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    private static void OnToolExtendDetailBoundaryPoint(IView view, Guid id)
    {
      pushTool(view, v => new ExtendPsiDetailToolPoint(v.ViewMap, v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(5136)), null, Tool.ExclusiveMode.Nestable, 2, false,
        ExtendPsiDetailToolPoint.ePsiDetailHandleType.boundaryAndUValues));
    }

    private static void OnToolMoveEdges(IView view, Guid id)
    {
      pushTool(view, v => new ToolMoveEdges(v.ViewMap, v.Document, v.ActiveFoil,
        ResourceHelper.GetString(MyString.d(5484)), null, Tool.ExclusiveMode.Nestable, false));
    }

    /// <summary>
    /// This is an instance method. Its title comes from Strings.strEditMaterialTrans rather than
    /// from ResourceHelper.
    /// </summary>
    private void OnToolChangeMaterial(IView view, Guid id)
    {
      pushTool(view, v => new ToolChangeMaterial(v.ViewMap, v.Document, v.ActiveFoil,
        Strings.strEditMaterialTrans, Tool.ExclusiveMode.None));
    }

    /// <summary>
    /// Empty handler: invoking it has no effect.
    /// </summary>
    private static void OnNoOpCommand(IView view, Guid id)
    {
    }

    /// <summary>
    /// Empty handler: invoking it has no effect.
    /// </summary>
    private static void OnNoOpCommand2(IView view, Guid id)
    {
    }

    /// <summary>
    /// Returns without doing anything when the view isn't a graphic view with a document, when no
    /// loader matches the extension, when the matching loader isn't an IGraphics2DLoader, or when
    /// Load returns null. A module whose calc type differs from calcType, or whose version differs
    /// from MyString.d(10468), gets an error message box and no tool. Exceptions are logged with
    /// their stack trace.
    /// </summary>
    internal static void InsertModule(IView view, string fileName, ePsiThermModuleCalcType calcType)
    {
      try
      {
        if (view == null || !view.IsGraphicView || view.Document == null)
          return;

        IGraphics2DLoader loader = IOManager.IORegistry[CyFileType.Graphics2D].FindLoaderByExtension(fileName) as IGraphics2DLoader;
        if (loader == null)
          return;

        V2DObjectList objects = loader.Load(fileName);
        if (objects == null)
          return;

        PsiModuleSymbol symbol = new PsiModuleSymbol(view.Document, objects, fileName);
        if (symbol.PsiModuleProperties.ModuleCalcType != calcType ||
          symbol.PsiModuleProperties.Version != MyString.d(10468))
        {
          MessageBox.Show(Strings.strWrongModuleTyp, Strings.strModuleInsert,
            MessageBoxButtons.OK, MessageBoxIcon.Hand);
          return;
        }

        Tool tool = new ToolModule(symbol, view.Document, view.ActiveFoil, Strings.strModuleInsert, Tool.ExclusiveMode.None);
        view.Document.ToolStack.Push(tool, true);
      }
      catch (Exception err)
      {
        Logging.Log(null, err.StackTrace, LoggingType.Error);
      }
    }

    #endregion Tool commands

    #region IPsiTherm - Members

    /// <summary>
    /// The host's MDI parent is passed as the dialog owner; the as-cast yields null if it isn't an
    /// IWin32Window. Failures are logged with the message only, under the key strDocument, and are
    /// not rethrown.
    /// </summary>
    public void SaveDocument(bool saveAs)
    {
      try
      {
        Application.DocManager.SaveDocument(Application.MDIParent as IWin32Window, saveAs);
      }
      catch (Exception err)
      {
        Logging.Log(this, "strDocument", err.Message, LoggingType.Error);
      }
    }

    public void ActivateCatalogPage()
    {
      Application.MDIParent.ShowCatalogPage();
    }

    /// <summary>
    /// Calls CreatePsiCalcDrawing with false as its second argument and the caller's showResults.
    /// The catalog page is shown only when that call returns true, and the same flag is returned.
    /// </summary>
    public bool Calculate(IView activeView, bool showResults)
    {
      bool doCalc = this.CreatePsiCalcDrawing(activeView, false, showResults);
      if (doCalc)
      {
        Application.MDIParent.ShowCatalogPage();
      }
      return doCalc;
    }

    /// <summary>
    /// Any exception, such as the NullReferenceException from a null activeView, yields null
    /// instead of propagating.
    /// </summary>
    public IPsiDetailElement GetCurrentDetail(IView activeView)
    {
      try
      {
        PsiDetailElement detail = PsiDetailElement.Find(activeView.ViewMap.ViewFoil);
        return detail;
      }
      catch
      {
        return null;
      }
    }

    /// <summary>
    /// Without an active document, a new document is created from a ProjectStartCategorie carrying
    /// scale, activeView is ignored, and the detail is looked up on the view that is active after
    /// NewDocument returns. Otherwise the detail of activeView's foil is used. If Find returns
    /// null, null is returned.
    /// </summary>
    public IPsiDetailElement CreatePsiThermView(IView activeView, double scale)
    {
      PsiDetailElement detailElement = null;
      IView view = null;

      if (Application.ActiveDocument == null)
      {
        // new document
        var categorie = new ProjectStartCategorie(ResourceHelper.GetString("strDetailDocument"),
          scale, true);
        // The handler is attached before NewDocument, so it is already in place for any event
        // raised while the document is created.
        categorie.projectStartCategorieEventHandler += 
          PsiTherm_projectStartCategorieEventHandler;
        Application.DocManager.NewDocument(true, categorie);
        view = Application.ActiveView;

        detailElement = PsiDetailElement.Find(Application.ActiveView.ViewMap.ViewFoil);
      }
      else
      {
        view = activeView;
        detailElement = PsiDetailElement.Find(activeView.ViewMap.ViewFoil);
      }

      bool needsNewDetailWindow = false;
      if (detailElement != null)
      {
        BaseObjectCollList materialItems = new BaseObjectCollList();
        BaseObjectCollList insuItems = new BaseObjectCollList();
        PsiDetailElement.InitSortObjectsInScratchList(detailElement.Foil.BaseObjectList, materialItems, insuItems);
        // If the detail's foil has objects that InitSortObjectsInScratchList places in either
        // list, a separate detail view is opened and the detail of that new view is returned. For
        // example, one material item and no insulation items gives 1 > 0, so a new view is opened;
        // two empty lists keep the current detail.
        needsNewDetailWindow = materialItems.Count > 0 || insuItems.Count > 0;
      }

      if (needsNewDetailWindow)
      {
        string detailTitle = ResourceHelper.GetString("strDetailDocument");
        IView tmpView = CreatePsiDetailView(view, detailTitle, false);

        // The as-cast leaves the scale unset when the view manager isn't a ViewManGraphics.
        ViewManGraphics viewMan = (tmpView.ViewMap.ViewMan as ViewManGraphics);
        if (viewMan != null)
        {
          viewMan.Scale = scale;
        }

        detailElement = PsiDetailElement.Find(tmpView.ViewMap.ViewFoil);
      }

      return detailElement;
    }

    #endregion IPsiTherm - Members

    #region Public static helpers - Methods

    public static string GetString(string key)
    {
      return ResourceHelper.GetString(key);
    }

    #endregion Public static helpers

    #region Helpers - Methods

    /// <summary>
    /// Reads the host's active document at call time; nothing is cached here.
    /// </summary>
    internal static Document currentDocument()
    {
      return Application.ActiveDocument;
    }

    /// <summary>
    /// Reads the host's active foil at call time; nothing is cached here.
    /// </summary>
    internal static BFoil currentFoil()
    {
      return Application.ActiveFoil;
    }

    #endregion Helpers

    #region Nested types

    /// <summary>
    /// Holds a tool id and group, its tool data and alternate tool data, and a source object, which
    /// the constructor sets to null.
    /// </summary>
    internal class ToolEntry
    {
      public int Id;
      public int Group;
      private BaseObject sourceObject;
      public ToolsData ToolData;
      public ToolsData AlternateToolData;

      public ToolEntry()
      {
        SourceObject = null;
      }

      public BaseObject SourceObject
      {
        get { return sourceObject; }
        set { sourceObject = value; }
      }
    }

    /// <summary>
    /// Drawing priority values for the element kinds, ranging from 0 to 21. Several kinds share a
    /// value: HeatFlowArrow__ and TemperatureLabe are both 17, ColorEle_______, ColorBarEle____ and
    /// MaterialLegend_ are 16, InsulationLine_ and Boundary_______ are 10, and PrintBoxEle____ and
    /// DetailEle______ are 0.
    /// </summary>
    public class DrawPrio
    {
      public const int UValue_________ = 21;
      public const int EvaluationLine_ = 20;
      public const int NetEle_________ = 19;
      public const int IsoThermEle____ = 18;
      public const int HeatFlowArrow__ = 17;
      public const int TemperatureLabe = 17;
      public const int ColorEle_______ = 16;
      public const int ColorBarEle____ = 16;
      public const int MaterialLegend_ = 16;
      public const int HeatSourceEle__ = 15;
      public const int InsulationLine_ = 10;
      public const int Boundary_______ = 10;
      public const int Superele_______ = 7;
      public const int PrintBoxEle____ = 0;
      public const int DetailEle______ = 0;
    }

    /// <summary>
    /// Pairs a detail's mode with its module calculation type.
    /// </summary>
    internal class PsiDetailState
    {
      public ePsiThermModus Modus { get; set; }

      public ePsiThermModuleCalcType ModuleCalcTyp { get; set; }
    }

    #endregion
  }
}
