/*
 * Provides interactive 3D roof tools: a base for cutting openings into a roof surface, three pick
 * tools that end once a surface or enough roof shapes are clicked, and a multi-click tool that
 * builds a verge drag element, plus three enums. The pick tools end by storing themselves in
 * resultingObject and returning completed, and ToolRoofHolesBase.OnDataReceived reads a
 * ToolSelectRoofSurfaces result that way to get its surface. ToolRoofVerge keeps its own click
 * counter, which TransferPoint advances and which ModifyCursorOnReplace, SetPlumbPoints and
 * SetStatusbarText read to decide what to draw and show. Each tool rebuilds its cursor polygon and
 * line lists from scratch on every cursor update.
 */
using Torvolio.CaltaRa.Elements;
using ResourceHelper = Torvolio.PlugIns.RoofConsEx.ResourceHelper;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.RoofConsEx;

using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;


using System;
using System.Collections.Generic;
using System.Drawing;

using Torvolio.CyMath.Collections;


namespace DortaRo.Common.Tools.Roof
{
  /// <summary>
  /// Holds the roof surface handed over by a surface pick tool, a copy of its outline lifted to
  /// world height, and the polygon and line lists that the cursor draws. CreateAndInsertIntoRoof
  /// turns a contour into a RoofOpening under the surface's crease.
  /// </summary>
  public class ToolRoofHolesBase: TorvolioTool3dUniversal
  {
	public string statusText = "TODO !";

	/// <summary>
	/// Defaults for new openings; CreateAndInsertIntoRoof works on a clone, so these stay unchanged
	/// between insertions.
	/// </summary>
	protected RoofOpeningProperties holeProperties;

	protected BaseRoofShape currRoofShape;

	protected BaseRoofSurface currRoofSurfaceEle;

    /// <summary>
    /// 0 until OnDataReceived accepts a surface, then 1; ModifyCursorOnReplace draws the surface
    /// outline only at step 1.
    /// </summary>
    private int _clickStep;

    public int ClickStep
    {
      get
      {
        return this._clickStep;
      }
      set
      {
        this._clickStep = value;
      }
    }

    /// <summary>
    /// Outline of the chosen surface raised by the roof shape's level Z; SetReferencePlane derives
    /// the working plane from it.
    /// </summary>
    private Poly3 _CurrPoly = new Poly3();

    /// <summary>
    /// Both cursor lists are cleared and refilled on every ModifyCursorOnReplace call, so they only
    /// ever hold the current frame's geometry.
    /// </summary>
    private Poly3List _cursorPolyList = new Poly3List();

    private Line3List _cursorLines = new Line3List();

    public Poly3List CursorPolyList
    {
      get
      {
        return this._cursorPolyList;
      }
    }

    public Line3List CursorLines
    {
      get
      {
        return this._cursorLines;
      }
    }

    /// <summary>
    /// Starts with no cursor in loop mode; the hole cursor is installed only after a surface
    /// arrives in OnDataReceived.
    /// </summary>
    public ToolRoofHolesBase(Document doc, BFoil foil, string undoText)
      : base(doc, foil, undoText, (Cursor) null, Tool.ExclusiveMode.loop, ToolPolygon.PolyType.open)
    {
      this.restrictToWorkingPlane = false;
      // Takes the stored RoofOpening defaults at index 0 and falls back to fresh properties when
      // none are stored.
      this.holeProperties = (RoofOpeningProperties) Application.BaseProps.FindBaseProperties(typeof (RoofOpening), 0);
      if (this.holeProperties == null)
      {
        this.holeProperties = new RoofOpeningProperties();
      }
    }

    /// <summary>
    /// The point argument is ignored; the plane comes from _CurrPoly alone. Returns false when no
    /// surface is set yet or when any step throws, leaving the previous plane matrices in place.
    /// </summary>
    protected override bool SetReferencePlane(Vector3 point)
    {
      try
      {
        if (this.currRoofSurfaceEle != null)
        {
          Plane polygonPlane = this._CurrPoly.GetPolygonPlane();
          // Normal * D is used as the plane's point and the polygon normal as its normal.
          this.Referenceplane = new PlanePN(polygonPlane.Normal * polygonPlane.D, polygonPlane.Normal);
          this.ReferenceplaneMatrixInvers = this.referencePlane.CreateInverseMatrix();
          // Inverting the inverse keeps the two matrices consistent with each other.
          this.ReferenceplaneMatrix = Matrix34.Invert(this.ReferenceplaneMatrixInvers);
          this.explizitOrigin = false;
          return true;
        }
        return false;
      }
      catch
      {
        return false;
      }
    }

