// NR_OBFUSCATION_ATTRIBUTES
#pragma warning disable 1591, 1587

using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using Torvolio.CyCore;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Collections;
using System.Runtime.Serialization;
using Brivelin.PlugIns.PsiTherm.V2D;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// The class to describe a super element that has a polygon as representation for all views.
  /// </summary>
  [Serializable]
  [Obfuscation( Exclude = false /* never change this line */, Feature = "Renaming" /* obfuscate all public */, ApplyToMembers = true)]
  public partial class SuperElementPoly : BasePoly, IPsiThermElement, ISuperElement, IResizableObject
  {
    #region Member variables

    private const string S_BOUND_POLYS = "boundPolys";

    private BaseObject parentObj = null;

    private bool tempFillSchematic = false;

    private bool isDoublePoly = false;

    private Poly2ExList boundPolys = new Poly2ExList();
    #endregion
    
    #region Constructors

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="doc">The document this object belongs to.</param>
    /// <param name="viewSpecific">True, if this object is only valid in a special view.</param>
    /// <param name="properties2D">The 2D properties of this object.</param>
    /// <param name="superProps">The super element properties.</param>
    public SuperElementPoly(Document doc, bool viewSpecific,
      Poly3 poly, Filled2DProperties properties2D, SuperElementBaseProperties superProps) : base(doc, viewSpecific, poly, properties2D)
    {
      drawingPriority = 7;
      // Super elements are always areas, so the outline is forced closed whatever poly was passed
      // in.
      this.poly.Closed = true;
      // The super properties are cloned and put at index 0 of objectProps; SuperProps returns the
      // first SuperElementBaseProperties found, so this copy is the one used.
      objectProps.Insert(0, ((CyDialogData)superProps).Clone() as BaseProperties);	// needed by CyDialogData !
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    /// <param name="source">Another object to copy all data from.</param>
    public SuperElementPoly(SuperElementPoly source) : base(source)
    {
      source.CopyValuesTo(this);
    }

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    /// <param name="info">Serialization info object.</param>
    /// <param name="context">Stream context.</param>
    protected SuperElementPoly(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      // Streams without bound polys make GetValue throw; the empty list from the initializer is
      // then kept.
      try
      {
        boundPolys = (Poly2ExList)info.GetValue(S_BOUND_POLYS, typeof(Poly2ExList));
      }
      catch
      {
      }
    }

    #endregion
    #region Properties

    /// <summary>
    /// The parent object.
    /// </summary>
    public PsiDetailElement ParentObj
    {
      get { return parentObj as PsiDetailElement; }
      set { parentObj = value; }
    }

    /// <summary>
    /// Description.
    /// Replaces the polygon used to draw the element in schematic representation.
    /// Can be a single or more polygon with/without holes.
    /// </summary>
    public Poly2ExList BoundPolys
    {
      get { return boundPolys; }
    }

    /// <summary>
    /// Temporary display all fill Elements.
    /// </summary>
    public bool TempFillSchematic
    {
      get { return tempFillSchematic; }
      set { tempFillSchematic = value; }
    }

    /// <summary>
    /// Highlight the double polys to display the double line overlaps.
    /// </summary>
    public bool IsDoublePoly
    {
      get { return isDoublePoly; }
      set { isDoublePoly = value; }
    }
    #endregion
    #region Methods

    public virtual void CopyValuesTo(SuperElementPoly des)
    {
      // Bound polys are copied, not shared, so moving a clone or undo copy leaves the source
      // schematic unchanged.
      des.boundPolys = boundPolys.Copy();
    }
    /// <summary>
    /// Overridden method to react on notification events given by the document manager.
    /// </summary>
    /// <param name="eventArgs">General event arguments with information about the notified object and description.</param>
    protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
    {
      base.OnBaseObjectNotification(eventArgs);
    }

    /// <summary>
    /// This method is called after the deserialization process is finished. References
    /// to other instances have to be reconstructed by this method.
    /// </summary>
    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences();

      ParentObj = PsiDetailElement.Find(Foil);
    }

    /// <summary>
    /// Update this object after a change.
    /// </summary>
    /// <param name="eventArgs">Event arguments.</param>
    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      BaseObjectEventDescription description = eventArgs.Description;
      if ((description == BaseObjectEventDescription.Changed) ||
        (description == BaseObjectEventDescription.Deserialized) ||
        (description == BaseObjectEventDescription.MergedFrom))
      {
        // The parent link is made only once; later change events do nothing while a parent is set,
        // and an element without a Foil stays unparented.
        if (ParentObj == null)
        {
          if (Foil != null)
          {
            PsiDetailElement pe = PsiDetailElement.Find(Foil);
            if (pe != null)
            {
              // The reference is registered on the parent before the field is set, so the parent
              // knows this element before it is linked back.
              pe.AddReferenceToSuperelement(this);
              parentObj = pe;
            }
          }
        }
      }
    }

    /// <summary>
    /// Move the object.
    /// </summary>
    /// <param name="translation">The translation vector.</param>
    /// <param name="createUndoEntry">True, if an undo entry should be generated.</param>
    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      base.Move(translation, createUndoEntry);

      foreach (Poly2Ex poly2Ex in boundPolys)
      {
        // Only x and y are applied because bound polys are 2D; a z shift moves the outline but not
        // the schematic.
        poly2Ex.Translate(translation.x, translation.y);
      }
    }

    /// <summary>
    /// Rotate the object.
    /// </summary>
    /// <param name="center">Center of rotation.</param>
    /// <param name="axis">Axis of rotation as normalized vector.</param>
    /// <param name="angle">Angle of rotation in counterclockwise fashion.</param>
    /// <param name="createUndoEntry">True, if an undo entry should be generated.</param>
    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
      base.Rotate(center, axis, angle, createUndoEntry);

      // rotate the representational polygon
      Vector2 center2D = new Vector2(center.x, center.y);
      foreach (Poly2Ex poly2Ex in boundPolys)
      {
        // Rotation is applied in the XY plane about the projected center; the axis is not used for
        // bound polys.
        poly2Ex.Rotate(center2D, angle);
      }
    }

    /// <summary>
    /// Determines if a mirror operation would reverse the polygon directions.
    /// </summary>
    public static bool NeedToRevert(Matrix4 matrix)
    {
      Poly2 poly2d = new Poly2();
      poly2d.AddPoint(new Vector2(0, 0));
      poly2d.AddPoint(new Vector2(1, 0));
      poly2d.AddPoint(new Vector2(1, 1));

      // transform to see the sign of the result. This avoid any error because of all symmetrie params
      poly2d.Transform(matrix);
      // The unit triangle (0,0),(1,0),(1,1) is counterclockwise with signed area +0.5; a matrix
      // with negative determinant, such as a mirror, flips the sign, so testing the sign catches
      // any combination of mirror axes without inspecting matrix entries.
      return poly2d.SignedArea < 0;
    }
    /// <summary>
    /// Transform the object.
    /// </summary>
    /// <param name="matrix">The transformation matrix.</param>
    /// <param name="createUndoEntry">True, if an undo entry should be generated.</param>
    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
      base.Transform(matrix, createUndoEntry);
      
      SuperProps.FixElementsTransform(matrix);

      // A null matrix skips all polygon work, but base.Transform and FixElementsTransform still
      // receive it first.
      if (matrix != null)
      {
        bool revert = NeedToRevert(matrix);
        // Polygon and bound polys are reverted only when the matrix mirrors.
        if (revert)
          Polygon.Revert();
        // Transform all bound polys which are used for the schematic polys
        foreach (Poly2Ex poly2D in boundPolys)
        {
          poly2D.Transform(matrix);
          if (revert)
            poly2D.Revert();
        }

        if (revert)
        {
          // After a mirror, a single bound poly with exactly one outer contour replaces the
          // element outline point by point, so outline and schematic share the same orientation;
          // bound polys with holes or several contours leave the outline untouched.
          if (boundPolys.Count > 0)
          {
            Poly2Ex poly2D = BoundPolys[0];
            if (poly2D.Contours.Count == 1)
            {
              if (!poly2D.ContourIsHole(0))
              {
                poly.Points.Clear();
                foreach (var point in poly2D.Contours[0].Points)
                {
                  poly.Points.Add(new Vector3(point));
                }
              }
            }
          }
        }

      }
    }
    public override bool IsMutableBy(Modifications modification)
    {
      // Deserialization is checked before the blocking flags, so a mask that carries Deserialize
      // together with, e.g., Recalculate is still accepted.
      if (FlagSet.AnyFlagsSet(modification, Modifications.Deserialize ))
      {
        return true;
      }

      // Controller, calculation and view-update passes must not alter this element; any other
      // modification falls through to true.
      if (FlagSet.AnyFlagsSet(modification, Modifications.FromController |
                                            Modifications.MakeCalculatable |
                                            Modifications.Recalculate |
                                            Modifications.UpdateView))
      {
        return false;
      }

      // always allowed
      return true;
    }

    /// <summary>
    /// Insert the boundary polygons of a super element into the 2D view.
    /// </summary>
    internal static void AddsSchematicReps(ISuperElement element, ViewMan2D viewMan, LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags flags)
    {
      try
      {
        foreach (Poly2Ex poly2Ex in element.BoundPolys)
        {
          V2DSuperElementPoly v2DPoly = new V2DSuperElementPoly(poly2Ex, fillProps, lineProps, flags, ((BaseObject)element).DrawingPriority);
          v2DPoly.SuperProps = element.SuperProps;
          v2DPoly.Fill2Dprops = element.Props2D;
          viewMan.InsertV2DObject((BaseObject)element, v2DPoly);
        }
      }

      catch { }
    }

    /// <summary>
    /// Insert the material index as text into the 2D view for gap materials.
    /// </summary>
    internal static void AddsSchematicText(ISuperElement element, ViewMan2D viewMan)
    {
      if (element == null || viewMan == null)
        return;

      SuperElementBaseProperties super = element.SuperProps;
      if (super == null)
        return;

      if (super.MaterialIndex > 0 && super.Material != null)
      {
        // The index label is drawn only for materials whose name contains the gap marker and only
        // for MaterialIndex above zero.
        if (-1 != super.Material.Name.IndexOf(ResourceHelper.csGAP_MATERIAL) && element.BoundPolys.Count > 0)
        {
          // Only the first bound poly is used to place the label.
          Poly2Ex poly = element.BoundPolys[0];
          if (poly.Contours.Count > 0)
          {
            BBox2 bbox = poly.Contours[0].GetBBox();

            TextProperties txtP = new TextProperties(typeof(PsiDetailElement), 0);
            {
              txtP.Text = super.MaterialIndex.ToString();
              txtP.Angle = 0;
              txtP.TextData.HAlign = HAlignment.Center;
              txtP.TextData.VAlign = VAlignment.Center;
            }
            // The text height is half the smaller bbox side, floored at 0.0018; e.g. a 0.01 x
            // 0.002 contour gives max(0.0018, 0.001) = 0.0018. It is then capped at 0.007 / Scale,
            // so at Scale 2 the cap is 0.0035.
            double textheight = Math.Max(0.0018, 0.5 * Math.Min(bbox.Height, bbox.Width));
            textheight = Math.Min(0.007 / viewMan.Scale, textheight);

            double textWidth = textheight * 1.00;
            Vector3 v3 = new Vector3(poly.Contours[0].GetCentroid());
            {
              viewMan.InsertText(element as BaseObject, v3, txtP, textheight, textWidth, V2DObjectBehaviorFlags.XY);
            }
          }
        }
      }
    }

    /// <summary>
    /// The drawing prority.
    /// </summary>
    public override int DrawingPriority
    {
      get
      {
        // Overlap highlights report priority 8, one above the 7 set in the constructor, so they
        // draw over normal elements; the setter still stores into the base value.
        if (isDoublePoly)
        {
          return 8;
        }

        return base.DrawingPriority;
      }
      set
      {
        base.DrawingPriority = value;
      }
    }
    /// <summary>
    /// Insert the object into the 2D view.
    /// </summary>
    /// <param name="viewMan">The 2D view manager.</param>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      if (!IsViewSpecific)
      {
        // Non view-specific elements are drawn only in the top view; every other view manager gets
        // nothing.
        if (!(viewMan is ViewManTopView))   // Note, just for topview, not for sections !!!
          return;
      }
      ((ViewManGeo) viewMan)?.RemoveRepresentation(this, null);

      // At last if this polygon is a double poly
      if (IsDoublePoly)
      {
        LineProperties lp1 = new LineProperties();
        FillProperties fp1 = new FillProperties();

        lp1.LineColor = Color.Red;
        fp1.FillColor = Color.Yellow;
        fp1.FillStyle = Torvolio.CyGUI.Drawing.FillStyle.Solid;
        AddsSchematicReps(viewMan, lp1, fp1);
        return;
      }

      PsiDetailElement detEl = ParentObj;
      if (detEl != null)
      {
        // Schematic mode takes line props from Props2D but fill from SuperProps; the plain path
        // further down uses Props2D for both.
        if (detEl.PsiProps.DrawSchematicRepresentation || tempFillSchematic)
        {
          LineProperties l = Props2D.LineProps;
          FillProperties f = SuperProps.FillProps;

          if (BoundPolys.Count > 0)
          {
            // Without fill elements the bound polys are drawn as a gray outline at least 0.1 wide
            // instead of filled.
            if (detEl.PsiProps.DrawFillElements || tempFillSchematic)
            {
              AddsSchematicReps(this, viewMan, l, f, V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.SmoothScaling);               
              return;
            }
            else
            {
              var light = new LineProperties((float)Math.Max(0.1f, l.Width), Color.Gray);
              PsiDetailElement.DrawItems(
                 this, BoundPolys, viewMan, light);
              return;
            }
          }
          else
          {
            AddsSchematicReps(viewMan, l, f);
            return;
          }
        }
      }

      // Reached when there is no parent detail or schematic drawing is off and not temporarily
      // forced.
      LineProperties l2 = Props2D.LineProps;
      FillProperties f2 = Props2D.FillProps;

      if (BoundPolys.Count > 0)
      {
        AddsSchematicReps(this, viewMan, l2, f2, V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.SmoothScaling);
        return;
      }
      else
      {
        AddsSchematicReps(viewMan, l2, f2);
        return;
      }

    }

    private void AddsSchematicReps(ViewMan2D viewMan, LineProperties l, FillProperties f)
    {
      // Section views clip against the section elsewhere, so the outline is inserted unclipped
      // there and no V2D poly is built.
      if (viewMan is ViewManSection)
      {
        ((ViewManSection)viewMan).InsertPoly3NoClip(this, poly,
                      l, f, V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.SmoothScaling);
        return;
      }
      try
      {
        V2DSuperElementPoly v2DPoly = new V2DSuperElementPoly(new Poly2Ex(new Poly2(poly)),
                  f,
                  l,
                  V2DObjectBehaviorFlags.XY | V2DObjectBehaviorFlags.SmoothScaling,
                  this.DrawingPriority);
        v2DPoly.SuperProps = SuperProps;
        v2DPoly.Fill2Dprops = Props2D;
        viewMan.InsertV2DObject(this, v2DPoly);
      }
      catch { }
    }

    /// <summary>
    /// Insert the object into the 3D view.
    /// </summary>
    /// <param name="viewMan">The 3D view manager.</param>
    public override void Insert3DRep(ViewMan3D viewMan)
    {
    }

    /// <summary>
    /// Create the representation of the 2D polygon.
    /// </summary>
    /// <param name="viewMan">2D view manager.</param>
    /// <returns>The created 2D polygon used for the 2D geometrical connection.</returns>
    public override Poly2 GetPoly2D(ViewMan2D viewMan)
    {
      if (viewMan is ViewManTopView)
        return new Poly2(poly);
      return base.GetPoly2D(viewMan);
    }

    /// <summary>
    /// To get a deep copy of this object instance.
    /// </summary>
    /// <returns>Exact copy of this object instance.</returns>
    public override object Clone()
    {
      SuperElementPoly elem = new SuperElementPoly(this);
      //set own objectGuid
      elem.objectGuid = Guid.NewGuid();
      return elem;
    }

    /// <summary>
    /// Generate a clone for undo operations. Object references must not be cloned.
    /// This will be done by overriding BaseObject.CreateCloneXXX( ) all (superfluous) references have to be set to null.
    /// </summary>
    /// <returns>Clone for undo purposes.</returns>
    public override object CloneUndo()
    {
      SuperElementPoly undoObject = new SuperElementPoly(this);
      return undoObject;
    }

    /// <summary>
    /// To get texts that describe this object.
    /// </summary>
    /// <param name="nameCase">Specifies if the string should be upper case, lower case or normal.</param>
    /// <returns>The type name of this instance.</returns>
    public override string GetTypeName(TypeNameCase nameCase)
    {
      switch (nameCase)
      {
        case TypeNameCase.AllUpperCase:
          return (ResourceHelper.GetString(ResourceHelper.csSUPERELEMENT_POLY_ALL_UPPER));
        case TypeNameCase.AllSmallerCase:
          return (ResourceHelper.GetString(ResourceHelper.csSUPERELEMENT_POLY_ALL_SMALLER));
        case TypeNameCase.FirstUpperCase:
          return (ResourceHelper.GetString(ResourceHelper.csSUPERELEMENT_POLY_FIRST_UPPER));
      }
      return base.GetTypeName(nameCase);
    }

    internal static void AddMessageForArea(ref string text, SuperElementBaseProperties props)
    {
      if (props != null)
      {
        if (props.Material != null)
        {
          text += string.Format(ResourceHelper.csSPE_INFO_AREA_TYPE_MATERIAL,
              ResourceHelper.GetString(ResourceHelper.csSPE_INFO_AREA_MATERIAL),
              props.Material.Name);
        }
        text += string.Format(ResourceHelper.csSPE_INFO_AREA_TYPE, ResourceHelper.GetString(ResourceHelper.csSPE_LAMBDA), props.Lambda);
      }
    }

    /// <summary>
    /// Function to get particular element text
    /// </summary>
    public override string GetToolTipInfoObjectText()
    {
      string infoMessageStr = ResourceHelper.GetString(ResourceHelper.strObjectSuperElementPoly);

      AddMessageForArea(ref infoMessageStr, SuperProps);

      return infoMessageStr;
    }

    /// <summary>
    /// Function to get particular element text
    /// </summary>
    public override ObjectToolTipInfo GetToolTipInfo()
    {
      ObjectToolTipInfo toolTipInfo = new ObjectToolTipInfo();
      {
        toolTipInfo.ToolTipText = GetToolTipInfoObjectText();
      }

      return toolTipInfo;
    }

    public override IList GetDataFromObject(bool deepCopyDataObjects)
    {
      IList dataList = base.GetDataFromObject(deepCopyDataObjects);

      foreach (BaseProperties prop in this.Properties)
      {
        if (prop is Filled2DProperties)
        {
          Filled2DProperties filled2DProps = prop as Filled2DProperties;
          // Scaling is turned off both on this object's own properties and on the returned data
          // copies, so dialog data never carries scaling.
          filled2DProps.WithScaling = false;
        }
      }

      foreach (BaseProperties prop in dataList)
      {
        if (prop is Filled2DProperties)
        {
          Filled2DProperties filled2DProps = prop as Filled2DProperties;
          filled2DProps.WithScaling = false;
        }
      }
      return dataList;
    }

    /// <summary>
    /// Override this method to perform actions that are executed after having applied new data to this object.
    /// </summary>
    /// <param name="eventArgs">Event arguments such as dialog data.</param>
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      Filled2DProperties prop2d = this.Props2D;
      if (prop2d != null)
      {
        // Size and angle are pushed back into the 2D properties before the base handler runs, so
        // it sees current geometry.
        prop2d.Width = Width;
        prop2d.Height = Height;
        prop2d.Angle = Angle;
      }
      base.OnAppliedData(eventArgs);
    }
    #region IResizableObject Members

    public bool CanDoModification(ResizeModifications modification)
    {
      return true;
    }

    public IGeo3D ResizeData
    {
      get
      {
        return this.Polygon;
      }
    }
    public Plane ResizePlane
    {
      get
      {
        // Resizing happens in the horizontal plane through the element's origin.
        return new Plane(Vector3.unitZ, transformation.Matrix.Origin);
      }
    }
    public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
    {
      base.Resize(resizeData, createUndoEntry);
      try
      {
        Poly3 poly = resizeData.newGeo as Poly3;
        if (poly == null)
          return;
        // Duplicate and collinear points are removed before the new outline is taken over, so drag
        // handles are not doubled.
        poly.RemoveDuplicates();
        poly.RemoveUnnecessaryPoints();
        this.poly.CopyValuesFrom(poly);
      }
      catch (Exception e)
      {
        // A failed resize is logged and the outline stays as the base resize left it.
        Logging.Log(null, e.StackTrace, LoggingType.Error);
      }
    }
    public override DragPointList GetDragPoints(DragPoint.eType type)
    {
      if (type == DragPoint.eType.poly3Point || type == DragPoint.eType.point)
      {
        DragPointList list = new DragPointList();
        foreach (Vector3 point in this.poly.Points)
        {
          list.Add(new DragPoint()
          {
            Type = DragPoint.eType.poly3Point,
            LinkPoint1 = point,
            LinkPoint2 = null,
            IsModified = false
          });
        }
        return list;
      }
      else if (type == DragPoint.eType.line)
      {
        DragPointList list = new DragPointList();
        int count = this.poly.Points.Count;
        // Fewer than two points give no edges; with two points the wraparound yields both
        // directions of the same segment.
        if (count < 2)
        {
          return new DragPointList();
        }

        for (int i = 0; i < count; i++)
        {
          // The modulo joins the last point back to the first, matching the closed outline.
          int j = (i + 1) % count;
          list.Add(new DragPoint()
          {
            Type = type,
            LinkPoint1 = this.poly.Points[i],
            LinkPoint2 = this.poly.Points[j]
          });
        }
        return list;
      }
      else if (type == DragPoint.eType.close)
      {
        DragPointList list = new DragPointList();
        int count = this.poly.Points.Count;
        if (count < 2)
        {
          return new DragPointList();
        }
        for (int i = 0; i < count; i++)
        {
          int j = (i + 1) % count;
          list.Add(new DragPoint()
          {
            Type = type,
            LinkPoint1 = this.poly.Points[i],
            LinkPoint2 = this.poly.Points[j]
          });
        }
        return list;
      }
      return base.GetDragPoints(type);
    }
    #endregion

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);

      info.AddValue(S_BOUND_POLYS, boundPolys);
    }
    #endregion
    #region IPsiThermElement Implementation
    /// <summary>
    /// Describe whether this element is part of PsiTherm and the main controller instance is PsiThermCenter
    /// </summary>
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
      get
      {
        foreach (BaseProperties prop in objectProps)
        {
          if (prop is SuperElementBaseProperties)
          {
            return prop as SuperElementBaseProperties;
          }
        }
        return null;
      }
    }

    public BBox2 GetBBox2D()
    {
      try
      {
        // Any failure building the 2D bbox returns an empty BBox2 instead of throwing.
        return new Poly2(this.Polygon).GetBBox();
      }
      catch
      {
        return new BBox2();
      }
    }
    public virtual bool IsHole()
    {
      try
      {
        // A missing SuperProps throws here and is reported as not a hole.
        return SuperProps.IsHole;
      }
      catch { }
      return false;
    }
    #endregion

    /// <summary>
    /// Definition of the Properties 2D.
    /// </summary>
    Filled2DProperties ISuperElement.Props2D
    {
      get
      {
        return Props2D;
      }
    }
  }
}
