/*
 * A closed material-area polygon that keeps a list of clipped 2D polygons (boundPolys) beside its
 * outline. Move, Rotate and Transform apply each change to both, so the clipped polygons stay on
 * the outline. Insert2DRep draws the clipped polygons when there are any and the outline
 * otherwise. The material properties are a cloned entry at the front of objectProps, read back by
 * type through SuperProps. The parent detail is not written by GetObjectData but found again in
 * OnReconstructReferences.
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
  /// A material area with the outline of a cross section (e.g. a steel profile), placed by
  /// ToolEleCrossSec.
  /// </summary>
  [Serializable]
  public class SuperCrossSecElement : BasePoly, IPsiThermElement, ISuperElement
  {
    /// <summary>
    /// Key under which GetObjectData writes boundPolys and the deserialization constructor reads
    /// them back.
    /// </summary>
    private const string S_BOUND_POLYS = "boundPolys";

    /// <summary>
    /// Held as BaseObject; ParentObj returns null unless it holds a PsiDetailElement.
    /// </summary>
    private BaseObject parentObj = null;
    private bool isDoublePoly = false;
    private Poly2ExList boundPolys = new Poly2ExList();

    public SuperCrossSecElement(Document doc, bool viewSpecific, Poly3 poly, Filled2DProperties properties2D, SuperElementBaseProperties superProps)
      : base(doc, viewSpecific, poly, properties2D)
    {
      drawingPriority = 7;
      this.poly.Closed = true;
      // The properties are cloned, so the element owns its copy and edits to the caller's
      // superProps object do not reach it.
      objectProps.Insert(0, ((CyDialogData)superProps).Clone() as BaseProperties);
    }

    public SuperCrossSecElement(SuperCrossSecElement source) : base(source)
    {
      boundPolys = source.boundPolys.Copy();
    }

    protected SuperCrossSecElement(SerializationInfo info, StreamingContext context) : base(info, context)
    {
      // If the stream has no bound polygons, or reading them fails, the empty list from the field
      // initializer stays and Insert2DRep draws the outline instead.
      try
      {
        boundPolys = (Poly2ExList)info.GetValue(S_BOUND_POLYS, typeof(Poly2ExList));
      }
      catch
      {
      }
    }

    /// <summary>
    /// The clipped polygons of the area.
    /// </summary>
    public Poly2ExList BoundPolys
    {
      get { return boundPolys; }
    }

    [AssignableProperty(typeof(ResourceHelper), "strDlgSuperElement")]
    public SuperElementBaseProperties SuperProps
    {
      get { return objectProps.GetTypedObject(typeof(SuperElementBaseProperties)) as SuperElementBaseProperties; }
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
    /// Highlight the area as overlapping another one.
    /// </summary>
    public bool IsDoublePoly
    {
      get { return isDoublePoly; }
      set { isDoublePoly = value; }
    }

    public bool IsHole()
    {
      SuperElementBaseProperties props = SuperProps;
      return props != null && props.IsHole;
    }

    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences();
      // After the base references are rebuilt, the parent detail is looked up from Foil, since it
      // is not serialized with the element.
      ParentObj = PsiDetailElement.Find(Foil);
    }

    Filled2DProperties ISuperElement.Props2D
    {
      get { return Props2D; }
    }

    public bool IsPartOfPsiTherm
    {
      get { return true; }
    }

    public bool NewCalculationIsNecessary
    {
      get { return true; }
    }

    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      base.Move(translation, createUndoEntry);
      // The bound polygons are 2D, so only the x and y parts of the translation apply and z is
      // ignored.
      foreach (Poly2Ex poly2Ex in boundPolys)
        poly2Ex.Translate(translation.x, translation.y);
    }

    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
      base.Rotate(center, axis, angle, createUndoEntry);
      // The centre is projected to the XY plane and the clipped polygons turn about it by the same
      // angle; the axis is not used for them.
      Vector2 center2D = new Vector2(center.x, center.y);
      foreach (Poly2Ex poly2Ex in boundPolys)
        poly2Ex.Rotate(center2D, angle);
    }

    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
      base.Transform(matrix, createUndoEntry);
      // With a null matrix the base call still runs, but the clipped polygons are left as they
      // are.
      if (matrix != null)
      {
        foreach (Poly2Ex poly2Ex in boundPolys)
          poly2Ex.Transform(matrix);
      }
    }

    /// <summary>
    /// Drawn in the top view with the fill of the area: its clipped polygons, or its outline
    /// while there are none.
    /// </summary>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      if (!IsViewSpecific && !(viewMan is ViewManTopView))
        return;
      ((ViewManGeo)viewMan)?.RemoveRepresentation(this, null);
      LineProperties l = Props2D.LineProps;
      // The material fill takes precedence; the element's own 2D fill is used only when no
      // SuperElementBaseProperties is found.
      FillProperties f = SuperProps != null ? SuperProps.FillProps : Props2D.FillProps;
      V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.SmoothScaling;
      if (boundPolys.Count > 0)
      {
        SuperElementPoly.AddsSchematicReps(this, viewMan, l, f, flags);
        return;
      }
      V2DSuperElementPoly v2DPoly = new V2DSuperElementPoly(new Poly2Ex(new Poly2(poly)), f, l, flags, DrawingPriority);
      // These two values let V2DSuperElementPoly.CreateBaseObject turn the drawn polygon back into
      // a material area with the same properties.
      v2DPoly.SuperProps = SuperProps;
      v2DPoly.Fill2Dprops = Props2D;
      viewMan.InsertV2DObject(this, v2DPoly);
    }

    public override string GetToolTipInfoObjectText()
    {
      string text = base.GetToolTipInfoObjectText();
      SuperElementPoly.AddMessageForArea(ref text, SuperProps);
      return text;
    }

    public override object Clone()
    {
      SuperCrossSecElement elem = new SuperCrossSecElement(this);
      elem.objectGuid = Guid.NewGuid();
      return elem;
    }

    public override object CloneUndo()
    {
      return new SuperCrossSecElement(this);
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue(S_BOUND_POLYS, boundPolys);
    }
  }
}