    /// <summary>
    /// Runs after a sub-tool hands back its result. Only ToolSelectRoofSurfaces results are used;
    /// any exception is swallowed, so a failed handover leaves the tool at step 0 with no surface.
    /// </summary>
    public override void OnDataReceived(Tool.Result result)
    {
      base.OnDataReceived(result);
      try
      {
        ToolSelectRoofSurfaces toolSelectRoofSurfaces = this.resultingObject as ToolSelectRoofSurfaces;
        if (toolSelectRoofSurfaces != null)
        {
          // The picked Poly3W carries its roof surface element in Tag.
          BaseRoofSurface baseRoofSurface = ((Poly3W) toolSelectRoofSurfaces.CurrRoofSurface).Tag as BaseRoofSurface;
          BaseRoofCrease baseRoofCrease = ((AECElement) baseRoofSurface).FindParent(typeof (BaseRoofCrease)) as BaseRoofCrease;
          BaseRoofSection baseRoofSection = ((AECElement) baseRoofCrease).FindParent(typeof (BaseRoofSection)) as BaseRoofSection;
          // The shape is needed below for GetLevelZ when the outline is lifted.
          BaseRoofShape baseRoofShape = ((AECElement) baseRoofSurface).FindParent(typeof (BaseRoofShape)) as BaseRoofShape;
          if (baseRoofSurface != null)
          {
            this._clickStep = 1;
            this.currRoofSurfaceEle = baseRoofSurface;
            this.currRoofShape = ((AECElement) baseRoofSurface).FindParent(typeof (BaseRoofShape)) as BaseRoofShape;
            // A new polygon is built from the surface outline and raised by the shape's level Z so
            // the cursor and reference plane sit at the roof's real height.
            this._CurrPoly = new Poly3((Poly3) baseRoofSurface.RoofSurface);
            this._CurrPoly.Translate(0.0, 0.0, baseRoofShape.GetLevelZ());
            CursorRoofHole cursorRoofHole = new CursorRoofHole(this);
            this.cursor = (Cursor)cursorRoofHole;
            this.CursorLineColor = Color.Red;
            this.CursorLineWidth = 2;
            this.UniversalCursor3D.CursorFlags = (Cursor3dUniversalFlags)0;
            // The flags are first cleared, then set, so the cursor ends with surfaceUnderCursor
            // alone.
            this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.surfaceUnderCursor;
            // Must follow the assignment of _CurrPoly, because SetReferencePlane reads that
            // polygon.
            this.SetReferencePlane(null);
          }
        }
      }
      catch
      {
      }
    }

    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      base.ModifyCursorOnReplace(viewMap);
      this._cursorLines.Clear();

      this._cursorPolyList.Clear();
      // Before a surface is chosen (step 0) the cursor shows only what the base class draws.
      if (this._clickStep == 1 && this._CurrPoly != null)
      {
        this._cursorPolyList.Add(this._CurrPoly);
      }
    }

