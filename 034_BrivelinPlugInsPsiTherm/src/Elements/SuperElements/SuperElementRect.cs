/*
 * A rectangular material area that, like the polygon version, keeps clipped 2D polygons beside its
 * outline and moves, rotates and transforms both together. Its top-view drawing has three cases.
 * An area flagged as overlapping is drawn whole, in yellow with a red line. An area with clipped
 * polygons draws those. Any other area draws the rectangle. Through IResizableObject the rectangle
 * can be resized, and the moved points then replace its polygon.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Attributes;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// A rectangular material area (super element) of a detail.
  /// </summary>
  [Serializable]
  public class SuperElementRect : BaseRect, IPsiThermElement, ISuperElement, IResizableObject
  {
    private const string S_BOUND_POLYS = "boundPolys";

    /// <summary>
    /// Held as BaseObject; ParentObj yields null unless it holds a PsiDetailElement. Neither this
    /// field nor isDoublePoly is written by GetObjectData.
    /// </summary>
    private BaseObject parentObj = null;
    private bool isDoublePoly = false;
    private Poly2ExList boundPolys = new Poly2ExList();

    /// <summary>
    /// Constructor.
    /// </summary>
    public SuperElementRect(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4,
      Filled2DProperties properties2D, SuperElementBaseProperties superProps)
      : base(doc, viewSpecific, p1, p2, p3, p4, properties2D)
    {
      drawingPriority = 7;
      // A clone of superProps is stored, so the rectangle's material properties do not change with
      // the caller's object.
      objectProps.Insert(0, ((CyDialogData)superProps).Clone() as BaseProperties);
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    public SuperElementRect(SuperElementRect source) : base(source)
    {
      boundPolys = source.boundPolys.Copy();
    }

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    protected SuperElementRect(SerializationInfo info, StreamingContext context) : base(info, context)
    {
      // On a missing or unreadable entry the empty list stays, so the rectangle itself is drawn.
      try
      {
        boundPolys = (Poly2ExList)info.GetValue(S_BOUND_POLYS, typeof(Poly2ExList));
      }
      catch
      {
      }
    }

    /// <summary>
    /// The detail the area belongs to.
    /// </summary>
    public PsiDetailElement ParentObj
    {
      get { return parentObj as PsiDetailElement; }
      set { parentObj = value; }
    }

    /// <summary>
    /// The clipped polygons drawn instead of the rectangle.
    /// </summary>
    public Poly2ExList BoundPolys
    {
      get { return boundPolys; }
    }

    /// <summary>
    /// Highlight the area as overlapping another one.
    /// </summary>
    public bool IsDoublePoly
    {
      get { return isDoublePoly; }
      set { isDoublePoly = value; }
    }

    public bool IsPartOfPsiTherm
    {
      get { return true; }
    }

    public bool NewCalculationIsNecessary
    {
      get { return true; }
    }

    [AssignableProperty(typeof(ResourceHelper), "strDlgSuperElement")]
    public SuperElementBaseProperties SuperProps
    {
      get { return objectProps.GetTypedObject(typeof(SuperElementBaseProperties)) as SuperElementBaseProperties; }
    }

    public bool IsHole()
    {
      SuperElementBaseProperties props = SuperProps;
      return props != null && props.IsHole;
    }

    Filled2DProperties ISuperElement.Props2D
    {
      get { return Props2D; }
    }

    /// <summary>
    /// The rectangle as 2D polygon.
    /// </summary>
    public Poly2 GetPoly2D()
    {
      return new Poly2(poly);
    }

    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences();
      // The parent is not serialized, so it is found again from Foil once the base references are
      // restored.
      ParentObj = PsiDetailElement.Find(Foil);
    }

    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      base.Move(translation, createUndoEntry);
      foreach (Poly2Ex poly2Ex in boundPolys)
      {
        // Only x and y apply, as the clipped polygons are 2D.
        poly2Ex.Translate(translation.x, translation.y);
      }
    }

    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
      base.Rotate(center, axis, angle, createUndoEntry);
      // The clipped polygons rotate in the XY plane about the projected centre; the axis is not
      // passed on to them.
      Vector2 center2D = new Vector2(center.x, center.y);
      foreach (Poly2Ex poly2Ex in boundPolys)
      {
        poly2Ex.Rotate(center2D, angle);
      }
    }

    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
      base.Transform(matrix, createUndoEntry);
      if (matrix != null)
      {
        foreach (Poly2Ex poly2Ex in boundPolys)
        {
          poly2Ex.Transform(matrix);
        }
      }
    }

    /// <summary>
    /// The area is drawn in the top view only: overlapping areas yellow with a red outline,
    /// otherwise its clipped polygons (or the rectangle while there are none).
    /// </summary>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      if (!IsViewSpecific && !(viewMan is ViewManTopView))
        return;
      ((ViewManGeo)viewMan)?.RemoveRepresentation(this, null);

      // The default colours come from the element's 2D properties; the two branches below may
      // replace them.
      LineProperties l = Props2D.LineProps;
      FillProperties f = Props2D.FillProps;
      if (isDoublePoly)
      {
        // New line and fill objects are used, so the highlight leaves the stored Props2D
        // unchanged.
        l = new LineProperties();
        l.LineColor = System.Drawing.Color.Red;
        f = new FillProperties();
        f.FillColor = System.Drawing.Color.Yellow;
        f.FillStyle = FillStyle.Solid;
      }
      else if (ParentObj != null && ParentObj.PsiProps.DrawSchematicRepresentation)
      {
        // The material fill replaces the 2D fill only when the parent detail asks for the
        // schematic representation; without a parent the 2D fill stays.
        f = SuperProps.FillProps;
      }

      V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.SmoothScaling;
      // An overlapping area skips its clipped polygons and is drawn as the full rectangle, so the
      // whole overlap shows.
      if (boundPolys.Count > 0 && !isDoublePoly)
      {
        SuperElementPoly.AddsSchematicReps(this, viewMan, l, f, flags);
        return;
      }
      V2DSuperElementPoly v2DPoly = new V2DSuperElementPoly(new Poly2Ex(new Poly2(poly)), f, l, flags, DrawingPriority);
      // The drawn polygon keeps the real material and 2D properties even when highlighted, so
      // CreateBaseObject rebuilds the area with them and not with the yellow fill.
      v2DPoly.SuperProps = SuperProps;
      v2DPoly.Fill2Dprops = Props2D;
      viewMan.InsertV2DObject(this, v2DPoly);
    }

    #region IResizableObject Members

    public bool CanDoModification(ResizeModifications modification)
    {
      // Every resize modification is allowed.
      return true;
    }

    public IGeo3D ResizeData
    {
      get { return this.Polygon; }
    }

    public Plane ResizePlane
    {
      // Resizing happens in the plane with normal +Z through the origin of the element's
      // transformation.
      get { return new Plane(Vector3.unitZ, transformation.Matrix.Origin); }
    }

    /// <summary>
    /// Takes over the moved points (ToolMoveEdges, ExtendPsiDetailTool).
    /// </summary>
    public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
    {
      base.Resize(resizeData, createUndoEntry);
      Poly3 newPoly = resizeData.newGeo as Poly3;
      if (newPoly == null)
        return;
      // Repeated points are dropped before the new points are taken over into poly. If the new
      // geometry is not a Poly3, poly stays as the base call left it.
      newPoly.RemoveDuplicates();
      this.poly.CopyValuesFrom(newPoly);
    }
    #endregion

    public override object Clone()
    {
      SuperElementRect elem = new SuperElementRect(this);
      elem.objectGuid = Guid.NewGuid();
      return elem;
    }

    public override object CloneUndo()
    {
      return new SuperElementRect(this);
    }

    public override string GetToolTipInfoObjectText()
    {
      string text = base.GetToolTipInfoObjectText();
      SuperElementPoly.AddMessageForArea(ref text, SuperProps);
      return text;
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      // Only boundPolys is added here, under the same key that the deserialization constructor
      // reads.
      info.AddValue(S_BOUND_POLYS, boundPolys);
    }
  }
}
