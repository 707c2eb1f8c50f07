/*
 * Builds a two-dimensional preview of a roof profile and computes the section data that the
 * preview needs. The profile has a left section and an optional mirrored right section.
 * CreateSectionPair is the entry point. It clears the preview and records which crease to
 * highlight on each side. It then calculates the profiles, including a parent roof profile when a
 * dormer is shown, draws that parent roof behind the dormer, and finally draws the ceiling, both
 * sections and the measures. CalcProfiles intersects the two last creases to split the ceiling
 * width between the sides, then computes the ridge purlin, straps, battens, eaves heights and hall
 * purlins. Most shapes pass through the protected virtual Draw methods into DrawObject, each with
 * a colour, a transparency flag and one of the priority constants, so a subclass can restyle any
 * part.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyRoof;
using Torvolio.RoofDrawing;
using FenviVan.MelvaTix.DortaRo.V2D;
using FenviVan.MelvaTix.DortaRo;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Roof;
using BaseDorm = FenviVan.MelvaTix.Elements.Roof.BaseDormerShape;
using BaseRoof = FenviVan.MelvaTix.Elements.Roof.BaseRoofShape;
using BaseRoofSection = FenviVan.MelvaTix.Elements.Roof.BaseRoofSection;

namespace Torvolio.PlugIns.RoofConsEx.RoofProfile.Preview
{
  /// <summary>
  /// Draws the preview of a roof profile and computes its section data.
  /// </summary>
  public class ProfileDrawManager
  {
    //--- Constants ----------------------------------------------------------
    private const int SURFACE_PRIO = 8;
    /// <summary>
    /// Priorities passed to the preview with each polygon: walls and ceilings get the lowest value,
    /// and marks such as crease diagonals, bolts and drill holes get the highest.
    /// </summary>
    private const int EDGE_PRIO = 9;
    private const int EDGE_BOLT_PRIO = 10;
    private const int RAFTER_PRIO = 11;
    private const int BATTEN_PRIO = 12;
    private const int PURLIN_PRIO = 13;
    private const int CREASE_ID_PRIO = 14;
    private const int CONST_VALUE_PRIO = 20;

    //--- Attributes ---------------------------------------------------------

    private double vWallOffset = 0.2;

    /// <summary>
    /// Preview control that receives every polygon, line and measure. It must be assigned through
    /// PreView before any drawing call; otherwise the drawing calls fail and the exceptions are
    /// only logged.
    /// </summary>
    private View2DPreviewCrtl vPreView;
    public FenviVan.MelvaTix.DortaRo.V2D.View2DPreviewCrtl PreView
    {
      get { return vPreView; }
      set { vPreView = value; }
    }

    /// <summary>
    /// Index of the crease to draw highlighted, with its direction arrow, on the unmirrored and on
    /// the mirrored section; -1 means none. CreateSectionPair sets them and mDrawRoofSection reads
    /// them.
    /// </summary>
    private int m_leftHighlightCreaseIndex = -1;
    private int m_rightHighlightCreaseIndex = -1;

    /// <summary>
    /// When true, DrawSectionPair shifts the left section by DormerOffsetX instead of drawing the
    /// ceiling, and the walls are drawn transparent without the ground strip.
    /// </summary>
    private bool vDormerProfile;
    private Vector2 vDormerWallOffsetVec;
    private bool vIsDormer;

    /// <summary>
    /// When set, mDemandForNewOpenCalc reports no change, mDrawRoofSection draws the ridge purlin
    /// of each section, and CalcProfiles finally recomputes the left ridge purlin and straps with
    /// the flag true.
    /// </summary>
    public bool SetStandards
    {
      get { return vSetStandards; }
      set { vSetStandards = value; }
    }

    private Section vSectionLeft;
    private Section vSectionRight;
    /// <summary>
    /// Profile of the roof that carries a dormer; CreateParentRoofSection and DormerOffsetX depend
    /// on it.
    /// </summary>
    private Section vSectionParent; // Used for constructing dormers
    /// <summary>
    /// vRoof is the roof searched by mDemandForNewOpenCalc and mCalcLength. The copy constructor
    /// replaces it with a clone of vRoofBackup, so a copied manager searches its own roof objects.
    /// </summary>
    private BaseRoofShape vRoof;
    private BaseRoofShape vRoofBackup;
    private bool vSetStandards;
    /// <summary>
    /// Set to true on entry to CalcProfiles; only the single-section path replaces it, with the
    /// result of mDemandForNewOpenCalc.
    /// </summary>
    private bool vCanCalcProfiles = false;
    /// <summary>
    /// In the single-section case with AutoSectionWidth, the crease width is then taken from the
    /// roof surfaces by mCalcLength.
    /// </summary>
    private bool vGetHipProfileWidthFromSurface = true;

    /// <summary>
    /// Switches read by CreateConstMeasure for the eaves height marks, the full ceiling measure and
    /// the per-section measure.
    /// </summary>
    private bool vWithMeasureEavesHeight = false;
    private bool vWithGroundMeasureLine = false;
    private bool vWithProfileMeasureLine = false;

    #region Getter/Setter Properties

    public bool GetHipProfileWidthFromSurface
    {
      get { return vGetHipProfileWidthFromSurface; }
      set { vGetHipProfileWidthFromSurface = value; }
    }

    public bool WithMeasureEavesHeight
    {
      get { return vWithMeasureEavesHeight; }
      set { vWithMeasureEavesHeight = value; }
    }

    public bool WithGroundMeasureLine
    {
      get { return vWithGroundMeasureLine; }
      set { vWithGroundMeasureLine = value; }
    }

    public bool WithProfileMeasureLine
    {
      get { return vWithProfileMeasureLine; }
      set { vWithProfileMeasureLine = value; }
    }

    /// <summary>
    /// Fill colour used for every rafter drawn by mDrawRoofSection.
    /// </summary>
    private Color vCreaseColor = Color.WhiteSmoke;
    public Color CreaseColor
    {
      get { return vCreaseColor; }
      set { vCreaseColor = value; }
    }
    #endregion Getter/Setter Properties

    //--- Constructors -------------------------------------------------------

    public ProfileDrawManager()
    {
    }

    /// <summary>
    /// Only stores the sections; unlike the three-argument constructor it neither links them with
    /// Init nor sets their mirroring.
    /// </summary>
    public ProfileDrawManager(Section secLeft, Section secRight) {
      vSectionLeft = secLeft;
      vSectionRight = secRight;
    }

    /// <summary>
    /// Links each section to the other through Init and sets the left side as unmirrored and the
    /// right side as mirrored. The drawing code uses that flag to choose the highlight index, the
    /// mirror transform and the order in which shared parts are drawn.
    /// </summary>
    public ProfileDrawManager(Section secLeft, Section secRight, BaseRoofShape roof)
    {
      vSectionLeft = secLeft;
      vSectionRight = secRight;
      vDormerProfile = false;
      vDormerWallOffsetVec = new Vector2();
      vRoof = roof;
      vRoofBackup = roof;
      if (secLeft != null)
      {
        secLeft.Init(secRight);
        secLeft.Mirroring = false;
      }
      if (secRight != null)
      {
        secRight.Init(secLeft);
        secRight.Mirroring = true;
      }
    }

    /// <summary>
    /// Builds an independent copy. The sections and the parent section are cloned, the roof is
    /// cloned with its children from the source backup, and the cloned sections are linked to each
    /// other as opposites.
    /// </summary>
    public ProfileDrawManager(ProfileDrawManager source)
    {
      if (source.vSectionLeft != null)
        vSectionLeft = source.vSectionLeft.Clone() as Section;
      if (source.vSectionRight != null)
        vSectionRight = source.vSectionRight.Clone() as Section;

      vRoofBackup = source.vRoofBackup;
      if (vRoofBackup != null) {
          vRoof = vRoofBackup.CloneWithChildren(null, true, null, true) as BaseRoofShape;
          // Given the source roof, both cloned sections and the cloned roof, so that the sections
          // can be related to the cloned roof objects.
          BaseRoofShape.GetSectionGuidsFromClonedRoof(
            vRoofBackup, vSectionLeft, vSectionRight, vRoof);
      }
      if (source.vSectionParent != null)
        vSectionParent = source.vSectionParent.Clone() as Section;
      vDormerProfile = source.vDormerProfile;
      if (vSectionLeft != null && vSectionRight != null)
      {
        vSectionLeft.OppoSection = vSectionRight;
        vSectionRight.OppoSection = vSectionLeft;
      }
      vWallOffset = source.vWallOffset;
      // Requires the source offset vector to be set, as the three-argument constructor does.
      vDormerWallOffsetVec = source.vDormerWallOffsetVec.Clone() as Vector2;
      vSetStandards = source.vSetStandards;      
      vIsDormer = source.vIsDormer;
      vGetHipProfileWidthFromSurface = source.vGetHipProfileWidthFromSurface;
    }

    //--- Creating ---------------------------------------------------------
    private void mDrawObject(Poly2 poly, 
                             Color col, 
                             bool transparent, 
                             int drawingPriority) {
      // Uses a border width of 0.25 and a solid pen.
      DrawObject(poly, col, 0.25f, PenStyle.Solid, transparent, drawingPriority);
    }

    private void mDrawObject(Poly2 poly,
                             Color col,
                             float borderWidth,
                             bool transparent,
                             int drawingPriority) {
      DrawObject(poly, col, borderWidth, PenStyle.Solid, transparent, drawingPriority);
    }

    protected virtual void DrawObject(Poly2 poly,
                                      Color col,
                                      float BorderWidth,
                                      PenStyle penStyle,
                                      bool transparent,
                                      int drawingPriority)
    {
      // A null polygon is ignored. When transparent, the fill keeps its colour but gets alpha 110
      // and the border becomes black with alpha 120; for example, orange (255,165,0) becomes
      // (110,255,165,0). Exceptions are logged rather than thrown, so one bad shape does not stop
      // the rest of the preview.
      try
      {
        if (poly == null)
          return;
        Color BorderColor = Color.Black;
        if (transparent)
        {
          col = Color.FromArgb(110, col.R, col.G, col.B);
          BorderColor = Color.FromArgb(120, 0, 0, 0);
        }

        // The line is created as Dash, but the pen style set next decides the look: Solid from
        // mDrawObject and Dot for the cornice marks.
        LineProperties lp = new LineProperties(LineStyle.Dash, BorderWidth, BorderColor);
        lp.PenStyle = penStyle;
        HatchFillProperties hp = new HatchFillProperties(FillStyle.FillWithSolidColor, col);
        vPreView.AddPoly(poly, drawingPriority, Filled2DType.PolygonWithBorder, lp, hp);
      }
      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Draws only the segment between the first two points of the polygon as a dash-dot line. A
    /// polygon with fewer than two points raises an exception, which is logged.
    /// </summary>
    private void mDrawPolyLine(Poly2 poly, Color col, float width, bool transparent)
    {
      try
      {
        LineProperties lp = new LineProperties(LineStyle.Dash, width, col);
        // First set the pen style to dashdotted to avoid LineProperties invalid guard
        // when changing pen width to default one!
        lp.PenStyle = PenStyle.DashDot;
        Line2 line = new Line2(poly.Points[0], poly.Points[1]);
        vPreView.AddLine(line, lp);
      }
      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Draws the diagonals of a crease polygon.
    /// </summary>
    private void mDrawCreaseId(Poly2 crease, bool transparent)
    {
      // Expects a polygon with at least four points and skips one whose area is below 0.00001. It
      // draws the diagonals from point 0 to 2 and from point 1 to 3 as two-point shapes, which
      // marks the cross-section with an X.
      if (Util.Abs(crease.Area) < 0.00001)
        return;
      Poly2 la = new Poly2();
      la.Points.Add(new Vector2(crease.Points[0]));
      la.Points.Add(new Vector2(crease.Points[2]));
      mDrawObject(la, Color.Black, transparent, CONST_VALUE_PRIO);

      la = new Poly2();
      la.Points.Add(new Vector2(crease.Points[1]));
      la.Points.Add(new Vector2(crease.Points[3]));
      mDrawObject(la, Color.Black, transparent, CONST_VALUE_PRIO);
    }

    /// <summary>
    /// Draws the cornice of a section with a single verge crease.
    /// </summary>
    private void DrawCornice(Section sec)
    {
      // Draws a wall 4.0 high whose width is the jamb wall distance. Only a lone section with a
      // single crease then gets the cornice lines and marks; all shapes are mirrored by the
      // section before drawing.
      double wallWidth = sec.JampSillProps.JambWallDistance;
      double wallHeight = 4.0;

      Poly2 wallPoly = new Poly2();
      wallPoly.Points.Add(new Vector2(0.0, 0.0));
      wallPoly.Points.Add(new Vector2(0.0, wallHeight));
      wallPoly.Points.Add(new Vector2(wallWidth, wallHeight));
      wallPoly.Points.Add(new Vector2(wallWidth, 0.0));
      PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, wallPoly);
      mDrawObject(wallPoly, Color.LightGray, false, EDGE_BOLT_PRIO);

      if (sec.RoofCreases.Count != 1 || sec.OppoSection != null)
        return;

      Crease crease = sec.RoofCreases[0] as Crease;
      // Start of the two horizontal lines of length 3.0; for example, LayerDistance 1.2 and
      // Projection 0.4 give lines from x 0.8 to 3.8 at heights 4.0 and 0.5.
      double xStart = crease.LayerDistance - crease.Projection;

      Vector2 topLeft = new Vector2(xStart, 4.0);
      Vector2 bottomLeft = new Vector2(xStart, 0.5);
      Vector2 bottomRight = new Vector2(3.0 + xStart, 0.5);
      Vector2 topRight = new Vector2(3.0 + xStart, 4.0);

      Poly2 topLine = new Poly2();
      topLine.Points.Add(topLeft);
      topLine.Points.Add(topRight);
      PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, topLine);
      mDrawObject(topLine, Color.LightGray, false, EDGE_BOLT_PRIO);

      Poly2 bottomLine = new Poly2();
      bottomLine.Points.Add(bottomLeft);
      bottomLine.Points.Add(bottomRight);
      PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, bottomLine);
      mDrawObject(bottomLine, Color.LightGray, false, EDGE_BOLT_PRIO);

      Poly2 topMark = new Poly2();
      Poly2 middleMark = new Poly2();
      Poly2 bottomMark = new Poly2();

      topMark.Points.Add(new Vector2(topRight.x, topRight.y + 0.5));
      topMark.Points.Add(new Vector2(topRight.x, topRight.y - 0.5));
      PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, topMark);
      DrawObject(topMark, Color.Red, 1.0f, PenStyle.Dot, false, EDGE_BOLT_PRIO);

      // The middle mark is centred at (4.0 - 0.5) / 2 = 1.75, so it runs from 2.25 to 1.25; the
      // other two marks are centred on the line ends with the same length of 1.0.
      middleMark.Points.Add(new Vector2(topRight.x, (topRight.y - bottomRight.y) / 2.0 + 0.5));
      middleMark.Points.Add(new Vector2(topRight.x, (topRight.y - bottomRight.y) / 2.0 - 0.5));
      PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, middleMark);
      DrawObject(middleMark, Color.Red, 1.0f, PenStyle.Dot, false, EDGE_BOLT_PRIO);

      bottomMark.Points.Add(new Vector2(bottomRight.x, bottomRight.y + 0.5));
      bottomMark.Points.Add(new Vector2(bottomRight.x, bottomRight.y - 0.5));
      PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, bottomMark);
      DrawObject(bottomMark, Color.Red, 1.0f, PenStyle.Dot, false, EDGE_BOLT_PRIO);
    }

    /// <summary>
    /// Computes the position of the pitch label of a crease.
    /// </summary>
    /// <param name="cr">The crease.</param>
    /// <param name="measureFaktor"></param>
    protected virtual void CreateCreasePitch(Crease cr, double measureFaktor)
    {
      try
      {
        // Looks up the polygon already added to the preview for this crease, so this only works
        // after the rafter has been drawn; it returns when none is found.
        Poly2 baseOuterLine = PreviewGeometry.FindPolygonInPreview(vPreView, cr);
        if (baseOuterLine == null)
          return;

        // Uses the segment from point 0 to the last point, or to point 1 for a verge, and stops on
        // a segment shorter than 0.00001.
        int idx = baseOuterLine.Points.Count - 1;
        if (cr.IsVerge)
          idx = 1;

        Vector2 pA = baseOuterLine.Points[0];
        Vector2 pB = baseOuterLine.Points[idx];
        Line2 l1 = new Line2(pA, pB);
        if (Util.Abs(l1.Length) < 0.00001)
          return;

        Vector2 mid = (new Vector2(pA.x + (pB.x - pA.x) / 2, pA.y + (pB.y - pA.y) / 2));
        // Mirrored sections offset the parallel by the rafter height plus 0.2 times the factor,
        // others by -0.6 times the factor; the midpoint of the segment is then projected onto that
        // parallel.
        if ((cr.ParentSection as Section).Mirroring)
          l1 = l1.CreateParallel(cr.Rafter.Height + (0.2 * measureFaktor));
        else
          l1 = l1.CreateParallel(-0.6 * measureFaktor);
        Vector2 mid2 = new Vector2(l1.PerpendicularPoint(mid));
      }
      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Draws the measures below the profile.
    /// </summary>
    /// <param name="xOffset">Horizontal offset of the profile.</param>
    protected virtual void CreateConstMeasure(double xOffset)
    {
      try
      {
        // Scales the row offsets with the zoom; for example, GraphicsScale 40 gives 2.0, so the
        // row at -0.6 is placed at -1.2.
        double measureFaktor = vPreView.GraphicsScale / 20.0;

        // create measures at the eaves cup:
        double[] yOfs = { -0.6, -0.9, -1.2 };

        // True when a section has more than one crease. When both sections exist, the right
        // section's count is the one that remains.
        bool headerRow = false;

        double secWidth = 0.0;
        if (vSectionLeft != null)
          secWidth = vSectionLeft.CeilingWidth;
        else if (vSectionRight != null)
          secWidth = vSectionRight.CeilingWidth;
        else
          return;

        if (vSectionLeft != null)
          headerRow = vSectionLeft.RoofCreases.Count > 1;
        if (vSectionRight != null)
          headerRow = vSectionRight.RoofCreases.Count > 1;

        // Without the per-crease row, the rows move up by half the first offset: move is -0.3,
        // giving -0.3, -0.6 and -0.9.
        if (!headerRow)
        {// Move elevation rows:
          double move = yOfs[0] / 2.0;
          for (int i = 0; i < yOfs.Length; i++)
            yOfs[i] = yOfs[i] - move;
        }
        // The ground measure spans the whole ceiling width in the lowest row and is drawn only
        // when a left section exists.
        if (WithGroundMeasureLine && vSectionLeft != null) {
          Line2 l1 = new Line2(new Vector2(xOffset, 0.0), 
                               new Vector2(secWidth + xOffset, 0.0));
          PreviewGeometry.DrawMeasureLength(vPreView, l1, yOfs[2] * measureFaktor, false,
            vSectionLeft.Tag as CyUserDialogPage);
        }
        if (vSectionLeft != null)
        {
          CreateCreasePitch(vSectionLeft.EavesCapCrease, measureFaktor);
          if (WithProfileMeasureLine) {
            Line2 l2 = new Line2(new Vector2(xOffset, 0.0), 
                                 new Vector2(vSectionLeft.SectionWidth + xOffset, 0.0));
            PreviewGeometry.DrawMeasureLength(vPreView, l2, yOfs[1] * measureFaktor, false, 
                                        vSectionLeft.Tag as CyUserDialogPage);
          }

          // Accumulates crease widths so that each crease measure starts where the previous one
          // ended; for example, widths 2.0 and 1.5 give spans 0–2.0 and 2.0–3.5, both shifted by
          // xOffset.
          double sectionOffset = 0.0;
          foreach (Crease cr in vSectionLeft.RoofCreases)
          {
            if (headerRow) {
              Line2 l3 = new Line2(new Vector2(xOffset + sectionOffset, 0.0), 
                                   new Vector2(xOffset + sectionOffset + cr.SectionWidth, 0.0));
              PreviewGeometry.DrawMeasureLength(vPreView, l3, yOfs[0] * measureFaktor, false, 
                                          cr.Tag as CyUserDialogPage);
              sectionOffset += cr.SectionWidth;
            }
            if (cr != null){
              CreateCreasePitch(cr, measureFaktor);
            }
          }
          // The height mark sits 0.5 outside the overhang of the first crease at its height. An
          // empty crease list throws here, and the empty catch ignores it.
          if (WithMeasureEavesHeight)
          {
            try
            {
              if (!vSectionLeft.RoofCreases[0].IsVerge)
              {
                double xpos = xOffset - vSectionLeft.RoofCreases[0].Overhang - 0.5;
                double ypos = vSectionLeft.RoofCreases[0].Height;
                PreviewGeometry.DrawMeasureHeight(vPreView, new Vector2(xpos, ypos), 0.25, true, false, eMoveDirection.Left);
              }
            }
            catch
            { }
          }
        }
        if (vSectionRight != null)
        {
          CreateCreasePitch(vSectionRight.EavesCapCrease, measureFaktor);
          if (WithProfileMeasureLine) {
            // The right profile measure spans from CeilingWidth minus SectionWidth to CeilingWidth
            // without xOffset.
            Line2 l1 = new Line2(new Vector2(vSectionRight.CeilingWidth - vSectionRight.SectionWidth, 0.0), 
                                 new Vector2(vSectionRight.CeilingWidth, 0.0));
            PreviewGeometry.DrawMeasureLength(vPreView, l1, yOfs[1] * measureFaktor, false, 
                                        vSectionRight.Tag as CyUserDialogPage);
          }
          // Right crease measures walk leftwards from the ceiling width when a left section
          // exists, subtracting each width. Without a left section they start at 0 and run into
          // negative x.
          double sectionOffset = 0.0;
          if (vSectionLeft != null)
              sectionOffset = vSectionRight.CeilingWidth;
          foreach (Crease cr in vSectionRight.RoofCreases)
          {
            if (headerRow) {
              Line2 l1 = new Line2(new Vector2(sectionOffset - cr.SectionWidth, 0.0), 
                                   new Vector2(sectionOffset, 0.0));
              PreviewGeometry.DrawMeasureLength(vPreView, l1, yOfs[0] * measureFaktor, false, 
                                          cr.Tag as CyUserDialogPage);
              sectionOffset -= cr.SectionWidth;
            }
            if (cr != null)
              CreateCreasePitch(cr, measureFaktor);
          }
          if (WithMeasureEavesHeight)
          {
            try
            {
              if (!vSectionRight.RoofCreases[0].IsVerge)
              {
                // Mirror of the left mark: 0.5 beyond the overhang, past the right end of the
                // ceiling.
                double xpos = secWidth + xOffset + vSectionRight.RoofCreases[0].Overhang + 0.5;
                double ypos = vSectionRight.RoofCreases[0].Height;
                PreviewGeometry.DrawMeasureHeight(vPreView, new Vector2(xpos, ypos), 0.25, true, false,eMoveDirection.Right);
              }
            }
            catch
            { }
          }
        }
      }
      catch (Exception e1) {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Needs RidgeStraps and RidgePurlin set. The strap is built unmirrored, then mirrored, and the
    /// tags of its first two points are cleared.
    /// </summary>
    private void mDrawRidgeStrapPoly(Section secL, bool transparent)
    {
      if (secL == null || !secL.RidgeStraps.Create || 
        !secL.RidgePurlin.ToCreate)
        return;

      TiePiece tieP = secL.RidgeStraps;

      Poly2 ridgePoly = tieP.CreateTiePiecePoly(
        0.0, false, null, null, null);
      if (ridgePoly == null)
        return;

      PreviewGeometry.MirroringHor(secL.Mirroring, 
        secL.MirrorPosition, ridgePoly);
      ridgePoly.Points[0].Tag = null;
      ridgePoly.Points[1].Tag = null;
      // For straps before the purlin or in between, the ridge purlin shape of the last crease is
      // cut out, and only the first contour of the difference is drawn.
      if (secL.RidgeStraps.Location == eTiePieceLocation.BeforePurlin ||
        secL.RidgeStraps.Location == eTiePieceLocation.InterIfFound)
      {
        TemplatePurlin ridgePurlin = null;
        Poly2Ex ridgePurlinPoly = null;
        Poly2 busyArea = null;
        Crease crease = secL.LastCrease;
        ridgePurlin = secL.RidgePurlin;
        ridgePurlinPoly = new Poly2Ex(crease.GetPurlinPoly(ridgePurlin, crease, true));
        busyArea = new Poly2(
          new Poly2Ex(Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference,
          new Poly2Ex(ridgePoly), new Poly2Ex(ridgePurlinPoly))).Contours[0]);
        mDrawObject(busyArea, Color.Gold, transparent, BATTEN_PRIO);

      }
      else
      {
        mDrawObject(ridgePoly, Color.Gold, transparent, BATTEN_PRIO);
      }
    }

    /// <summary>
    /// Draws the whole strap through DrawTiePiece without cutting the purlin out; mDrawRoofSection
    /// calls it for the unmirrored section only.
    /// </summary>
    private void mDrawRidgeStraps(Section sec)
    {
      try
      {
        if (sec != null && sec.RidgePurlin != null && sec.RidgeStraps != null &&
          sec.RidgeStraps.Create && sec.RidgePurlin.ToCreate)
        {
          TiePiece tieP = sec.RidgeStraps;

          Poly2 ridgePoly = tieP.CreateTiePiecePoly(
            0.0, false, null, null, null);
          PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, ridgePoly);
          DrawTiePiece(ridgePoly, false, sec.RidgeStraps);
        }
      }
      catch (Exception e1)
      {
        Logging.Log(this, e1.StackTrace,LoggingType.Error);
      }
    }

    /// <summary>
    /// Draws every tie piece of each verge crease. The tie pieces are built with fresh hole lists,
    /// and the holes are not drawn here.
    /// </summary>
    private void mDrawVergeTiePieces(Section sec)
    {
      if (sec == null)
        return;

      foreach (Crease cr in sec.RoofCreases)
      {
        if (cr.IsVerge && cr.TiePieces != null)
        {
          foreach (TiePiece tp in cr.TiePieces)
          {
            Poly2 tpPoly = tp.CreateTiePiecePoly(sec.MirrorPosition,
              sec.Mirroring, new Poly2List(), new Poly2List(), new Poly2List());
            DrawTiePiece(tpPoly, false, tp);
          }
        }
      }
    }

    private void mDrawTiePieces(Section sec, bool transMode)
    {
      if (sec == null)
        return;

      foreach (Crease cr in sec.RoofCreases)
      {
        if (cr.IsVerge) {
          Poly2 tpPoly; Poly2List tpDrillHoles; Poly2List rafDrillHoles; Poly2List purlinHoles;
          mDrawTiePiece(sec, transMode, cr, out tpPoly, out tpDrillHoles, out rafDrillHoles, out purlinHoles);
        }
      }
    }

    /// <summary>
    /// The out values hold only the results of the last tie piece and stay null when the crease has
    /// none. Each tie piece is drawn with its drill holes.
    /// </summary>
    private void mDrawTiePiece(Section sec, bool transMode, Crease cr,
      out Poly2 tpPoly, out Poly2List tpDrillHoles, out Poly2List rafDrillHoles,
      out Poly2List purlinHoles) {

      tpPoly = null; tpDrillHoles = null; rafDrillHoles = null; purlinHoles = null;

      foreach (TiePiece tp in cr.TiePieces) {
        tpDrillHoles = new Poly2List();
        rafDrillHoles = new Poly2List();
        purlinHoles = new Poly2List();

        tpPoly = tp.CreateTiePiecePoly(sec.MirrorPosition, sec.Mirroring,
          tpDrillHoles, rafDrillHoles, purlinHoles);

        // Tie pieces before a purlin or in between, with a valid purlin index, get that purlin of
        // their own crease cut out, mirrored like its section.
        if ((tp.Location == eTiePieceLocation.BeforePurlin ||
          tp.Location == eTiePieceLocation.InterIfFound) &&
          tp.PurlinIndex > -1)
        {
          TemplatePurlin purlin = null;
          TemplatePurlin oppPurlin = null;
          Poly2Ex purlinPoly = null;
          Poly2 busyArea = null;

          // The index check above guards both locations, so a purlin index of -1 does not
          // reach here.
          purlin = cr.Purlins[tp.PurlinIndex];
          Poly2 pp = cr.GetPurlinPoly(purlin, cr, false);
          PreviewGeometry.MirroringHor(
            (cr.ParentSection as Section).Mirroring,
            (cr.ParentSection as Section).MirrorPosition, pp);
          purlinPoly = new Poly2Ex(pp);
          busyArea = new Poly2(new Poly2Ex(Poly2Clipper.Clip(
            Poly2Clipper.OperationType.Difference, new Poly2Ex(tpPoly),
            new Poly2Ex(purlinPoly))).Contours[0]);

          // When an opposite crease and purlin are found, that purlin is also cut out; this needs
          // sec.OppoSection to be set.
          int oppCrIdx = tp.FindOppositeCreaseIndex();
          if (oppCrIdx > -1) {
            int oppPurlIdx = tp.FindOppositePurlinIndex(sec.OppoSection.RoofCreases[oppCrIdx] as Crease);
            if (oppPurlIdx > -1) {
              oppPurlin = sec.OppoSection.RoofCreases[oppCrIdx].Purlins[oppPurlIdx];
              Crease oppCrease = sec.OppoSection.RoofCreases[oppCrIdx] as Crease;
              Poly2 pp2 = oppCrease.GetPurlinPoly(oppPurlin, oppCrease, false);
              PreviewGeometry.MirroringHor(
                (oppCrease.ParentSection as Section).Mirroring,
                (oppCrease.ParentSection as Section).MirrorPosition, pp2);
              purlinPoly = new Poly2Ex(pp2);
              busyArea = new Poly2Ex(Poly2Clipper.Clip(
                Poly2Clipper.OperationType.Difference,
                new Poly2Ex(busyArea), new Poly2Ex(purlinPoly))).Contours[0];
            }
          }

          // Copies the tags of the tie piece's first two points onto the clipped shape, since the
          // clipping result does not carry them.
          busyArea.Points[0].Tag = tpPoly.Points[0].Tag;
          busyArea.Points[1].Tag = tpPoly.Points[1].Tag;
          mDrawObject(busyArea, Color.Gold, transMode, BATTEN_PRIO);
        }
        else {
          mDrawObject(tpPoly, Color.Gold, transMode, BATTEN_PRIO);
        }
        // Rafter holes are drawn as lists through DrawRafterDrill, and purlin holes one by one
        // through DrawPurlinDrill.
        DrawRafterDrill(tpDrillHoles, transMode, tp);
        DrawRafterDrill(rafDrillHoles, transMode, tp);
        foreach (Poly2 p2 in purlinHoles)
          DrawPurlinDrill(p2, transMode, tp);
      }
    }

    /// <summary>
    /// Overridable hook; by default gold at batten priority.
    /// </summary>
    protected virtual void DrawTiePiece(Poly2 tiePiecePoly, bool transparent,
      TiePiece tieP)
    {
      mDrawObject(tiePiecePoly, Color.Gold, transparent, BATTEN_PRIO);
    }

    protected virtual void DrawPurlinDrill(Poly2 purlinDrillPoly, bool transparent,
      TiePiece tp)
    {
      // Purlin drill holes are drawn black with border width 2.
      mDrawObject(purlinDrillPoly, Color.Black, 2, transparent,
        CONST_VALUE_PRIO);
    }

    /// <summary>
    /// The first hole is drawn white and all later ones black; for example, three holes give white,
    /// black, black.
    /// </summary>
    protected virtual void DrawRafterDrill(Poly2List rafterDrillPolys, bool transparent,
      TiePiece tp)
    {
      Color col = Color.White;
      foreach (Poly2 p2 in rafterDrillPolys)
      {
        mDrawObject(p2, col, transparent,
          CONST_VALUE_PRIO);
        col = Color.Black;
      }
    }

    /// <summary>
    /// Draws the projection edge and its bolts.
    /// </summary>
    private void mDrawProjectionEdges(Section sec, bool transparent)
    {
      // Draws only when a projection edge is requested and the inferior purlin is placed cross to
      // the surface. Edge.Create fills the edge outline and the two bolt outlines, already
      // mirrored.
      if (sec == null)
        return;

      if (sec.Edge.CreateProjectionEdge && 
        sec.InferiorPurlin.LocationType == 
        ePurlinLocationType.CrossToSurface)
      {
        Poly2 poe = new Poly2();
        Poly2 le1 = new Poly2();
        Poly2 le2 = new Poly2();

        sec.Edge.Create(poe, ref le1, ref le2, sec.Mirroring, sec.MirrorPosition);
        DrawProjectionEdge(poe, transparent, sec.Edge);
        DrawEdgeBolt(le1, transparent, sec.Edge);
        DrawEdgeBolt(le2, transparent, sec.Edge);
      }
    }

    protected virtual void DrawProjectionEdge(Poly2 edgePoly, bool transparent,
      ProjectionEdge edge)
    {
      mDrawObject(edgePoly, Color.Orange, transparent, RAFTER_PRIO);
    }

    protected virtual void DrawEdgeBolt(Poly2 edgeBoltPoly, bool transparent,
      ProjectionEdge edge)
    {
      mDrawObject(edgeBoltPoly, Color.Black, transparent, CONST_VALUE_PRIO);
    }

    /// <summary>
    /// Builds the ridge purlin from the last crease, closes it and draws it with the diagonal mark.
    /// </summary>
    private void mDrawRidgePurlin(Section sec, Color col, bool transparent)
    {
      if (sec == null || !sec.RidgePurlin.ToCreate)
        return;

      TemplatePurlin tp = sec.RidgePurlin;
      if (!tp.ToCreate)
        return;

      Crease crease = sec.RoofCreases[sec.RoofCreases.Count - 1] as Crease;

      Poly2 purlinPoly = new Poly2();
      purlinPoly = crease.GetPurlinPoly(tp, crease, true);
      purlinPoly.Closed = true;

      DrawRidgePurlin(purlinPoly, col, transparent, tp);
      mDrawCreaseId(purlinPoly, transparent);
    }

    protected virtual void DrawRidgePurlin(Poly2 purlinPoly, Color col,
      bool transparent, TemplatePurlin purlin)
    {
      mDrawObject(purlinPoly, col, transparent, PURLIN_PRIO);
    }

    /// <summary>
    /// Draws one rafters with its variable height points.
    /// </summary>
    private void mDrawRafter(Section secLeft, int creaseInd, Color rafterColor,
      bool transparent, bool drawAxis)
    {
      // Draws the crease at creaseInd. A verge crease gets only its rafter outline. For other
      // creases, purlins, rafter, double roof, battens and hall purlins are built in the section's
      // mirrored coordinates; errors are logged.
      try
      {
        Section sec = secLeft;
        if (sec == null as Section)
          return;

        Crease rafter = (sec.RoofCreases[creaseInd] as Crease);
        Crease jointRafter = null;
        Poly2 rafterPoly = new Poly2();
        Poly2 doubleRoofPoly = new Poly2();

        Poly2List purlinPolys = new Poly2List();
        Poly2List battensPolys = new Poly2List();
        
        Poly2List hallPrim = new Poly2List();
        Poly2List hallSecond = new Poly2List();

        if (rafter.IsVerge)
        {
          rafter.CreateRafterView(sec.MirrorPosition, sec.Mirroring, rafterPoly,
            0.0, jointRafter);
          DrawRafter(rafterPoly, rafterColor, transparent, rafter);
          return;
        }

        // On the last crease of a paired section, the rafter view is built against the opposite
        // section's last crease.
        if (creaseInd + 1 == sec.RoofCreases.Count && sec.OppoSection != null)
          jointRafter = sec.OppoSection.LastCrease;

        rafter.CreateRafterView(sec.MirrorPosition, sec.Mirroring, rafterPoly,
            0.0, jointRafter);
        
        rafter.CreatePurlinPolys(sec.MirrorPosition, sec.Mirroring, purlinPolys);
        rafter.Battens.Create(sec.MirrorPosition, sec.Mirroring, battensPolys);
        rafter.HallPurlins.Create(sec.MirrorPosition, sec.Mirroring, hallPrim, hallSecond);
        rafter.CreateDoubleRoofView(sec.MirrorPosition, sec.Mirroring,
          doubleRoofPoly, 0.0, jointRafter);

        // Create rafter direction:
        if (drawAxis) {
          Vector2 ma = rafterPoly.Points[0];
          Vector2 mb = rafterPoly.Points[rafterPoly.Points.Count - 1];
          Vector2 pos = (ma + mb) * 0.5;
          Vector2 vec = mb - ma;
          double angle = Math.Atan2(vec.y, vec.x) - Math.PI / 2;
          Poly2 arrow = PreviewGeometry.CreateArrow(pos, angle,
            rafter.Rafter.Height * 1.2, 0.5);
          mDrawObject(arrow, Color.Blue, true, EDGE_PRIO);
        }

        // For crease 0, the first purlin polygon belongs to the section's inferior purlin; every
        // other polygon maps in turn to rafter.Purlins[f1Helper]. For example, crease 0 with two
        // centre purlins maps polygons 0, 1, 2 to inferior, Purlins[0], Purlins[1].
        int indexCounter = 0;
        int f1Helper = 0;

        // First pass: only inner-burr purlins, drawn before the rafter.
        foreach (Poly2 poly2 in purlinPolys)
        {
          if (creaseInd == 0 && indexCounter == 0)
          {
            if (sec.InferiorPurlin.BurrType == ePurlinBurrType.InnerBurr)
            {
              DrawInferiorPurlin(poly2, transparent, poly2.Points[0].Tag as TemplatePurlin);
              mDrawCreaseId(poly2, transparent);
            }
            indexCounter += 1;
          }
          else
          {
            if (rafter.Purlins[f1Helper].BurrType == ePurlinBurrType.InnerBurr)
            {
              DrawCentrePurlin(poly2, transparent, poly2.Points[0].Tag as TemplatePurlin);
              mDrawCreaseId(poly2, transparent);
            }
            f1Helper += 1;
            indexCounter += 1;
          }
        }
        DrawRafter(rafterPoly, rafterColor, transparent, rafter);

        if (rafter.WithDoubleRoof) {
          DrawDoubleRafter(doubleRoofPoly, rafterColor, transparent, rafter);
        }
        indexCounter = 0;
        f1Helper = 0;

        // Second pass with the same index mapping: only inner-chalk purlins, drawn after the
        // rafter.
        foreach (Poly2 poly2 in purlinPolys)
        {
          if (creaseInd == 0 && indexCounter == 0)
          {
            if (sec.InferiorPurlin.BurrType == ePurlinBurrType.InnerChalk)
            {
              DrawInferiorPurlin(poly2, transparent, poly2.Points[0].Tag as TemplatePurlin);
              mDrawCreaseId(poly2, transparent);
            }
            indexCounter += 1;
          }
          else
          {
            if (rafter.Purlins[f1Helper].BurrType == ePurlinBurrType.InnerChalk)
            {
              DrawCentrePurlin(poly2, transparent, poly2.Points[0].Tag as TemplatePurlin);
              mDrawCreaseId(poly2, transparent);
            }
            f1Helper += 1;
            indexCounter += 1;
          }
        }

        DrawBattens(battensPolys, transparent, ((Battens)rafter.Battens));
        DrawHallPurlins(hallPrim, hallSecond, transparent);
      }
      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Overridable hook; closes the outline and draws it at edge priority.
    /// </summary>
    protected virtual void DrawRafter(Poly2 rafterPoly, Color rafterColor,
      bool transparent, Crease rafter)
    {
      rafterPoly.Closed = true;
      mDrawObject(rafterPoly, rafterColor, transparent, EDGE_PRIO);
    }

    protected virtual void DrawDoubleRafter(Poly2 rafterPoly, Color rafterColor,
      bool transparent, Crease rafter)
    {
      rafterPoly.Closed = true;
      mDrawObject(rafterPoly, rafterColor, transparent, EDGE_PRIO);
    }

    protected virtual void DrawCentrePurlin(Poly2 purlinPoly, bool transparent, 
      TemplatePurlin purlin)
    {
      purlinPoly.Closed = true;
      mDrawObject(purlinPoly, Color.Orange, transparent, PURLIN_PRIO);
    }

    /// <summary>
    /// Skips an outline whose area is below 0.00001, such as an inferior purlin of zero size.
    /// </summary>
    protected virtual void DrawInferiorPurlin(Poly2 purlinPoly, bool transparent,
      TemplatePurlin purlin)
    {
      purlinPoly.Closed = true;
      if (Util.Abs(purlinPoly.Area) < 0.00001)
        return;
      mDrawObject(purlinPoly, Color.Orange, transparent, PURLIN_PRIO);
    }

    /// <summary>
    /// Skips empty polygons and stores the battens object on the first point's Tag before drawing.
    /// </summary>
    protected virtual void DrawBattens(Poly2List battensPolys, bool transparent,
      Battens battens)
    {
      foreach (Poly2 battenPoly in battensPolys)
      {
        if (battenPoly.Points.Count > 0)
        {
          battenPoly.Points[0].Tag = battens;
          battenPoly.Closed = true;
          mDrawObject(battenPoly, Color.Orange, transparent, PURLIN_PRIO);
        }
      }
    }

    /// <summary>
    /// Draws the hall purlins, their axes and the distances between the axes.
    /// </summary>
    protected virtual void DrawHallPurlins(Poly2List polys, Poly2List axisList, bool transparent)
    {
      // Each hall purlin is closed and drawn with its diagonal mark.
      foreach (Poly2 poly in polys)
      {
        poly.Closed = true;
        mDrawObject(poly, Color.Orange, transparent, PURLIN_PRIO);
        mDrawCreaseId(poly, transparent);
      }

      // drawing hall polys and axis
      foreach (Poly2 poly in axisList)
      {
        // An axis is drawn only when its polygon Tag holds true; the Tag must hold a bool for the
        // cast to succeed.
        if ((bool)((Poly2)poly).Tag) {
          mDrawPolyLine(poly, System.Drawing.Color.Black, 0.5f, transparent);
        }
      }
      // Measures the gap between point 1 of each pair of neighbouring axes, ordered by x and
      // skipped at 0.005 or less; for example, axes at x 3.0 and 1.2 give a measure from 1.2 to
      // 3.0.
      for (int i = 0; i < axisList.Count - 1; i++)
      {
        int i2 = i + 1;
        Poly2 axis1 = (Poly2)axisList[i];
        Poly2 axis2 = (Poly2)axisList[i2];
        Vector2 p1 = axis1.Points[1];
        Vector2 p2 = axis2.Points[1];
        if (p1.x > p2.x)
        {
          Vector2 tmp = p1; p1 = p2; p2 = tmp;
        }
        if (p1.GetDistanceTo(p2) > 0.005)
        {
          Line2 l1 = new Line2(p1, p2);
          PreviewGeometry.DrawMeasureLength(vPreView, l1, 0.0, false, null);
        }
      }
    }

    /// <summary>
    /// Draws eaves caps.
    /// </summary>
    private void mDrawEavesCap(Section sec, bool transparent)
    {
      // The section's eaves cap crease must be an EavesCap. It is drawn light yellow with its
      // battens, and only when CreateEavesCap is set.
      EavesCap rafter = sec.EavesCapCrease as EavesCap;
      if (!rafter.CreateEavesCap)
        return;

      Poly2 eavesCapPoly = new Poly2();
      Poly2List battensPolys = new Poly2List();

      rafter.CreateRafterView(sec.MirrorPosition, sec.Mirroring, eavesCapPoly, 0.0, null);
      rafter.Battens.Create(sec.MirrorPosition, sec.Mirroring, battensPolys);

      DrawRafter(eavesCapPoly, Color.LightYellow, transparent, rafter);
      DrawBattens(battensPolys, transparent, rafter.Battens);
    }

    /// <summary>
    /// Draws ceilings.
    /// </summary>
    private void mDrawCeiling(double ceilingWidth, double vpoff, bool transparent)
    {
      // Skips a width below 0.00001. The band lies just under the ground line; for example, width
      // 8 and offset 0.2 give corners (0,-0.2), (0,0), (8,0), (8,-0.2).
      if (Util.Abs(ceilingWidth) < 0.00001)
        return;

      Poly2 ceiling = new Poly2();
      ceiling.Points.Add(new Vector2(0.0, 0.0 - vpoff));
      ceiling.Points.Add(new Vector2(0.0, 0.0));
      ceiling.Points.Add(new Vector2(ceilingWidth, 0.0));
      ceiling.Points.Add(new Vector2(ceilingWidth, 0.0 - vpoff));
      ceiling.Closed = true;

      DrawCeiling(ceiling, transparent, new Vector2(ceilingWidth, vpoff));
    }

    protected virtual void DrawCeiling(Poly2 ceilingPoly, bool transparent, Vector2 size)
    {
      ceilingPoly.Closed = true;
      mDrawObject(ceilingPoly, Color.LightGray, transparent, SURFACE_PRIO);
    }

    /// <summary>
    /// Draws the walls.
    /// </summary>
    private void mDrawWallprofile(Section sec, bool transparent)
    {
      if (sec == null as Section)
        return;

      // A lone section with one verge crease also gets the cornice.
      if (sec.RoofCreases.Count == 1 &&
        (sec.RoofCreases[0] as Crease).IsVerge)
        DrawCornice(sec);

      double wallWidth = sec.JampSillProps.JambWallDistance;
      double wallHeight = sec.InferiorPurlin.SuppHeight + 0.0;
      // The wall is drawn only when the inferior purlin support height exceeds 0.0001.
      if (wallHeight > 0.0001)
      {
        ePurlinLocationType insPurlinType = sec.InferiorPurlin.LocationType;
        double rAngleX1 = sec.InferiorPurlin.AngleX;
        double rEdgeDist = sec.InferiorPurlin.GroundDist;

        Poly2 wallPoly = new Poly2();

        if (insPurlinType == ePurlinLocationType.VerticalToGround)
        {
          wallPoly.Points.Add(new Vector2(0.0, 0.0));
          wallPoly.Points.Add(new Vector2(0.0, wallHeight));
          wallPoly.Points.Add(new Vector2(wallWidth, wallHeight));
          wallPoly.Points.Add(new Vector2(wallWidth, 0.0));
        }
        else if (insPurlinType == ePurlinLocationType.CrossToSurface)
        {
          double RafterGangNaToAngle = rAngleX1;
          
          // AngleX is used in radians by Cos and Sin, so the round trip through degrees only
          // subtracts π/2 to give the perpendicular direction.
          double PrallNnebenzeile = Util.DegreesToRadians(Util.RadiansToDegrees(rAngleX1) - 90);

          Line2 l1_1 = new Line2(0.0, 0.0, 0.0, 100.0);
          Line2 l1_2 = new Line2(wallWidth, 0.0, wallWidth, 100.0);
          Line2 l2 = new Line2(0.0, 0.0, 100.0, 0.0);
          Line2 l3_1 = new Line2(rEdgeDist, wallHeight,
            rEdgeDist + 100.0 * Util.Cos(RafterGangNaToAngle),
            wallHeight + 100.0 * Util.Sin(RafterGangNaToAngle));
          Line2 l3_2 = new Line2(rEdgeDist, wallHeight,
            rEdgeDist + 100.0 * Util.Cos(PrallNnebenzeile), 
            wallHeight + 100.0 * Util.Sin(PrallNnebenzeile));

          // Outline: start at (GroundDist, height), go along the perpendicular to the right wall,
          // down to the ground, across to x 0 and up to the line running at AngleX. ip1 is reused,
          // so each point is copied before the next intersection.
          Vector2 ip1 = new Vector2();
          Vector2List pl1 = new Vector2List();
          pl1.Add(new Vector2(rEdgeDist, wallHeight));
          l3_2.IntersectLine(l1_2, ip1);
          pl1.Add(new Vector2(ip1));
          l1_2.IntersectLine(l2, ip1);
          pl1.Add(new Vector2(ip1));
          l1_1.IntersectLine(l2, ip1);
          pl1.Add(new Vector2(ip1));
          l1_1.IntersectLine(l3_1, ip1);
          pl1.Add(new Vector2(ip1));

          for (int i = 0; i < 5; ++i)
            wallPoly.Points.Add(new Vector2(pl1[i].x, pl1[i].y));
        }

        PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, wallPoly);
        if (vDormerProfile)
          transparent = true;
        wallPoly.Closed = false;
        DrawWall(wallPoly, transparent, wallWidth);
      }

      // Outside a dormer, a strip 0.3 high is drawn under the ceiling band: with offset 0.2 it
      // spans y -0.5 to -0.2.
      if (!vDormerProfile)
      {
        wallHeight = 0.3;
        Poly2 wallPoly3 = new Poly2();
        wallPoly3.Points.Add(new Vector2(0.0, 0.0));
        wallPoly3.Points.Add(new Vector2(0.0, wallHeight ));
        wallPoly3.Points.Add(new Vector2(wallWidth, wallHeight ));
        wallPoly3.Points.Add(new Vector2(wallWidth, 0.0));
        wallPoly3.Closed = false;
        PreviewGeometry.MirroringHor(sec.Mirroring, sec.MirrorPosition, wallPoly3);
        wallPoly3.Translate(0.0, -vWallOffset - wallHeight);
        DrawWall(wallPoly3, transparent, wallWidth);
      }
    }

    protected virtual void DrawWall(Poly2 wallPoly, bool transparent, double size)
    {
      mDrawObject(wallPoly, Color.LightGray, transparent, SURFACE_PRIO);
    }

    /// <summary>
    /// Draws the whole roof-profile.
    /// </summary>
    private void mDrawRoofSection(Section sec, bool measuerUsingTransparency, bool calcTransparency)
    {
      // Draws one section. The unmirrored pass draws verge tie pieces and ridge straps for both
      // sides, and the mirrored pass draws the opposite side's burr-dependent ridge purlin, strap
      // cut-out and tie pieces.
      if (sec == null)
        return;

      if (!sec.Mirroring) {
        mDrawVergeTiePieces(sec);
        if (sec.OppoSection != null)
          mDrawVergeTiePieces(sec.OppoSection);
      }

      if (!sec.Mirroring)
        mDrawRidgeStraps(sec);

      if (vSetStandards)
        mDrawRidgePurlin(sec, Color.Orange, measuerUsingTransparency);
      if (sec.RidgePurlin.BurrType == ePurlinBurrType.RightBurr & calcTransparency
        & !sec.Mirroring && sec.OppoSection != null)
        mDrawRidgePurlin(sec, Color.Orange, measuerUsingTransparency);

      int creaseIndex = -1;
      if (!sec.Mirroring)
        creaseIndex = m_leftHighlightCreaseIndex;
      else
        creaseIndex = m_rightHighlightCreaseIndex;
      
      // Non-highlighted creases are drawn transparent without an arrow; the highlighted one is
      // drawn after them, with its arrow.
      for (int index = 0; index < sec.RoofCreases.Count; index++)
      {
        if (index != creaseIndex)
          mDrawRafter(sec, index, vCreaseColor, true, false);
      }
      if (creaseIndex != -1)
      {
        if (!measuerUsingTransparency)
          mDrawRafter(sec, creaseIndex, vCreaseColor, measuerUsingTransparency, true);
        else
          mDrawRafter(sec, creaseIndex, vCreaseColor, measuerUsingTransparency, true);
      }
      mDrawProjectionEdges(sec, measuerUsingTransparency);

      if (sec.Mirroring && sec.OppoSection != null && sec.OppoSection.RidgePurlin.BurrType == ePurlinBurrType.LeftBurr & calcTransparency)
        mDrawRidgePurlin(sec.OppoSection, Color.Orange, measuerUsingTransparency);

      if (calcTransparency && !sec.Mirroring) 
        mDrawRidgeStrapPoly(sec, measuerUsingTransparency);
      
      if (sec.Mirroring && sec.OppoSection != null)
        mDrawRidgeStrapPoly(sec.OppoSection, measuerUsingTransparency);
      
      mDrawTiePieces(sec, measuerUsingTransparency);
      if (sec.Mirroring && sec.OppoSection != null)
        mDrawTiePieces(sec.OppoSection, measuerUsingTransparency);

      mDrawEavesCap(sec, measuerUsingTransparency);
      mDrawWallprofile(sec, measuerUsingTransparency);
    }

    /// <summary>
    /// Draw a pair of roof-sections according to the sections data.
    /// </summary>
    protected void DrawSectionPair()
    {
      // Needs a left section. A dormer is shifted by DormerOffsetX instead of drawing the ceiling,
      // and the measures use the left section's draw offset.
      if (vDormerProfile)
        vSectionLeft.DrawOffset = this.DormerOffsetX;
      else
        mDrawCeiling(vSectionLeft.CeilingWidth, vWallOffset, false);
      mDrawRoofSection(vSectionLeft, false, true);
      mDrawRoofSection(vSectionRight, false, true);
      CreateConstMeasure(vSectionLeft.DrawOffset);
    }

    /// <summary>
    /// True when both sections have the same number of creases with layer heights and pitches equal
    /// within 0.0001.
    /// </summary>
    private bool mTheSame(Section sec, Section oppSec) {
      if (sec.RoofCreases.Count != oppSec.RoofCreases.Count)
        return false;

      for (int i = 0; i < sec.RoofCreases.Count; i++) {
        Crease left = sec.RoofCreases[i] as Crease;
        Crease right = oppSec.RoofCreases[i] as Crease;
        if (Util.Abs(left.LayerHeight - right.LayerHeight) > 0.0001)
          return false;
        if (Util.Abs(left.Pitch - right.Pitch) > 0.0001)
          return false;
      }
      return true;
    }

    /// <summary>
    /// Rebuilds the section from the matching section of the roof and reports whether it differs
    /// from sec. It returns false when standards are set, when no match is found, or when an error
    /// occurs.
    /// </summary>
    private bool mDemandForNewOpenCalc(Section sec) {
      try {
        if (vSetStandards)
          return false;
        FenviVan.MelvaTix.Elements.Roof.BaseRoofSection baseSectOrigin =
          vRoof.FindRoofSection(sec.BaseObjectReference, true);

        if (baseSectOrigin == null)
          return false;
        Section newSection = new Section((baseSectOrigin.SectionProperties.Data as RoofSection).
          ReferenceEdge, false);
        baseSectOrigin.CreateAndFillSectionData(ref newSection);

        if (mTheSame(sec, newSection))
          return false;
        else
          return true;
      }
      catch (Exception e1) {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
        return false;
      }
    }

    /// <summary>
    /// Returns the largest positive distance from the reference edge of the roof section matching
    /// the left section to any surface point of the crease with the same index; for example, points
    /// at 0, 3.2 and 5.1 give 5.1. It returns 4.5 when nothing is found.
    /// </summary>
    private double mCalcLength(Crease c1) {
      double secwidth = 4.5;
      double maxdist = -1.0;
        
      if (vRoof == null)
        return secwidth;

      try {        
        FenviVan.MelvaTix.Elements.Roof.BaseRoofSection baseSectOrigin =
          vRoof.FindRoofSection(vSectionLeft.BaseObjectReference, true);

        if (baseSectOrigin == null)
          return secwidth;

        BaseObjectCollList baseCreases = baseSectOrigin.FindChildren(
          typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease), false);

        if (baseCreases.Count < 1)
          return secwidth;
        if (c1.CreaseIndex >= baseCreases.Count)
          return secwidth;

        BaseRoofCrease creaseOrigin = baseCreases[c1.CreaseIndex] as BaseRoofCrease;

        BaseObjectCollList baseSurfaces = creaseOrigin.FindChildren(
          typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface), false);

        // Side effect: the crease takes over the crease reference of the matching roof crease.
        c1.CreaseReference = (creaseOrigin.CreaseProperties.Data as RoofCrease).CreaseReference;

        Vector2 p3 = new Vector2();
        Line2 l1 = new Line2((baseSectOrigin.SectionProperties.Data as RoofSection).
          ReferenceEdge);

        foreach (CyCore.IBaseObject bo in baseSurfaces)
        {
          BaseRoofSurface bs = bo as BaseRoofSurface;
          Poly3 p31 = bs.RoofSurface as Poly3;

          foreach (Vector3 v1 in p31.Points)
          {

            CyRoofEdge ce1 = v1 as CyRoofEdge;

            p3.x = ce1.x;
            p3.y = ce1.y;

            double dist = l1.GetDistanceTo(p3);
            // Points on the reference edge are skipped because only distances above 0 count.
            if (dist > 0.0 && dist > maxdist)
              maxdist = dist;
          }
        }

        if (maxdist > 0.0)
          secwidth = maxdist;

        return secwidth;
      }
      catch (Exception e1) {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
        return secwidth;
      }
    }

    /// <summary>
    /// Creates and calculates the profile of the parent roof of a dormer.
    /// </summary>
    protected ProfileDrawManager CreateParentRoofSection()
    {
      // Returns null outside a dormer. Otherwise it clones the parent section and its opposite,
      // links the clones, and calculates them in a new manager.
      if (!vDormerProfile || vSectionParent == null)
        return null;
      Section p1 = vSectionParent.Clone() as Section;
      Section p2 = null;
      if (p1.OppoSection != null)
      {
        p2 = p1.OppoSection.Clone() as Section;
        p1.OppoSection = p2;
        p2.OppoSection = p1;
      }
      
      ProfileDrawManager pm = new ProfileDrawManager(p1, p2, vRoof);
      pm.CalcProfiles();
      return pm;
    }

    /// <summary>
    /// Draws the parent roof's left section transparent, with a ceiling as wide as that section.
    /// </summary>
    protected void CreateBackSectionForDormer(ProfileDrawManager parentRoof)
    {
      if (parentRoof == null)
        return;

      mDrawCeiling(parentRoof.vSectionLeft.SectionWidth,
      vWallOffset, true);
      mDrawRoofSection(parentRoof.vSectionLeft, true, true);
    }

    /// <summary>
    /// The parent roof is calculated first so that CalcProfiles can join a dormer cheek to it, and
    /// it is drawn before the section pair.
    /// </summary>
    public virtual void CreateSectionPair(int LeftHighlightCreaseIndex,
      int RightHighlightCreaseIndex)
    {
      try
      {
        PreView.ClearObjectList();

        m_leftHighlightCreaseIndex = LeftHighlightCreaseIndex;
        m_rightHighlightCreaseIndex = RightHighlightCreaseIndex;

        ProfileDrawManager parentRoof = this.CreateParentRoofSection();
        this.CalcProfiles(parentRoof);

        CreateBackSectionForDormer(parentRoof);
        DrawSectionPair();
      }
      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Calculates the roof-section data and the roof-creases.
    /// </summary>    
    public bool CalcProfiles()
    {
      try
      {
        vCanCalcProfiles = true;

        if (vSectionLeft == null && vSectionRight == null)
          return false;
        
        // Both sides: creases are calculated, then the last creases are intersected to find the
        // ridge point.
        if (vSectionLeft != null && vSectionRight != null) {
          (vSectionLeft as RoofSection).SetParents();
          (vSectionLeft as RoofSection).CalcCreases();

          (vSectionRight as RoofSection).SetParents();
          (vSectionRight as RoofSection).CalcCreases();

          double ceilingWidth = vSectionLeft.CeilingWidth;

          Crease creaseLeft = vSectionLeft.LastCrease;
          Crease creaseRight = vSectionRight.LastCrease;

          // Two verges have no common ridge, so the calculation stops with false.
          if (creaseLeft.IsVerge && creaseRight.IsVerge)
            return false;

          Line2 ml1, ml2;
          Vector2 breakCrPoint;

          double SectionLeftWidth = 0.0;

          // Example: ceiling width 10, both layer heights 3, both pitches 45°, no verges. ml1 runs
          // from (0,3) and ml2 from (10,3), so they meet at (5,8).
          double lHelper = 0.0;
          if (creaseLeft.IsVerge)
            lHelper = creaseLeft.LayerDistance;

          ml1 = new Line2();
          ml1.p1.y = creaseLeft.LayerHeight;
          ml1.p1.x = lHelper;
          ml1.p2.x = ml1.p1.x + 100.0 * Util.Cos(creaseLeft.Pitch);
          ml1.p2.y = ml1.p1.y + 100.0 * Util.Sin(creaseLeft.Pitch);
          // A verge line starts at its layer distance and is moved by a parallel offset of minus
          // the overhang.
          if (creaseLeft.IsVerge)
            ml1.CreateParallel(-creaseLeft.Overhang, ml1);

          double lh2Helper = ceilingWidth;
          if (creaseRight.IsVerge)
            lh2Helper -= creaseRight.LayerDistance;

          ml2 = new Line2();
          ml2.p1.y = creaseRight.LayerHeight;
          ml2.p1.x = lh2Helper;
          ml2.p2.x = ml2.p1.x - 100.0 * Util.Cos(creaseRight.Pitch);
          ml2.p2.y = ml2.p1.y + 100.0 * Util.Sin(creaseRight.Pitch);
          if (creaseRight.IsVerge)
            ml2.CreateParallel(-creaseRight.Overhang, ml2);

          breakCrPoint = new Vector2();
          ml1.IntersectLine(ml2, breakCrPoint);

          bool breakCrFound = false;
          SectionLeftWidth = breakCrPoint.x;

          // Use the break point only while it lies below the ridge.
          if (SectionLeftWidth > creaseLeft.LayerDistance &&
            SectionLeftWidth < ceilingWidth - creaseRight.LayerDistance &&
            (creaseLeft.ParentSection as Section).AutoSectionWidth) {
            breakCrFound = true;
          }

          if (breakCrFound) {
            if ((creaseLeft.ParentSection as Section).AutoSectionWidth)
            {
              creaseLeft.SectionWidth = breakCrPoint.x - creaseLeft.LayerDistance;
              creaseRight.SectionWidth = ceilingWidth - breakCrPoint.x - creaseRight.LayerDistance;
              
              creaseLeft.ComputeHeight();
              creaseRight.ComputeHeight();             
            }
            else
            {
              if (Util.Abs(creaseLeft.SectionWidth) < 0.00001 && !creaseLeft.IsVerge)
                creaseLeft.SectionWidth = 4;
              if (Util.Abs(creaseLeft.SectionWidth) < 0.00001 && !creaseLeft.IsVerge)
                creaseLeft.SectionWidth = 4;
            }
          }
          // Verge creases have no section width of their own.
          if (creaseLeft.IsVerge)
            creaseLeft.SectionWidth = 0;
          if (creaseRight.IsVerge)
            creaseRight.SectionWidth = 0;

          (vSectionLeft as Section).ComputeRidgePurlin(false);
          (vSectionLeft as Section).RidgeStraps.Compute();

          (vSectionRight as Section).ComputeRidgePurlin(false);
          creaseLeft.Battens.Compute();
          creaseRight.Battens.Compute();
          // The eaves height is taken at the crease's layer height.
          creaseLeft.EavesHeight = creaseLeft.GetEavesHeight(creaseLeft.LayerHeight);
          creaseRight.EavesHeight = creaseRight.GetEavesHeight(creaseRight.LayerHeight);

          (vSectionLeft as Section).EavesCapCrease.Compute();
          (vSectionRight as Section).EavesCapCrease.Compute();

          (vSectionLeft as Section).CalcHallPurlins();
          (vSectionRight as Section).CalcHallPurlins();
        }
        else
        { // Only one Section
          Section sec;
          if (vSectionLeft != null)
            sec = vSectionLeft;
          else if (vSectionRight != null)
            sec = vSectionRight;
          else
            return false;

          Crease cr = sec.LastCrease;
          (sec as RoofSection).SetParents();
          (sec as RoofSection).CalcCreases();

          // The single-section path records whether the roof's stored section differs from this
          // one.
          vCanCalcProfiles = mDemandForNewOpenCalc(sec);
          
          if (sec.AutoSectionWidth && this.vGetHipProfileWidthFromSurface)
            cr.SectionWidth = mCalcLength(cr);

          // A verge only gets width 0 and its eaves height, and returns before purlins, battens
          // and the standards step.
          if (cr.IsVerge)
          {// Section width is set in crease dialog
            cr.SectionWidth = 0;
            (cr as Crease).EavesHeight = cr.GetEavesHeight();
            return true;
          }

          (cr as Crease).EavesHeight = cr.GetEavesHeight();
          // The eaves height is computed both before and after the purlins and battens.
          cr.ComputeCentrePurlins();
          if (cr.Battens != null) cr.Battens.Compute();
          (cr as Crease).EavesHeight = cr.GetEavesHeight();
          sec.CalcHallPurlins();
        }
        // With standards, the left ridge purlin is recomputed with the flag true, followed by its
        // straps.
        if (vSetStandards && vSectionLeft != null)
        {
          (vSectionLeft as Section).ComputeRidgePurlin(true);
          (vSectionLeft as Section).RidgeStraps.Compute();
        }
        return true;
      }

      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
        return false;
      }

    }

    /// <summary>
    /// Calculates the roof-section data and the roof-creases.
    /// </summary>    
    public bool CalcProfiles(ProfileDrawManager parentRoof)
    {
      // When a dormer's first left crease is a cheek, its rafter line is shifted by DormerOffsetX
      // into parent coordinates and intersected with the parent's left section. JointedCrease is
      // cleared first, so it stays empty when nothing is hit.
      try
      {
        bool ret = this.CalcProfiles();

        if (ret && parentRoof != null)
        {
          Crease cr = (vSectionLeft as Section).RoofCreases[0] as Crease;
          if (cr.Typ == eCreaseTyp.Cheek)
          {
            cr.JointedCrease = null;
            Vector2 breakCrPoint = new Vector2();
            Line2 l1 = cr.GetRafterLine();
            l1.p1.x += DormerOffsetX;
            l1.p2.x += DormerOffsetX;
            Crease jm = parentRoof.vSectionLeft.GetIntersectionPoint(l1,breakCrPoint);
            if (jm != null)
            {
              // For example, hit x 6.0, layer distance 0.5 and offset 4.0 give width 1.5; results
              // below 0.1 are raised to 0.1.
              cr.SectionWidth = cr.FixWidth = Util.Max(0.1, breakCrPoint.x - cr.LayerDistance - DormerOffsetX);
              cr.JointedCrease = jm;
              (vSectionLeft as Section).CalcCreases();
              cr.Battens.Compute();
            }
          }
        }
        return ret;
      }
      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
        return false;
      }
    }

    /// <summary>
    /// Initializes the section-pair data of section no "0" and section no "1"
    /// </summary>
    public static bool InitSectionPairData(BaseRoofSection baseSection1,
      ref Section outLeft, ref Section outRight, ref bool profileChanged)
    {
      // Fills the left section from baseSection1 (unmirrored) and the right from its opposite
      // (mirrored). Outside a dormer, the sections are swapped when the opposite comes first in
      // the roof, and profileChanged is set; it is never reset to false here.
      try
      {
        BaseDorm baseDormer = null;
        BaseRoof baseRoofShape = null;
        outLeft = outRight = null;

        BaseRoofSection baseSection2 = baseSection1.OpposideSection;

        baseDormer = baseSection1.FindParent(typeof(BaseDorm)) as BaseDorm;
        if (baseDormer == null)
        {
          baseRoofShape = baseSection1.ParentRoofShape;
          if (baseRoofShape == null)
            return false;
        }

        if (baseSection1 != null)
        {
          baseSection1.CreateAndFillSectionData(ref outLeft);
          outLeft.Mirroring = false;
        }

        if (baseSection2 != null)
        {
          baseSection2.CreateAndFillSectionData(ref outRight);
          outRight.Mirroring = true;
        }

        // Opposites are linked only for roof sections with both sides.
        if (baseDormer == null && baseRoofShape != null && outLeft != null && outRight != null)
        {
          int leftSectionIndex = baseRoofShape.FindRoofSectionIndex(baseSection1);
          int rightSectionIndex = baseRoofShape.FindRoofSectionIndex(baseSection2);
          if (rightSectionIndex < leftSectionIndex)
          {
            Section sec = outLeft;
            outLeft = outRight;
            outRight = sec;
            profileChanged = true;
          }
          outLeft.OppoSection = outRight;
          outRight.OppoSection = outLeft;
        }
        return true;
      }
      catch (Exception e1)
      {
        Logging.Log(null, e1.StackTrace, LoggingType.Error);
        return false;
      }
    }

    /// <summary>
    /// Any type other than Right returns the left section.
    /// </summary>
    public Section GetSection(eSectionType secType)
    {
      switch (secType)
      {
        case eSectionType.Left:
          return vSectionLeft;
        case eSectionType.Right:
          return vSectionRight;
        default:
          return vSectionLeft;
      }
    }

    /// <summary>
    /// Distance from the start of the parent's reference edge to its perpendicular foot on the
    /// dormer's reference edge; for example, parallel edges 3.0 apart give 3.0. It is 0 without a
    /// parent.
    /// </summary>
    public double DormerOffsetX
    {
      get
      {
        if (this.vSectionParent == null)
          return 0.0;

        Line3 l1 = (this.vSectionLeft as RoofSection).ReferenceEdge;
        Line3 l2 = (this.vSectionParent as RoofSection).ReferenceEdge;
        return l1.PerpendicularPoint(l2.p1).GetDistanceTo(l2.p1);
      }
    }

    /// <summary>
    /// Needs a left section.
    /// </summary>
    public double SectionLeftWidth
    {
      get
      {
        return this.vSectionLeft.SectionWidth;
      }
    }
  }
}