    /// <summary>
    /// Returns false when the surface has no parent crease or when anything throws (the stack trace
    /// is logged at debug level). The opening is built from cloned properties and a cloned, closed
    /// contour whose winding is reversed when its 2D projection reports clockwise.
    /// </summary>
    protected bool CreateAndInsertIntoRoof(BaseRoofSurface surface, RoofOpeningProperties properties, Poly3 outherPoly)
    {
      Document document = this.Document;
      // The flag is read before any work; the finally block re-enables all view managers when it
      // was true, whether the method returns true, returns false early or fails.
      bool disableAllViewMans = BatiUtils.GetDisableAllViewMans(document);
      try
      {
        BaseRoofCrease baseRoofCrease = ((AECElement) surface).FindParent(typeof (BaseRoofCrease)) as BaseRoofCrease;
        if (baseRoofCrease == null)
        {
          return false;
        }
        BFoil foil = this.FoilRef;
        string undoCaption = this.UndoTextRef;
        RoofOpeningProperties properties2 = (RoofOpeningProperties) properties.Clone();
        properties2.ConturPolygon = (outherPoly.Clone() as Poly3);
        properties2.ConturPolygon.Closed = true;
        // A Poly2 is built from the contour to test its winding in 2D; a clockwise result is
        // reverted so every inserted contour has the other winding.
        if (new Poly2(properties2.ConturPolygon).Winding == WindingRule.CW)
        {
          properties2.ConturPolygon.Revert();
        }
        // Parent is set and delegates of both opening and crease are initialized before
        // InsertBough adds the opening with the addElement undo mode.
        RoofOpening roofOpening = new RoofOpening(document, properties2);
        ((AECElement) roofOpening).Parent = (IAECElement) baseRoofCrease;
        ((AECElement) roofOpening).InitDelegates(TreeMutationReason.add);
        ((AECElement) baseRoofCrease).InitDelegates(TreeMutationReason.add);
        ((AECElement) baseRoofCrease).InsertBough((AECElement) roofOpening, Document.UndoMode.addElement);
        return true;
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Debug);
        return false;
      }
      finally
      {
        if (disableAllViewMans)
          document.EnableAllViewMans(true);
      }
    }
  }

  #region ToolSelectRoofsInDifferentFoils
  /// <summary>
  /// Collects distinct roof shapes from surfaces picked in a buffer built over all foils, and
  /// completes once the count reaches CntMaxRoofs; the caller then reads roofList from
  /// resultingObject.
  /// </summary>
  public class ToolSelectRoofsInDifferentFoils : TorvolioTool3dUniversal
  {
    /// <summary>
    /// Filled from the constructor's cntMaxFaces argument; 1 means the first roof shape picked ends
    /// the tool.
    /// </summary>
    private int _cntMaxRoofs = 1;

    public string statusText = "";

    /// <summary>
    /// Distinct roof shapes in click order; a shape clicked again through another of its surfaces
    /// is not added twice.
    /// </summary>
    public List<BaseRoofShape> roofList = new List<BaseRoofShape>();

    public int CntMaxRoofs
    {
      get
      {
        return this._cntMaxRoofs;
      }
    }

    public ToolSelectRoofsInDifferentFoils(Document doc, BFoil foil, Tool calledTool, string undoText, Cursor cursor, int cntMaxFaces)
      : base(doc, foil, undoText, cursor, Tool.ExclusiveMode.standard, ToolPolygon.PolyType.open)
    {
      // With autoTransferPoint each click goes straight to TransferPoint.
      this.flags = Tool.ToolFlags.autoTransferPoint;
      this._cntMaxRoofs = cntMaxFaces;
      // Unlike ToolSelectRoofs, the surface buffer is built for all foils, so surfaces of other
      // foils can be picked.
      this.CreateRoofSurfaceBufferForAllFoils(true);
      // A caller-supplied cursor is kept as given; only without one is the default cursor created
      // and styled.
      if (cursor == null)
      {
        this.CursorLineColor = Color.Red;
        this.CursorLineWidth = 2;
        CursorSelectRoofsInDifferentFoils selectRoofsInDifferentFoils = new CursorSelectRoofsInDifferentFoils(this);
        this.cursor = (Cursor) selectRoofsInDifferentFoils;
      }
    }

    /// <summary>
    /// Example with CntMaxRoofs 2: a click on shape A gives [A] and ok, another surface of A leaves
    /// [A] and ok, a click on B gives [A, B] and completed. Clicks with no surface, no surface Tag
    /// or no parent shape return ok and change nothing. With a limit of 0 or less the first valid
    /// click completes.
    /// </summary>
    protected override Result TransferPoint(Vector3 point)
    {
      if (this.CurrRoofSurface != null)
      {
        BaseRoofSurface baseRoofSurface = ((Poly3W) this.CurrRoofSurface).Tag as BaseRoofSurface;
        if (baseRoofSurface != null)
        {
          BaseRoofShape baseRoofShape = ((AECElement) baseRoofSurface).FindParent(typeof (BaseRoofShape)) as BaseRoofShape;
          if (baseRoofShape != null)
          {
            if (!this.roofList.Contains(baseRoofShape))
            {
              this.roofList.Add(baseRoofShape);
            }
            if (this.roofList.Count >= this.CntMaxRoofs)
            {
              this.resultingObject = (object) this;
              return Result.completed;
            }
          }
        }
      }
      return Result.ok;
    }
  }
  #endregion

  #region ToolSelectRoofs
  /// <summary>
  /// Same roof shape collection as ToolSelectRoofsInDifferentFoils, but the surface buffer comes
  /// from CreateRoofSufaceBuffer and the default cursor is CursorSelectRoof.
  /// </summary>
  public class ToolSelectRoofs : TorvolioTool3dUniversal
  {
    private int _cntMaxRoofs = 1;

    public string statusText = "";

    public List<BaseRoofShape> roofList = new List<BaseRoofShape>();

    public int CntMaxRoofs
    {
      get
      {
        return this._cntMaxRoofs;
      }
    }

    public ToolSelectRoofs(Document doc, BFoil foil, Tool calledTool, string undoText, Cursor cursor, int cntMaxFaces)
      : base(doc, foil, undoText, cursor, Tool.ExclusiveMode.standard, ToolPolygon.PolyType.open)
    {
      this.flags = Tool.ToolFlags.autoTransferPoint;
      this._cntMaxRoofs = cntMaxFaces;
      this.CreateRoofSufaceBuffer(true);
      if (cursor == null)
      {
        this.CursorLineColor = Color.Red;
        this.CursorLineWidth = 2;
        CursorSelectRoof cursorSelectRoof = new CursorSelectRoof(this);
        this.cursor = (Cursor) cursorSelectRoof;
      }
    }

    /// <summary>
    /// Same counting as the all-foils variant: duplicates are skipped and completion comes once
    /// roofList reaches CntMaxRoofs.
    /// </summary>
    protected override Result TransferPoint(Vector3 point)
    {
      if (this.CurrRoofSurface != null)
      {
        BaseRoofSurface baseRoofSurface = ((Poly3W) this.CurrRoofSurface).Tag as BaseRoofSurface;
        if (baseRoofSurface != null)
        {
          BaseRoofShape baseRoofShape = ((AECElement) baseRoofSurface).FindParent(typeof (BaseRoofShape)) as BaseRoofShape;
          if (baseRoofShape != null)
          {
            if (!this.roofList.Contains(baseRoofShape))
            {
              this.roofList.Add(baseRoofShape);
            }
            if (this.roofList.Count >= this.CntMaxRoofs)
            {
              this.resultingObject = (object) this;
              return Result.completed;
            }
          }
        }
      }
      return Result.ok;
    }
  }
  #endregion

  #region ToolSelectRoofSurfaces 
  /// <summary>
  /// Ends on the first click that has a surface under the cursor; CntMaxFaces only chooses the
  /// default cursor's highlight mode.
  /// </summary>
  public class ToolSelectRoofSurfaces : TorvolioTool3dUniversal
  {
    /// <summary>
    /// Passed as cntMaxFaces, this value makes the default cursor highlight the whole roof
    /// (roofUnderCursor); any other value, SINGLE_SURFACE included, gives surfaceUnderCursor.
    /// </summary>
    public const int COMPLETE_ROOF = 99999;

    public const int SINGLE_SURFACE = 1;

    private int _cntMaxFaces = 1;

    public string statusText = "";

    public int CntMaxFaces
    {
      get
      {
        return this._cntMaxFaces;
      }
    }

    public ToolSelectRoofSurfaces(Document doc, BFoil foil, Tool calledTool, string undoText, Cursor cursor, int cntMaxFaces)
      : base(doc, foil, undoText, cursor, Tool.ExclusiveMode.standard, ToolPolygon.PolyType.open)
    {
      this.flags = Tool.ToolFlags.autoTransferPoint;
      this._cntMaxFaces = cntMaxFaces;
      this.CreateRoofSufaceBuffer(true);
      if (cursor == null)
      {
        this.CursorLineColor = Color.Red;
        this.CursorLineWidth = 2;
        Cursor3dUniversal cursor3dUniversal = new Cursor3dUniversal(this);
        // The literals 1 and 99999 match SINGLE_SURFACE and COMPLETE_ROOF; the first and last
        // branches set the same flag.
        if (cntMaxFaces != 1)
        {
          if (cntMaxFaces == 99999)
          {
            cursor3dUniversal.CursorFlags = Cursor3dUniversalFlags.roofUnderCursor;
          }
          else
          {
            cursor3dUniversal.CursorFlags = Cursor3dUniversalFlags.surfaceUnderCursor;
          }
        }
        else
        {
          cursor3dUniversal.CursorFlags = Cursor3dUniversalFlags.surfaceUnderCursor;
        }
        this.cursor = (Cursor) cursor3dUniversal;
      }
    }

    /// <summary>
    /// The picked surface stays in CurrRoofSurface, which the caller reads through resultingObject,
    /// as ToolRoofHolesBase.OnDataReceived does.
    /// </summary>
    protected override Result TransferPoint(Vector3 point)
    {
      if (this.CurrRoofSurface != null)
      {
        this.resultingObject = (object) this;
        return Result.completed;
      }
      return Result.ok;
    }
  }
  #endregion

  #region ToolRoofVerge
  /// <summary>
  /// Click-driven tool: the first valid click picks a surface and sets up the reference edge from
  /// its crease, the next clicks fix points along and off that edge, and a later click measures the
  /// overhang and inserts a drag element through BaseRoofDragg.CreateAndInsert.
  /// </summary>
  public class ToolRoofVerge : TorvolioTool3dUniversal
  {
    /// <summary>
    /// Click step shared with the cursor as ClickStep: 0 picks a surface, 2 and 3 place points, 4
    /// sets the offset, 5 or more creates. Value 1 exists only inside TransferPoint before it is
    /// replaced by 2 or 0.
    /// </summary>
    private int _roofVergeToolMode;

    /// <summary>
    /// CircaOverhang is overwritten with the measured value just before creation.
    /// </summary>
    private RoofDraggMainProperties _roofDraggProperties;

    private BaseRoofSurface _surface;

    private Vector3 p1Saved = new Vector3();

    /// <summary>
    /// Tagged with its surface so ModifyCursorOnReplace rebuilds it only when the hovered surface
    /// changes.
    /// </summary>
    private Poly3 _CurrPoly = new Poly3();

    private Poly3List _cursorPolyList = new Poly3List();

    private Line3List _cursorLines = new Line3List();

    public Poly3List CursorPolyList
    {
      get
      {
        return this._cursorPolyList;
      }
    }

    public Line3List CursorLines
    {
      get
      {
        return this._cursorLines;
      }
    }

    public int ClickStep
    {
      get
      {
        return this._roofVergeToolMode;
      }
      set
      {
        this._roofVergeToolMode = value;
      }
    }

    /// <summary>
    /// The cursor is set up at once because the first step is a surface pick, unlike
    /// ToolRoofHolesBase, which waits for a sub-tool.
    /// </summary>
    public ToolRoofVerge(Document doc, BFoil foil, string undoText)
      : base(doc, foil, undoText, (Cursor) null, Tool.ExclusiveMode.standard, ToolPolygon.PolyType.open)
    {
      this.flags = Tool.ToolFlags.autoTransferPoint;
      this._roofDraggProperties = (RoofDraggMainProperties) Application.BaseProps.FindBaseProperties(typeof (RoofDraggMainProperties), 0);
      if (this._roofDraggProperties == null)
      {
        this._roofDraggProperties = new RoofDraggMainProperties();
      }
      this.CreateRoofSufaceBuffer(true);
      CursorRoofVerge cursorRoofVerge = new CursorRoofVerge(this);
      this.cursor = (Cursor) cursorRoofVerge;
      this.CursorLineColor = Color.Red;
      this.CursorLineWidth = 2;
      this.UniversalCursor3D.CursorFlags = (Cursor3dUniversalFlags)0;
      this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.surfaceUnderCursor;
    }

    public override void Menu_CancelClick(object sender, EventArgs e)
    {
      this.UpdateAllViews(ViewUpdateReason.tool);
      // Pops the tool with an error result after the views are refreshed.
      this.document.ToolStack.Pop(Result.error);
    }

    /// <summary>
    /// Distance of P1 from the plane through P3's foot on refEdge with the edge direction as
    /// normal. Example: edge (0,0,0)–(10,0,0), P3 (4,3,0), P1 (6,0,0) gives foot (4,0,0) and
    /// distance 2. Returns false and 0 on any exception.
    /// </summary>
    public override bool GetDistance(out double dis)
    {
      dis = 0.0;
      try
      {
        Vector3 point = TorvolioTool3dUniversal.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.P3);
        PlanePN planePN = new PlanePN(point, Vector3.Normalize(this.refEdge.p2 - this.refEdge.p1));
        dis = planePN.DistanceToPoint(this.P1);
        return true;
      }
      catch (Exception ex) 
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Debug);
        return false;
      }
    }

    /// <summary>
    /// Inverse of GetDistance: P1 becomes the foot point moved dis along the edge direction, and
    /// targetPoint is dropped onto the line foot–P3 and moved by the same vector. Example: foot
    /// (4,0,0), P3 (4,3,0), dis 2, target (4,5,0) gives P1 (6,0,0) and target (6,5,0).
    /// </summary>
    public override bool SetDistance(double dis)
    {
      try
      {
        Vector3 point = TorvolioTool3dUniversal.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.P3);
        Vector3 vector = new PlanePN(point, Vector3.Normalize(this.refEdge.p2 - this.refEdge.p1)).Normal * dis;
        this.P1 = point + vector;
        Vector3 vector2 = TorvolioTool3dUniversal.PerpendicularPoint(point, this.P3, this.targetPoint);
        this.targetPoint = vector2 + vector;
        return true;
      }
      catch (Exception ex) 
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Debug);
        return false;
      }
    }

    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      base.ModifyCursorOnReplace(viewMap);

      this._cursorLines.Clear();
      this._cursorPolyList.Clear();

      // Tags are compared by reference, so the outline is rebuilt only when another surface is
      // under the cursor.
      if (this.CurrRoofSurface != null && (this._CurrPoly == null || ((Poly3W) this.CurrRoofSurface).Tag != this._CurrPoly.Tag))
      {
        BaseRoofSurface baseRoofSurface = ((Poly3W) this.CurrRoofSurface).Tag as BaseRoofSurface;
        if (baseRoofSurface != null)
        {
          BaseRoofShape baseRoofShape = ((AECElement) baseRoofSurface).FindParent(typeof (BaseRoofShape)) as BaseRoofShape;
          if (baseRoofShape != null)
          {
            this._CurrPoly = new Poly3((Poly3) baseRoofSurface.RoofSurface);
            this._CurrPoly.Translate(0.0, 0.0, baseRoofShape.GetLevelZ());
            this._CurrPoly.Tag = baseRoofSurface;
          }
        }
      }
      if (this._roofVergeToolMode == 0)
      {
        if (this.CurrRoofSurface != null)
        {
          this._cursorPolyList.Add(this._CurrPoly);
        }
      }
      else if (this._roofVergeToolMode == 2)
      {
        // From step 2 on, the reference edge is always drawn; SetPlumbPoints adds the
        // step-specific lines below.
        this._cursorLines.Add(new Line3(this.RefEdge));
        
      }

      this.SetPlumbPoints();
    }

    protected override Result TransferPoint(Vector3 point)
    {
      try
      {
        // Incremented first, so the comparisons below see the new step: clicks move 0 to 2, then
        // 3, 4 and 5.
        this._roofVergeToolMode++;
        base.TransferPoint(point);
        // A missing reference plane marks the first valid click, which sets up the plane, target
        // point, surface and reference edge.
        if (this.Referenceplane == null)
        {
          this.CursorLineWidth = 1;
          this._roofVergeToolMode = 2;
          this.SetReferencePlane(point);
          this.SetTargetPoint((IViewMapGeo) (this.CurrentViewMap as ViewMapGeo));
          this._surface = ((Poly3W) this.CurrRoofSurface).Tag as BaseRoofSurface;
          if (this._surface != null)
          {
            BaseRoofCrease baseRoofCrease = ((AECElement) this._surface).FindParent(typeof (BaseRoofCrease)) as BaseRoofCrease;
            if (baseRoofCrease != null)
            {
              BaseRoofShape baseRoofShape = ((AECElement) baseRoofCrease).FindParent(typeof (BaseRoofShape)) as BaseRoofShape;
              if (baseRoofShape != null)
              {
                this._CurrPoly = new Poly3((Poly3) this._surface.RoofSurface);
                this._CurrPoly.Translate(0.0, 0.0, baseRoofShape.GetLevelZ());
                this._CurrPoly.Tag = (object) this._surface;
                // Falls back to length 1 when the crease has no section; the edge runs from the
                // crease's global origin to the point MultPointX returns for that length.
                double refEdgeLength = 1.0;
                BaseRoofSection baseRoofSection = ((AECElement) baseRoofCrease).FindParent(typeof (BaseRoofSection)) as BaseRoofSection;
                if (baseRoofSection != null)
                {
                  refEdgeLength = ((RoofSection) baseRoofSection.SectionProperties.Data).ReferenceEdge.Length;
                }
                Matrix34 globalMatrix = baseRoofCrease.GetGlobalMatrix();
                this.refEdge = new Line3(globalMatrix.Origin, globalMatrix.MultPointX(refEdgeLength));
              }
            }
            else
            {
              // A surface without a roof crease sends the tool back to step 0 so the user can pick
              // another surface. The reference plane set above is cleared, so a later click comes
              // back into this branch.
              this._roofVergeToolMode = 0;
              this.Referenceplane = null;
              return Result.ok;
            }
          }
          // Clears the polygon points collected so far, so the surface pick does not count as a
          // verge point.
          this.Poly.Points.Clear();
          this.UniversalCursor3D.CursorFlags = (Cursor3dUniversalFlags)0;
          this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.crosswire | Cursor3dUniversalFlags.edgeAndPlumbEdge;
        }
        else if (this._roofVergeToolMode == 3)
        {
          this.UniversalCursor3D.CursorFlags = (Cursor3dUniversalFlags)0;
          this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.crosswire | Cursor3dUniversalFlags.edgeAndPlumbEdge;
        }
        else if (this._roofVergeToolMode == 4)
        {
          // Recomputes the points once more at the clicked target; a thrown exception there
          // becomes an error result.
          if (!this.SetPlumbPoints())
          {
            return Result.error;
          }
        }
        else if (this._roofVergeToolMode >= 5)
        {
          // The overhang is the horizontal distance from the click to the reference edge line, z
          // being set to 0 on both. Example: edge (0,0)–(10,0) and click (3, 2.5, 7) give foot
          // (3,0,0) and overhang 2.5.
          Line3 line = new Line3(this.refEdge);
          Vector3 vector = new Vector3(point);
          line.p1.z = (line.p2.z = vector.z = 0.0);
          Vector3 vector2 = TorvolioTool3dUniversal.PerpendicularPoint(line.p1, line.p2, vector);
          double distanceTo = vector2.GetDistanceTo(vector);
          this._roofDraggProperties.CircaOverhang = distanceTo;
          if (this._surface != null)
          {
            // Without a surface the method returns ok, and each later click also lands in this
            // branch.
            BaseRoofDragg.CreateAndInsert(this.P1, this.P2, this.P3, this.Document, this.Foil, this.UndoTextRef, this._surface, this._roofDraggProperties);
            return Result.finished;
          }
        }
        return Result.ok;
      }
      catch (Exception ex) 
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Debug);
        return Result.error;
      }
    }

    /// <summary>
    /// Updates P1, P2 and P3 and the preview for the current step from the target point; also
    /// called on every cursor update. Returns false only when something throws.
    /// </summary>
    protected bool SetPlumbPoints()
    {
      try
      {
        if (this.refEdge != null)
        {
          if (this._roofVergeToolMode == 2)
          {
            // Step 2: P1 is the target's foot on the edge, or the edge start when no foot is
            // found; P3 is the target itself.
            Vector3 vector = TorvolioTool3dUniversal.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.targetPoint);
            if (vector != (Vector3) null)
            {
              this.P1 = new Vector3(vector);
              this.P3 = new Vector3(this.targetPoint);
            }
            else
            {
              this.P1 = new Vector3(this.refEdge.p1);
              this.P3 = new Vector3(this.targetPoint);
            }
            if (this.P1.GetDistanceTo(this.P3) > 0.001)
            {
              this._cursorLines.Add(new Line3(this.P1, this.P3));
            }
          }
          else if (this._roofVergeToolMode == 3)
          {
            // Step 3: P2 is the target's foot on the edge. The preview edge is shifted by the
            // negated distance along (dir.y, -dir.x, 0); for direction (1,0,0) and offset 2 that
            // is y = -2. An offset below 0.1, e.g. -0.05, is replaced by 1.
            Vector3 vector2 = TorvolioTool3dUniversal.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.TargetPoint);
            if (vector2 != (Vector3) null)
            {
              this.P2.CopyValuesFrom(vector2);
              this._cursorLines.Add(new Line3(this.refEdge.p1, this.refEdge.p2));
              Line2 line = new Line2(this.refEdge);
              Vector2 point = new Vector2(this.TargetPoint);
              double offset = -line.GetDistanceTo(point);
              if (offset < 0.1)
              {
                offset = 1.0;
              }
              Vector3 vector3 = Vector3.Normalize(this.refEdge.GetDirection());
              Vector3 vector4 = new Vector3(vector3.y, -vector3.x, 0.0) * offset;
              if (vector4.Length > 0.001)
              {
                Line3 line2 = new Line3(this.refEdge.p1 + vector4, this.refEdge.p2 + vector4);
                Vector3 vector5 = TorvolioTool3dUniversal.PerpendicularPoint(line2.p1, line2.p2, this.P1);
                Vector3 vector6 = TorvolioTool3dUniversal.PerpendicularPoint(line2.p1, line2.p2, this.P2);
                if (vector5 != (Vector3) null && vector6 != (Vector3) null)
                {
                  // The feet of P1 and P2 on the shifted line are passed through
                  // PiercingVertialWidthPlane with the reference plane before the connecting lines
                  // are drawn.
                  vector5 = Vector3.PiercingVertialWidthPlane(vector5, this.Referenceplane.Point, this.Referenceplane.Normal);
                  vector6 = Vector3.PiercingVertialWidthPlane(vector6, this.Referenceplane.Point, this.Referenceplane.Normal);
                  if (this.P1.GetDistanceTo(vector5) > 0.001)
                  {
                    this._cursorLines.Add(new Line3(this.P1, vector5));
                  }
                  if (vector5.GetDistanceTo(vector6) > 0.001)
                  {
                    this._cursorLines.Add(new Line3(vector5, vector6));
                  }
                  if (vector6.GetDistanceTo(this.P2) > 0.001)
                  {
                    this._cursorLines.Add(new Line3(vector6, this.P2));
                  }
                }
              }
            }
          }
          else if (this._roofVergeToolMode == 4)
          {
            // Step 4 works like step 3, but offsets below 0.001 become 0, so no shifted line is
            // built, and the filled quad P1, P2 and their shifted counterparts is shown only for a
            // positive offset with distinct P1 and P2.
            Vector3 vector7 = TorvolioTool3dUniversal.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.TargetPoint);
            if (vector7 != (Vector3) null)
            {
              Line2 line3 = new Line2(this.refEdge);
              Vector2 point2 = new Vector2(this.TargetPoint);
              double offset = -line3.GetDistanceTo(point2);
              if (offset < 0.001)
              {
                offset = 0.0;
              }
              this._cursorLines.Add(new Line3(this.refEdge.p1, this.refEdge.p2));
              if (this._surface != null && this._CurrPoly != null)
              {
                this._cursorPolyList.Add(this._CurrPoly);
              }
              Vector3 vector8 = Vector3.Normalize(this.refEdge.GetDirection());
              Vector3 vector9 = new Vector3(vector8.y, -vector8.x, 0.0) * offset;
              if (vector9.Length > 0.001)
              {
                Line3 line4 = new Line3(this.refEdge.p1 + vector9, this.refEdge.p2 + vector9);
                Vector3 vector10 = TorvolioTool3dUniversal.PerpendicularPoint(line4.p1, line4.p2, this.P1);
                Vector3 vector11 = TorvolioTool3dUniversal.PerpendicularPoint(line4.p1, line4.p2, this.P2);
                if (vector10 != (Vector3) null && vector11 != (Vector3) null)
                {
                  vector10 = Vector3.PiercingVertialWidthPlane(vector10, this.Referenceplane.Point, this.Referenceplane.Normal);
                  vector11 = Vector3.PiercingVertialWidthPlane(vector11, this.Referenceplane.Point, this.Referenceplane.Normal);
                  if (this.P1.GetDistanceTo(vector10) > 0.001)
                  {
                    this._cursorLines.Add(new Line3(this.P1, vector10));
                  }
                  if (vector10.GetDistanceTo(vector11) > 0.001)
                  {
                    this._cursorLines.Add(new Line3(vector10, vector11));
                  }
                  if (vector11.GetDistanceTo(this.P2) > 0.001)
                  {
                    this._cursorLines.Add(new Line3(vector11, this.P2));
                  }
                  if (offset > 0.001 && this.P1.GetDistanceTo(this.P2) > 0.001)
                  {
                    Poly3 poly = new Poly3();
                    poly.Points.Add(this.P1);
                    poly.Points.Add(this.P2);
                    poly.Points.Add(vector11);
                    poly.Points.Add(vector10);
                    poly.Closed = true;
                    this._cursorPolyList.Add(poly);
                  }
                }
              }
              // P3 carries the chosen offset (equal to P1 when the offset is 0) into
              // BaseRoofDragg.CreateAndInsert at the final click.
              this.P3 = this.P1 + vector9;
            }
          }
        }
        return true;
      }
      catch (Exception ex) 
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Debug);
        return false;
      }
    }

    public override void SetStatusbarText()
    {
      base.SetStatusbarText();
      // Steps 0, 2 and 3 show their own resource string; step 4 and later keep the text set by the
      // base class.
      if (this._roofVergeToolMode == 0)
      {
        Application.StatusbarText = ResourceHelper.GetString("strRoofVergeSelect");
      }
      else if (this._roofVergeToolMode == 2)
      {
        Application.StatusbarText = ResourceHelper.GetString("strRoofVerge1");
      }
      else
      {
        if (this._roofVergeToolMode != 3)
        {
          return;
        }
        Application.StatusbarText = ResourceHelper.GetString("strRoofVerge2");
      }
    }
  }

  #endregion
}

