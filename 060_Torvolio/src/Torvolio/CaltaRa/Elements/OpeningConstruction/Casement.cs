/*
 * Models an abstract casement inside a Construction. It spans the raster cells between a
 * left-bottom and a right-top RasterNode and carries a flags word, an opening type, a hinge side,
 * an overlap, an optional filling and a list of fittings. Subclasses supply ComputeShape and a
 * type name. ComputeGeometry then inflates the resulting contour by the overlap, derives the inner
 * contour, lays out the filling and any frame extensions on it, and repositions fittings for the
 * hinge side. The copy constructor, CopyValuesFrom and the serialization pair all handle the same
 * field set, and CreateTypeSymbol turns type and hinge into 2D elevation lines clipped to the
 * opening.
 */
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
  [Serializable]
  public abstract class Casement : FrameBase, ICopyable<Casement>
  {
    protected string name;
    /// <summary>
    /// Bit set read and written by the CreateFrame, OpensFirst, OpensOutside and IsDoor properties.
    /// </summary>
    protected CasementFlags flags;
    protected CasementType type;
    protected HingePlacement hinge;
    /// <summary>
    /// Distance the contour is inflated by in ComputeGeometry; values near zero skip the inflate
    /// entirely.
    /// </summary>
    protected double overlap;
    /// <summary>
    /// Readonly, so CopyValuesFrom updates this node in place instead of replacing it; the same
    /// holds for nodeRightTop.
    /// </summary>
    protected readonly RasterNode nodeLeftBottom;
    protected readonly RasterNode nodeRightTop;
    /// <summary>
    /// Optional and null by default; only set through the NodeLeftOutside setter, copying or
    /// deserialization, and the same holds for nodeRightOutside.
    /// </summary>
    protected RasterNode nodeLeftOutside;
    protected RasterNode nodeRightOutside;
    protected Filling filling;
    /// <summary>
    /// Readonly; the deserialization constructor falls back to an empty list, so the list is
    /// non-null after every constructor shown here.
    /// </summary>
    protected readonly BaseList<FittingBase> fittings;
    private const double MinEdgeLength = 0.01;
    private const double FixedSymbolSize = 0.06;
    private const double ArrowLength = 0.24;
    private const double ArrowHeadLength = 0.06;

    public abstract string GetTypeName();

    protected internal abstract void ComputeShape();

    /// <summary>
    /// Starts on the raster's first cell, nodes (0,0) to (1,1), which makes SingleCellCasement
    /// true.
    /// </summary>
    public Casement(Construction parentConstruction)
      : this(parentConstruction, null, null)
    {
    }

    /// <summary>
    /// Given nodes are passed to new RasterNode instances rather than stored; a null node falls
    /// back to (0,0) or (1,1) on the parent raster. Defaults are the CreateFrame flag alone,
    /// TurnTilt, a left hinge, zero overlap, a solid filling owned by this casement and no
    /// fittings.
    /// </summary>
    public Casement(Construction parentConstruction, RasterNode leftBottom, RasterNode rightTop)
      : base(parentConstruction, parentConstruction.DefaultCasementProfile)
    {
      this.name = "";
      this.flags = CasementFlags.CreateFrame;
      this.type = CasementType.TurnTilt;
      this.hinge = HingePlacement.Left;
      this.overlap = 0.0;
      if (leftBottom != null)
        this.nodeLeftBottom = new RasterNode(leftBottom);
      else
        this.nodeLeftBottom = new RasterNode(parentConstruction.Raster, 0, 0);
      if (rightTop != null)
        this.nodeRightTop = new RasterNode(rightTop);
      else
        this.nodeRightTop = new RasterNode(parentConstruction.Raster, 1, 1);
      this.nodeLeftOutside = null;
      this.nodeRightOutside = null;
      this.filling = (Filling) new FillingSolid(this);
      this.fittings = new BaseList<FittingBase>();
    }

    /// <summary>
    /// Builds new RasterNode instances for every non-null node, takes the filling from Clone and
    /// the fittings from Copy; unlike CopyValuesFrom it does not call ReconstructReferences
    /// afterwards.
    /// </summary>
    public Casement(Casement source)
      : base((FrameBase) source)
    {
      if (source == null)
        throw new BaseArgumentNullException(nameof (source));
      this.name = source.name;
      this.flags = source.flags;
      this.type = source.type;
      this.hinge = source.hinge;
      this.overlap = source.overlap;
      this.nodeLeftBottom = new RasterNode(source.nodeLeftBottom);
      this.nodeRightTop = new RasterNode(source.nodeRightTop);
      if (source.nodeLeftOutside != null)
        this.nodeLeftOutside = new RasterNode(source.nodeLeftOutside);
      else
        this.nodeLeftOutside = (RasterNode) null;
      if (source.nodeRightOutside != null)
        this.nodeRightOutside = new RasterNode(source.nodeRightOutside);
      else
        this.nodeRightOutside = (RasterNode) null;
      if (source.filling != null)
        this.filling = (Filling) source.filling.Clone();
      else
        this.filling = (Filling) null;
      this.fittings = (BaseList<FittingBase>) source.fittings.Copy();
    }

    /// <summary>
    /// Reads every field under the same key GetObjectData writes, so renaming a field or key on one
    /// side breaks files written by the other.
    /// </summary>
    protected Casement(SerializationInfo b, StreamingContext c)
      : base(b, c)
    {
      this.name = b.GetString(nameof (name));
      this.flags = (CasementFlags) b.GetValue(nameof (flags), typeof (CasementFlags));
      this.type = (CasementType) b.GetValue(nameof (type), typeof (CasementType));
      this.hinge = (HingePlacement) b.GetValue(nameof (hinge), typeof (HingePlacement));
      this.overlap = b.GetDouble(nameof (overlap));
      this.nodeLeftBottom = (RasterNode) b.GetValue(nameof (nodeLeftBottom), typeof (RasterNode));
      this.nodeRightTop = (RasterNode) b.GetValue(nameof (nodeRightTop), typeof (RasterNode));
      this.nodeLeftOutside = (RasterNode) b.GetValue(nameof (nodeLeftOutside), typeof (RasterNode));
      this.nodeRightOutside = (RasterNode) b.GetValue(nameof (nodeRightOutside), typeof (RasterNode));
      this.filling = (Filling) b.GetValue(nameof (filling), typeof (Filling));
      // Fittings are read only when the document loader reports at least version 0.6 or the
      // construction loader at least 0.2; a failed read is logged at debug level and swallowed,
      // and the fallback below leaves an empty list.
      this.fittings = (BaseList<FittingBase>) null;
      try
      {
        if (DocumentLoader.CheckFileVersion(c, 0, 6) || ConstructionLoader.CheckFileVersion(c, 0, 2))
          this.fittings = (BaseList<FittingBase>) b.GetValue(nameof (fittings), typeof (BaseList<FittingBase>));
      }
      catch (Exception ex)
      {
        Logging.Log((object) this, "Deserialization constructor", ex, LoggingType.Debug);
      }
      if (this.fittings != null)
        return;
      this.fittings = new BaseList<FittingBase>();
    }

    /// <summary>
    /// Delegates to the destination's virtual CopyValuesFrom so an override in the destination's
    /// subclass runs; copying onto itself does nothing.
    /// </summary>
    public void CopyValuesTo(Casement destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException(nameof (destination));
      if (destination == this)
        return;
      destination.CopyValuesFrom(this);
    }

    /// <summary>
    /// Copies in place: the readonly corner nodes, and any existing outside nodes, filling and
    /// fittings, are updated through their own CopyValuesFrom, and only missing targets are created
    /// from the source. A null outside node or filling in the source sets the matching field here
    /// to null.
    /// </summary>
    public virtual void CopyValuesFrom(Casement source)
    {
      if (source == null)
        throw new BaseArgumentNullException(nameof (source));
      if (source == this)
        return;
      base.CopyValuesFrom((FrameBase) source);
      this.name = source.name;
      this.flags = source.flags;
      this.type = source.type;
      this.hinge = source.hinge;
      this.overlap = source.overlap;
      this.nodeLeftBottom.CopyValuesFrom(source.nodeLeftBottom);
      this.nodeRightTop.CopyValuesFrom(source.nodeRightTop);
      if (source.nodeLeftOutside != null)
      {
        if (this.nodeLeftOutside != null)
          this.nodeLeftOutside.CopyValuesFrom(source.nodeLeftOutside);
        else
          this.nodeLeftOutside = new RasterNode(source.nodeLeftOutside);
      }
      else
        this.nodeLeftOutside = (RasterNode) null;
      if (source.nodeRightOutside != null)
      {
        if (this.nodeRightOutside != null)
          this.nodeRightOutside.CopyValuesFrom(source.nodeRightOutside);
        else
          this.nodeRightOutside = new RasterNode(source.nodeRightOutside);
      }
      else
        this.nodeRightOutside = (RasterNode) null;
      if (source.filling != null)
      {
        if (this.filling == null)
          this.filling = (Filling) source.filling.Clone();
        else
          this.filling.CopyValuesFrom(source.filling);
      }
      else
        this.filling = (Filling) null;
      this.fittings.CopyValuesFrom(source.fittings);
      // Runs last so the filling and each fitting, whether reused or newly cloned, are rebound to
      // this casement and its parent construction.
      this.ReconstructReferences(this.parent);
    }

    /// <summary>
    /// Each key written here must match one read by the deserialization constructor; fittings are
    /// always written.
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue(nameof (name), (object) this.name);
      info.AddValue(nameof (flags), (object) this.flags);
      info.AddValue(nameof (type), (object) this.type);
      info.AddValue(nameof (hinge), (object) this.hinge);
      info.AddValue(nameof (overlap), this.overlap);
      info.AddValue(nameof (nodeLeftBottom), (object) this.nodeLeftBottom);
      info.AddValue(nameof (nodeRightTop), (object) this.nodeRightTop);
      info.AddValue(nameof (nodeLeftOutside), (object) this.nodeLeftOutside);
      info.AddValue(nameof (nodeRightOutside), (object) this.nodeRightOutside);
      info.AddValue(nameof (filling), (object) this.filling);
      info.AddValue(nameof (fittings), (object) this.fittings);
    }

    public string Name
    {
      get
      {
        return this.name;
      }
      set
      {
        this.name = value;
      }
    }

    public bool CreateFrame
    {
      get
      {
        return FlagSet.AllFlagsSet((object) this.flags, (object) CasementFlags.CreateFrame);
      }
      set
      {
        // Round-trips through an int because FlagSet works on a ref int; bit value 1 is toggled
        // here while the getter tests CasementFlags.CreateFrame.
        int flags = (int) this.flags;
        if (value)
          FlagSet.SetFlag(ref flags, 1);
        else
          FlagSet.RemoveFlag(ref flags, 1);
        this.flags = (CasementFlags) flags;
      }
    }

    public bool OpensFirst
    {
      get
      {
        return FlagSet.AllFlagsSet((object) this.flags, (object) CasementFlags.OpensFirst);
      }
      set
      {
        // Bit value 2 is toggled here; the getter tests CasementFlags.OpensFirst.
        int flags = (int) this.flags;
        if (value)
          FlagSet.SetFlag(ref flags, 2);
        else
          FlagSet.RemoveFlag(ref flags, 2);
        this.flags = (CasementFlags) flags;
      }
    }

    public bool OpensOutside
    {
      get
      {
        return FlagSet.AllFlagsSet((object) this.flags, (object) CasementFlags.OpensOutside);
      }
      set
      {
        // Bit value 4 is toggled here; the getter tests CasementFlags.OpensOutside.
        int flags = (int) this.flags;
        if (value)
          FlagSet.SetFlag(ref flags, 4);
        else
          FlagSet.RemoveFlag(ref flags, 4);
        this.flags = (CasementFlags) flags;
      }
    }

    public bool IsDoor
    {
      get
      {
        return FlagSet.AllFlagsSet((object) this.flags, (object) CasementFlags.Door);
      }
      set
      {
        // Bit value 8 is toggled here; the getter tests CasementFlags.Door.
        int flags = (int) this.flags;
        if (value)
          FlagSet.SetFlag(ref flags, 8);
        else
          FlagSet.RemoveFlag(ref flags, 8);
        this.flags = (CasementFlags) flags;
      }
    }

    public CasementType Type
    {
      get
      {
        return this.type;
      }
      set
      {
        this.type = value;
      }
    }

    public HingePlacement Hinge
    {
      get
      {
        return this.hinge;
      }
      set
      {
        this.hinge = value;
      }
    }

    public double Overlap
    {
      get
      {
        return this.overlap;
      }
      set
      {
        this.overlap = value;
      }
    }

    public RasterNode NodeLeftBottom
    {
      get
      {
        return this.nodeLeftBottom;
      }
    }

    public RasterNode NodeRightTop
    {
      get
      {
        return this.nodeRightTop;
      }
    }

    /// <summary>
    /// The setter stores the given instance directly, whereas the copy paths build new nodes.
    /// </summary>
    public RasterNode NodeLeftOutside
    {
      get
      {
        return this.nodeLeftOutside;
      }
      set
      {
        this.nodeLeftOutside = value;
      }
    }

    public RasterNode NodeRightOutside
    {
      get
      {
        return this.nodeRightOutside;
      }
      set
      {
        this.nodeRightOutside = value;
      }
    }

    /// <summary>
    /// True only when the casement spans exactly one raster cell in each direction, for example
    /// nodes (2,0) to (3,1); the differences are signed, so swapped nodes give false.
    /// </summary>
    public bool SingleCellCasement
    {
      get
      {
        if (this.nodeRightTop.NodeX - this.nodeLeftBottom.NodeX == 1)
          return this.nodeRightTop.NodeY - this.nodeLeftBottom.NodeY == 1;
        return false;
      }
    }

    public Filling Filling
    {
      get
      {
        return this.filling;
      }
      set
      {
        this.filling = value;
      }
    }

    public BaseList<FittingBase> Fittings
    {
      get
      {
        return this.fittings;
      }
    }

    /// <summary>
    /// Frame solids come from the base class only while CreateFrame is set; a present filling
    /// always adds its own solids.
    /// </summary>
    public override void CreateSolids(SolidCollList solids)
    {
      if (this.CreateFrame)
        base.CreateSolids(solids);
      if (this.filling == null)
        return;
      this.filling.CreateSolids(solids);
    }

    /// <summary>
    /// Builds a localized "type, side hinged" string; an unlisted type falls back to the fixed text
    /// and an unlisted hinge to left.
    /// </summary>
    public string GetTypeDescription()
    {
      string str1;
      switch (this.type)
      {
        case CasementType.Fixed:
          str1 = ResourceHelper.GetString("strCasementTypeFixed");
          break;
        case CasementType.Turn:
          str1 = ResourceHelper.GetString("strCasementTypeTurn");
          break;
        case CasementType.Hopper:
          str1 = ResourceHelper.GetString("strCasementTypeHopper");
          break;
        case CasementType.Awning:
          str1 = ResourceHelper.GetString("strCasementTypeAwning");
          break;
        case CasementType.TurnTilt:
          str1 = ResourceHelper.GetString("strCasementTypeTurnTilt");
          break;
        case CasementType.LiftTurn:
          str1 = ResourceHelper.GetString("strCasementTypeLiftTurn");
          break;
        case CasementType.HoriPivot:
          str1 = ResourceHelper.GetString("strCasementTypeHoriPivot");
          break;
        case CasementType.VertPivot:
          str1 = ResourceHelper.GetString("strCasementTypeVertPivot");
          break;
        case CasementType.Slide:
          str1 = ResourceHelper.GetString("strCasementTypeSlide");
          break;
        case CasementType.LiftSlide:
          str1 = ResourceHelper.GetString("strCasementTypeLiftSlide");
          break;
        case CasementType.Fold:
          str1 = ResourceHelper.GetString("strCasementTypeFold");
          break;
        case CasementType.LiftSlideTilt:
          str1 = ResourceHelper.GetString("strCasementTypeLiftSlideTilt");
          break;
        case CasementType.Swing:
          str1 = ResourceHelper.GetString("strCasementTypeSwing");
          break;
        case CasementType.SlideTilt:
          str1 = ResourceHelper.GetString("strCasementTypeSlideTilt");
          break;
        default:
          str1 = ResourceHelper.GetString("strCasementTypeFixed");
          break;
      }
      string str2;
      switch (this.hinge)
      {
        case HingePlacement.Left:
          str2 = ResourceHelper.GetString("strLeft");
          break;
        case HingePlacement.Right:
          str2 = ResourceHelper.GetString("strRight");
          break;
        case HingePlacement.Top:
          str2 = ResourceHelper.GetString("strTop");
          break;
        case HingePlacement.Bottom:
          str2 = ResourceHelper.GetString("strBottom");
          break;
        default:
          str2 = ResourceHelper.GetString("strLeft");
          break;
      }
      return string.Format("{0}, {1} {2}", (object) str1, (object) str2, (object) ResourceHelper.GetString("strHinged"));
    }

    /// <summary>
    /// Measures in raster coordinates as right-top x minus left-bottom x, so it turns negative if
    /// the nodes are swapped; GetRasterHeight does the same on y.
    /// </summary>
    public double GetRasterWidth()
    {
      Vector2 rasterPoint1 = this.parent.Raster.GetRasterPoint(this.nodeLeftBottom);
      return this.parent.Raster.GetRasterPoint(this.nodeRightTop).x - rasterPoint1.x;
    }

    public double GetRasterHeight()
    {
      Vector2 rasterPoint1 = this.parent.Raster.GetRasterPoint(this.nodeLeftBottom);
      return this.parent.Raster.GetRasterPoint(this.nodeRightTop).y - rasterPoint1.y;
    }

    /// <summary>
    /// Forces the hinge to a side that suits the type: sideways-opening types move a top or bottom
    /// hinge to the left, Hopper always gets Bottom and Awning always Top, while fixed, pivot and
    /// slide types keep whatever is set. Fittings are repositioned even when nothing changed.
    /// Returns true only if the hinge was altered, for example Awning with a left hinge yields Top
    /// and true.
    /// </summary>
    public bool ValidateHinge()
    {
      HingePlacement hinge = this.hinge;
      switch (this.type)
      {
        case CasementType.Turn:
        case CasementType.TurnTilt:
        case CasementType.LiftTurn:
        case CasementType.LiftSlide:
        case CasementType.Fold:
        case CasementType.LiftSlideTilt:
        case CasementType.Swing:
        case CasementType.SlideTilt:
          if (this.hinge == HingePlacement.Bottom || this.hinge == HingePlacement.Top)
          {
            this.hinge = HingePlacement.Left;
            break;
          }
          break;
        case CasementType.Hopper:
          this.hinge = HingePlacement.Bottom;
          break;
        case CasementType.Awning:
          this.hinge = HingePlacement.Top;
          break;
      }
      foreach (FittingBase fitting in (List<FittingBase>) this.fittings)
        fitting.UpdatePosition(this.hinge);
      return this.hinge != hinge;
    }

    /// <summary>
    /// Returns an empty list when there is no shape or its contour has no points. Otherwise it
    /// draws inside the bounding box of the filling contour, else the inner frame contour, else a
    /// clone of the outer contour, and clips the lines to that same polygon.
    /// </summary>
    public Line2List CreateTypeSymbol()
    {
      Line2List line2List = new Line2List();
      if (this.shape == null || this.shape.Contour == null || this.shape.Contour.PointCount == 0)
        return line2List;
      Poly2 poly2;
      if (this.filling != null)
        poly2 = new Poly2(this.filling.Shape.Contour);
      else if (this.CreateFrame)
        poly2 = this.CreateInnerContour();
      else
        poly2 = (Poly2) this.shape.Contour.Clone();
      BBox2 bbox = poly2.GetBBox();
      Vector2 center = bbox.GetCenter();
      // Fixed has no case of its own and reaches default, a centred cross with 0.06 half-arms, as
      // does any unlisted type.
      switch (this.type)
      {
        case CasementType.Turn:
        case CasementType.Hopper:
        case CasementType.Awning:
        case CasementType.Swing:
          Casement.AddHingeSymbol(this.hinge, bbox, center, (ILine2List) line2List);
          break;
        // A tilt triangle on the bottom edge plus the side-hinge triangle for the current hinge.
        case CasementType.TurnTilt:
          Casement.AddHingeSymbol(HingePlacement.Bottom, bbox, center, (ILine2List) line2List);
          Casement.AddHingeSymbol(this.hinge, bbox, center, (ILine2List) line2List);
          break;
        case CasementType.LiftTurn:
          Casement.AddHingeSymbol(this.hinge, bbox, center, (ILine2List) line2List);
          // The arrow is oriented as for a bottom placement, not by the actual hinge, which only
          // drives the triangle above.
          Casement.AddSlideArrow(HingePlacement.Bottom, center, (ILine2List) line2List, false);
          break;
        case CasementType.HoriPivot:
          line2List.Add(new Line2(new Vector2(bbox.min.x, center.y), new Vector2(bbox.max.x, center.y)));
          Casement.AddPivotSymbol(bbox, center, (ILine2List) line2List);
          break;
        case CasementType.VertPivot:
          line2List.Add(new Line2(new Vector2(center.x, bbox.min.y), new Vector2(center.x, bbox.max.y)));
          Casement.AddPivotSymbol(bbox, center, (ILine2List) line2List);
          break;
        case CasementType.Slide:
          Casement.AddSlideArrow(this.hinge, center, (ILine2List) line2List, false);
          break;
        case CasementType.LiftSlide:
          Casement.AddSlideArrow(this.hinge, center, (ILine2List) line2List, true);
          break;
        // Two lines run from the hinge-side corners to the far edge, each ending 30% of the height
        // in from the top or bottom; with height 1.0 and a left hinge the top line ends at (max.x,
        // max.y - 0.3). Any hinge other than Left is drawn mirrored.
        case CasementType.Fold:
          if (this.hinge == HingePlacement.Left)
          {
            line2List.Add(new Line2(new Vector2(bbox.min.x, bbox.max.y), new Vector2(bbox.max.x, bbox.max.y - 0.3 * bbox.Height)));
            line2List.Add(new Line2(new Vector2(bbox.min.x, bbox.min.y), new Vector2(bbox.max.x, bbox.min.y + 0.3 * bbox.Height)));
            break;
          }
          line2List.Add(new Line2(new Vector2(bbox.max.x, bbox.max.y), new Vector2(bbox.min.x, bbox.max.y - 0.3 * bbox.Height)));
          line2List.Add(new Line2(new Vector2(bbox.max.x, bbox.min.y), new Vector2(bbox.min.x, bbox.min.y + 0.3 * bbox.Height)));
          break;
        case CasementType.LiftSlideTilt:
          Casement.AddHingeSymbol(HingePlacement.Bottom, bbox, center, (ILine2List) line2List);
          Casement.AddSlideArrow(this.hinge, center, (ILine2List) line2List, true);
          break;
        case CasementType.SlideTilt:
          Casement.AddHingeSymbol(HingePlacement.Bottom, bbox, center, (ILine2List) line2List);
          Casement.AddSlideArrow(this.hinge, center, (ILine2List) line2List, false);
          break;
        default:
          line2List.Add(new Line2(new Vector2(center.x, center.y - 0.06), new Vector2(center.x, center.y + 0.06)));
          line2List.Add(new Line2(new Vector2(center.x - 0.06, center.y), new Vector2(center.x + 0.06, center.y)));
          break;
      }
      return poly2.CreateClippedLines(line2List, true);
    }

    /// <summary>
    /// Rebinds base references to the construction, then the filling and each fitting to this
    /// casement; a null fittings list is tolerated here.
    /// </summary>
    public override void ReconstructReferences(Construction parentConstruction)
    {
      base.ReconstructReferences(parentConstruction);
      if (this.filling != null)
        this.filling.ReconstructReferences(this);
      if (this.fittings == null)
        return;
      foreach (FittingBase fitting in (List<FittingBase>) this.fittings)
        fitting.ReconstructReferences(this);
    }

    /// <summary>
    /// Loads a fitment object only for fittings whose FitmentFile is set and exists on disk; the
    /// rest are skipped without error.
    /// </summary>
    public void LoadFittings()
    {
      foreach (FittingBase fitting in (List<FittingBase>) this.Fittings)
      {
        if (fitting.FitmentFile != null && File.Exists(fitting.FitmentFile))
          fitting.LoadFitmentObject();
      }
    }

    /// <summary>
    /// Expects shape and its contour to be non-null. The overlap inflate changes the stored contour
    /// itself before the inner contour is derived from it, so the filling and the internal frame
    /// extensions follow the inflated outline.
    /// </summary>
    protected internal virtual void ComputeGeometry()
    {
      if (!Util.NearZero(this.overlap))
        this.shape.Contour.Inflate(this.overlap);
      Poly2 poly2;
      if (this.CreateFrame)
        poly2 = this.CreateInnerContour();
      else
        poly2 = (Poly2) this.shape.Contour.Clone();
      if (this.filling != null)
        this.filling.ComputeGeometry(poly2);
      foreach (ElementBase element in (List<ElementBase>) this.elements)
      {
        if (element is ElementFrameExtension frameExtension)
        {
          // External extensions run along the outer contour, all others along the inner one.
          Poly2 poly2_1 = frameExtension.External ? this.shape.Contour : poly2;
          // PosID selects one edge; an out-of-range ID leaves that extension untouched.
          if (frameExtension.PosID >= 0 && frameExtension.PosID < poly2_1.EdgeCount)
          {
            poly2_1.GetEdge(frameExtension.PosID, frameExtension.Edge1);
            // Offsets the edge by the profile width, with the sign flipped for internal
            // extensions, then lengthens the parallel by 1.0 at each end so it spans the polygon
            // before clipping.
            frameExtension.Edge1.CreateParallel(frameExtension.External ? frameExtension.Profile.Width : -frameExtension.Profile.Width, frameExtension.Edge2);
            frameExtension.Edge2.Extend(1.0, 1.0);
            Line2List clippedLines = poly2_1.CreateClippedLines(frameExtension.Edge2, true);
            // Only a single clipped piece longer than 0.01 replaces the extended line; otherwise
            // Edge2 keeps the unclipped, extended line.
            if (clippedLines.Count == 1 && clippedLines[0].Length > 0.01)
              frameExtension.Edge2.CopyValuesFrom(clippedLines[0]);
          }
        }
      }
      // Fittings are repositioned last, after the contours, filling and extensions have been
      // updated.
      foreach (FittingBase fitting in (List<FittingBase>) this.Fittings)
        fitting.UpdatePosition(this.hinge);
    }

    /// <summary>
    /// Draws a triangle whose base corners sit on the hinge side and whose apex is the midpoint of
    /// the opposite bbox edge; for example Left runs from both left corners to (max.x, center.y).
    /// Any other placement draws nothing.
    /// </summary>
    private static void AddHingeSymbol(HingePlacement placement, BBox2 bbox, Vector2 center, ILine2List lines)
    {
      switch (placement)
      {
        case HingePlacement.Left:
          lines.Add(new Line2(new Vector2(bbox.min), new Vector2(bbox.max.x, center.y)));
          lines.Add(new Line2(new Vector2(bbox.min.x, bbox.max.y), new Vector2(bbox.max.x, center.y)));
          break;
        case HingePlacement.Right:
          lines.Add(new Line2(new Vector2(bbox.max), new Vector2(bbox.min.x, center.y)));
          lines.Add(new Line2(new Vector2(bbox.max.x, bbox.min.y), new Vector2(bbox.min.x, center.y)));
          break;
        case HingePlacement.Top:
          lines.Add(new Line2(new Vector2(bbox.min.x, bbox.max.y), new Vector2(center.x, bbox.min.y)));
          lines.Add(new Line2(new Vector2(bbox.max), new Vector2(center.x, bbox.min.y)));
          break;
        case HingePlacement.Bottom:
          lines.Add(new Line2(new Vector2(bbox.min), new Vector2(center.x, bbox.max.y)));
          lines.Add(new Line2(new Vector2(bbox.max.x, bbox.min.y), new Vector2(center.x, bbox.max.y)));
          break;
      }
    }

    /// <summary>
    /// Builds a 0.24-long arrow centred on center and pointing along +x, with 0.06-long head arms
    /// spread 0.03 either side, then rotates it by the hinge: Left keeps angle 0, Right uses π, Top
    /// 1.5π and Bottom π/2.
    /// </summary>
    private static void AddSlideArrow(HingePlacement placement, Vector2 center, ILine2List lines, bool lift)
    {
      Line2 shaft = new Line2(new Vector2(center.x - 0.12, center.y), new Vector2(center.x + 0.12, center.y));
      Line2 headUpper = new Line2(new Vector2(shaft.p2.x - 0.06, shaft.p2.y + 0.03), new Vector2(shaft.p2));
      Line2 headLower = new Line2(new Vector2(shaft.p2.x - 0.06, shaft.p2.y - 0.03), new Vector2(shaft.p2));
      double angle = 0.0;
      switch (placement)
      {
        case HingePlacement.Right:
          angle = Math.PI;
          break;
        case HingePlacement.Top:
          angle = Math.PI * 1.5;
          break;
        case HingePlacement.Bottom:
          angle = Math.PI / 2.0;
          break;
      }
      Line2 liftLine = null;
      // The lift tick hangs 0.03 from the arrow's tail, below it before rotation for Left and
      // Bottom and above it for Right and Top, and is then rotated with the rest.
      if (lift)
        liftLine = new Line2(new Vector2(center.x - 0.12, center.y), new Vector2(center.x - 0.12, angle > Math.PI / 2.0 ? center.y + 0.03 : center.y - 0.03));
      if (angle != 0.0)
      {
        shaft.Rotate(center, angle);
        headUpper.Rotate(center, angle);
        headLower.Rotate(center, angle);
        if (liftLine != null)
          liftLine.Rotate(center, angle);
      }
      lines.Add(shaft);
      lines.Add(headUpper);
      lines.Add(headLower);
      if (liftLine != null)
        lines.Add(liftLine);
    }

    /// <summary>
    /// A diamond through the midpoints of the four bbox edges.
    /// </summary>
    private static void AddPivotSymbol(BBox2 bbox, Vector2 center, ILine2List lines)
    {
      lines.Add(new Line2(new Vector2(bbox.min.x, center.y), new Vector2(center.x, bbox.min.y)));
      lines.Add(new Line2(new Vector2(center.x, bbox.min.y), new Vector2(bbox.max.x, center.y)));
      lines.Add(new Line2(new Vector2(bbox.max.x, center.y), new Vector2(center.x, bbox.max.y)));
      lines.Add(new Line2(new Vector2(center.x, bbox.max.y), new Vector2(bbox.min.x, center.y)));
    }
  }
}