namespace DortaRo
{
  /// <summary>
  /// Without explicit values, nothing is 0 and finishedCutNcElements is 1.
  /// </summary>
  public enum DortaRoEventDescription
  {
    nothing,
    finishedCutNcElements,
  }
}

namespace Torvolio.PlugIns.RoofConsEx.RoofProfile.Preview
{
  /// <summary>
  /// The values are signed unit steps, so multiplying a step by the direction gives its sign, e.g.
  /// 5 × Left is -5.
  /// </summary>
  public enum eMoveDirection
  {
    Left = -1,
    Right = 1,
  }
}

namespace DortaRo.Common.Tools
{
  /// <summary>
  /// Each value is its own bit, so values combine with |; crosswire | edgeAndPlumbEdge, as
  /// ToolRoofVerge sets it, is 4 + 512 = 516.
  /// </summary>
  [System.Flags]
  public enum Cursor3dUniversalFlags
  {
    none = 0,
    surfaceUnderCursor = 1,
    barEle = 2,
    crosswire = 4,
    polygon = 8,
    rect = 16,
    barEleWireframe = 32,
    barEleArrowOnEnd = 64,
    edgeUnderCursor = 128,
    edgeAndParaEdge = 256,
    edgeAndPlumbEdge = 512,
    barEleTwoPoints = 1024,
    noRubberBand = 2048,
    roofUnderCursor = 4096,
    crossWireBox = 8192,
    empty = 16384,
  }
}
