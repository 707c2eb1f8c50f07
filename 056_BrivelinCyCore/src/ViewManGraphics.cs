// ViewManGraphics.cs: Definiton File Brivelin.CyCore.ViewManGraphics
namespace Torvolio.CyCore
{ 
  using System;
  using System.Runtime.Serialization;

  using Torvolio.CyMath;
  using Torvolio.CyCore.V2D;
  using Torvolio.CyCore.Collections;
  using Torvolio.PrilaZo;
  using Geo2D = Torvolio.CyMath.Geo2D;
  using Geo3D = Torvolio.CyMath.Geo3D;

  /// <summary>
  /// This is a special ViewMan2D for a view on a graphic document. The specialty is that
  /// this view manager ignores all user visibility settings on foils and hides the
  /// origin and the grid.
  /// </summary>
  [Serializable]
  public class ViewManGraphics : ViewMan2D
  {
    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="doc"></param>
    /// <param name="viewTrans"></param>
    public ViewManGraphics(Document doc, Matrix4 viewTrans)
      : base(doc, viewTrans)
    {
      // The shell foil is hidden by this view's own visibilities, regardless of the user's foil
      // settings.
      BFoil shellFoil = document.FoilShell;
      if (shellFoil != null)
        this.viewVisibilities.SetFoilInvisible(shellFoil);
      // The origin and the rectangular grid are never drawn in a graphics view.
      viewVisibilities.SetBaseObjectTypeInvisible(typeof(BOrigin));
      viewVisibilities.SetBaseObjectTypeInvisible(typeof(BGridRectangular));
    }

    /// <summary>
    /// Copy-constructor.
    /// </summary>
    /// <param name="source">The source.</param>
    public ViewManGraphics (ViewManGraphics source)
      : base (source)
    {
    } // ViewManGraphics

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    protected ViewManGraphics(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    #region IViewMan Members

    /// <summary>
    /// This property returns if the <see cref="Brivelin.CyCore.IViewMan"/> e.g. Representation of
    /// different <see cref="Brivelin.CyCore.BaseObject">BaseObjects</see> in a single <see cref="Brivelin.CyCore.IView"/>
    /// or a representation of a single <see cref="Brivelin.CyCore.BaseObject"/> in several <see cref="Brivelin.CyCore.IView">IViews</see>.
    /// This view manager is always view specific.
    /// </summary>
    public override bool PrefersViewSpecific
    {
      get
      {
        return true;
      } // PrefersViewSpecific
    } // IViewMan.PrefersViewSpecific

    #endregion
    #region ISerializable Members

    /// <summary>
    /// Gets object data for serialization.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // serialize base class fields:
      base.GetObjectData(info, context);
    } // GetObjectData
    
    /// <summary>
    /// Update after the end of the deserialization process.
    /// </summary>
    public override void OnDeserializationFinished()
    {
      // Deserialize base class fields:
      base.OnDeserializationFinished();
    } // OnDeserializationFinished

    /// <summary>
    /// Callback for the deserialization.
    /// </summary>
    /// <param name="sender"></param>
    public override void OnDeserialization(object sender)
    {
      // deserialize base class fields:
      base.OnDeserialization(sender);
    } // OnDeserialization

    #endregion
    #region ICloneable Members

    /// <summary>
    /// Creates a copy of this <see cref="ViewManGraphics"/>.
    /// </summary>
    /// <returns>A clone of this <see cref="ViewMan"/>.</returns>
    public override object Clone()
    {
      ViewManGraphics ret = new ViewManGraphics(this);
      ret.viewManGuid = Guid.NewGuid();
      return ret;
    } // method Clone

    #endregion

    /// <summary>
    /// This method returns a value indicating whether a specified base object will
    /// be visible with this view manager.
    /// </summary>
    /// <param name="baseObject">The base object to be examined.</param>
    /// <returns><c>True</c>, if the base object will be visible with this view manager.</returns>
    public override bool IsObjectVisible(BaseObject baseObject)
    {
      // only accept objects on BViews or FoilShell :
      if (baseObject is BFoil)
      {
        // A foil object counts as visible only if it is a view, an internal foil or the shell; the
        // base check then applies on top.
        if (baseObject is BView || baseObject is BFoilInternal || baseObject is BFoilShell)
        {
          return base.IsObjectVisible(baseObject);
        }
        else
          return false;
      }
      else
      {
        // Other objects are judged by their foil using the same three foil kinds; this
        // dereferences Foil, so the object must not be null.
        if (baseObject.Foil is BView || baseObject.Foil is BFoilInternal || baseObject.Foil is BFoilShell)
        {
          return base.IsObjectVisible(baseObject);
        }
        else
          return false;
      }
    } // IsObjectVisible

    /// <summary>
    /// This method gets a list of foils that can be selected through this view manager.
    /// </summary>
    /// <returns>The list of selectable foils.</returns>
    public override BaseObjectCollList GetSelectableFoils()
    {
      // The returned list is edited in place, so it must be a list the document does not use for
      // itself.
      BaseObjectCollList ret = document.GetSelectableFoils();

      // remove all foils that cannot be selected:
      for (int iFoil = ret.Count - 1; iFoil >= 0; iFoil--)
      {
        // Only the shell foil stays selectable in a graphics view.
        if (!(ret[iFoil] is BFoilShell))
          ret.RemoveAt(iFoil);
      }

      return ret;
    } // method GetSelectableFoils

    #region IViewManGraph Members

    /// <summary>
    /// This method initializes this view-manager from the view manager of another view.
    /// </summary>
    /// <param name="originView">The source view.</param>
    public virtual void InitializeFromView(IView originView)
    {
      if (originView == null)
        throw new Torvolio.PrilaZo.BaseArgumentNullException(Resources.Strings.PARAM_VIEW_NULL);
      // A view without a map has no view manager to copy from, so it is rejected instead of being
      // skipped.
      if (originView.ViewMap == null)
        throw new Torvolio.PrilaZo.BaseNullReferenceException(Resources.Strings.VIEWMAP_NULL);
      ViewMan2D s = originView.ViewMap.ViewMan as ViewMan2D;
      // A source that is not 2D gives nothing to copy, and the call returns without changing
      // anything.
      if (s != null)
        this.InitializeFromViewMan(s);
    } // InitializeFromView

    #endregion

    #region Helper Methods
    /// <summary>
    /// This method initializes the graphic view from another view-manager that provides
    /// 2D representations for the initialization.
    /// </summary>
    /// <param name="vm2d">The source view manager.</param>
    private void InitializeFromViewMan(ViewMan2D vm2d)
    {
      if (vm2d == null)
        return;
      // The scale is taken over first, so the objects copied below match the source's sizes.
      this.scale = vm2d.Scale;
      IBaseObjectV2DObjectListEnumerator sbcs = vm2d.ObjectV2DDictionary.GetEnumerator();
      while (sbcs.MoveNext())
      {
        BaseObjectV2DObjectListPair kvPair = sbcs.Current;
        BaseObject sb = kvPair.Key;
        if (sb == null)
          continue;
        // Objects on internal foils are skipped; only user content is turned into drawing objects.
        if (sb.Foil is BFoilInternal)
          continue; // Objects from internal foils are not interesting
        if (sb.Foil is BFoilShell)
          continue; // Cannot explore foilshell objects easily. There are BCrosses that create events.
        // Symbols are copied whole, as view-specific copies, instead of being broken into their 2D
        // primitives.
        if (sb is Torvolio.CyCore.Graphics2D.BSymbol)
        {
          Torvolio.CyCore.Graphics2D.BSymbol symb =
            new Graphics2D.BSymbol(sb as Graphics2D.BSymbol);
          symb.IsViewSpecific = true;
          // Every copy goes into the first view map of this manager, so at least one map must be
          // attached before this runs.
          document.InsertExclusively(symb, this[0], Document.UndoMode.None);
        }
        else
        {
          V2DObjectList v2dObjs = kvPair.Value;
          Torvolio.CyCore.Collections.BaseObjectCollList newObjectList =
            new Torvolio.CyCore.Collections.BaseObjectCollList();
          IV2DObjectEnumerator v2enum = v2dObjs.GetEnumerator();
          while (v2enum.MoveNext())
          {
            V2DObject v2do = v2enum.Current;
            // Only primitives the source actually draws are copied; hidden ones and selection-only
            // ones on unselected owners are left out.
            if (!v2do.Visible)
              continue;
            if (v2do.DrawSelectedOnly)
            {
              if (!v2do.Owner.IsSelected)
                continue;
            }
            BaseObject newSymb = null;
            #region Points
            // A point goes on to the line test below, which is false for it, and then reaches the
            // polygon and later type checks.
            if (v2do is V2DPoint)
            {
              V2DPoint v2dp = v2do as V2DPoint;
              Graphics2D.Point2DProperties prop = new Graphics2D.Point2DProperties(typeof(CyCore.Graphics2D.BasePoint),
                0, v2dp.MarkerProps);
              newSymb = new Graphics2D.BasePoint(document, true, new Vector3(v2dp.Point), prop);
            }
            #endregion
            #region Lines
            if (v2do is V2DLine)
            {
              V2DLine v2dl = v2do as V2DLine;
              Graphics2D.Line2DProperties lProp = new Graphics2D.Line2DProperties(typeof(Graphics2D.BaseLine),
                 0, v2dl.LineProps);
              newSymb = new Graphics2D.BaseLine(document, true,
                new Vector3(v2dl.Line.p1), new Vector3(v2dl.Line.p2), lProp);
            }
            else 
            #endregion
            #region Polygon
            if (v2do is V2DPolygon)
            {
              try
              {
                V2DPolygon pol = v2do as V2DPolygon;

                Graphics2D.Filled2DProperties fProps = new Graphics2D.Filled2DProperties(typeof(Graphics2D.BasePoly),
                  0, Graphics2D.Filled2DType.Poly, pol.LineProps, pol.FillProps);
                // The continue skips this primitive but still runs the remaining loop; the try
                // block does not stop it.
                if (pol.Poly == null || pol.Poly.Contours == null)
                  continue;
                if (pol.Poly.Contours.Count == 1)
                {
                  Geo2D.Poly2 polyLine = pol.Poly.Contours[0];
                  // A two-point contour becomes a plain line, not a degenerate polygon.
                  if (polyLine.Points.Count == 2)
                  {
                    // One line has been combined into one V2DPolygon (because of mayor and minor priorities)
                    Graphics2D.Line2DProperties lProps = new Graphics2D.Line2DProperties(typeof(Graphics2D.BaseLine),
                       0, fProps.LineProps);
                    newSymb = new Graphics2D.BaseLine(document, true,
                      new Vector3(polyLine.Points[0]), new Vector3(polyLine.Points[1]), lProps);
                  }
                  else if (polyLine.Points.Count > 2)
                  {
                    Geo3D.Poly3 pN3d = new Geo3D.Poly3(polyLine);
                    newSymb = new Graphics2D.BasePoly(document, true, pN3d, fProps);
                  }

                }
                else if (pol.Poly.Contours.Count > 1)
                {
                  // Several contours are collected into one polygon with holes; two-point contours
                  // in it are split off as separate lines.
                  Geo3D.Poly3Ex p3x = new Geo3D.Poly3Ex();
                  foreach (Torvolio.CyMath.Geo2D.Poly2 p2d in pol.Poly.Contours)
                  {
                    if (p2d != null && p2d.Points != null)
                    {
                      if (p2d.Points.Count == 2)
                      {
                        Graphics2D.Line2DProperties lineProps = new  Graphics2D.Line2DProperties(typeof(Graphics2D.BaseLine),
                          0, fProps.LineProps);                        
                        Graphics2D.BaseLine rl = new Graphics2D.BaseLine(document, true, 
                          new Vector3(p2d.Points[0]), new Vector3(p2d.Points[1]), lineProps);
                        // Lines split off this way are inserted at once and copy the drawing
                        // priority themselves, because they never reach newObjectList.
                        rl.DrawingPriority = v2do.DrawingPriority;
                        document.InsertExclusively(rl, this[0], Document.UndoMode.None);
                      }
                      else if (p2d.Points.Count > 2)
                      {
                        Geo3D.Poly3 p3 = new Geo3D.Poly3(p2d);
                        p3x.Contours.Add(p3);

                      }
                    }
                  }//foreach
                  // If every contour was a line or was skipped, no polygon object is created.
                  if (p3x.Contours.Count > 0)
                  {
                    newSymb = new Graphics2D.BasePolyEx(document, true, p3x, fProps);
                  }

                } // else if (pol.Poly.Contours.Count > 1)
              }
              catch (System.Exception x1)
              {
                Logging.Log(this, "Convert to BaseObject ", x1, LoggingType.Exclamation);
              }
            }
            #endregion
            #region MeshObject
            else if (v2do is V2DMeshObject)
            {
              V2DMeshObject mesh = v2do as V2DMeshObject;
              Torvolio.CyMath.Collections.Line2List lines = mesh.MeshLines;
              // Up to 50 mesh lines become single line objects; a larger mesh, for example 51
              // lines, becomes one multi-line object.
              if (lines.Count <= 50)
              {
                Graphics2D.Line2DProperties lProps = new Graphics2D.Line2DProperties(typeof(Graphics2D.BaseLine),
                   0, mesh.LineProps);
                foreach (Torvolio.CyMath.Geo2D.Line2 l2 in lines)
                {
                  Graphics2D.BaseLine bl = new Graphics2D.BaseLine(document, true,
                    new Vector3(l2.p1), new Vector3(l2.p2), lProps);
                  bl.DrawingPriority = v2do.DrawingPriority;
                  document.InsertExclusively(bl, this[0], Document.UndoMode.None);
                }
                // Single mesh lines are already inserted, so the shared insert at the end is
                // skipped.
                continue;
              }
              else
              {
                Graphics2D.Line2DProperties lProps = new Graphics2D.Line2DProperties(typeof(Graphics2D.BaseMultiLines),
                   0, mesh.LineProps);
                Torvolio.CyMath.Collections.Line3List l3 = new Torvolio.CyMath.Collections.Line3List();
                foreach (Torvolio.CyMath.Geo2D.Line2 l2 in lines)
                {
                  Geo3D.Line3 l3l = new Geo3D.Line3(l2);
                  l3.Add(l3l);
                }
                newSymb = new Graphics2D.BaseMultiLines(document, true, l3, lProps);
              }

            }
            #endregion
            #region V2DMultiLines
            // V2DMultiLines
            else if (v2do is V2DMultiLines)
            {
              V2DMultiLines mlines = v2do as V2DMultiLines;
              Torvolio.CyMath.Collections.Line2List ln2L = mlines.Lines;
              Graphics2D.Line2DProperties lProps = new Graphics2D.Line2DProperties(typeof(Graphics2D.BaseMultiLines),
                0, mlines.LineProps);
              Torvolio.CyMath.Collections.Line3List ln3L = new Torvolio.CyMath.Collections.Line3List();

              foreach (Torvolio.CyMath.Geo2D.Line2 l2 in ln2L)
              {
                Torvolio.CyMath.Geo3D.Line3 l3 = new Torvolio.CyMath.Geo3D.Line3(l2);
                int h = ln3L.Add(l3);
              }

              newSymb = new Graphics2D.BaseMultiLines(document, true, ln3L, lProps);

            }
            #endregion
            #region V2DImage
            else if (v2do is V2DImage)
            {
              V2DImage img = v2do as V2DImage;
              Torvolio.CyMath.Geo2D.Poly2Ex pol2 = img.Poly;
              if (pol2 == null || pol2.Contours == null)
                continue;
              Torvolio.CyMath.Geo2D.Poly2 pol3 = pol2.Contours[0];
              if (pol3 == null)
                continue;
              Torvolio.CyMath.Collections.Vector2List pts = pol3.Points;
              if (pts == null)
                continue;
              // An image needs four corner points; only the first four of the first contour are
              // used.
              if (pts.Count < 4)
                continue;
              Graphics2D.Image2DProperties imgProps = new Graphics2D.Image2DProperties(typeof(Graphics2D.BaseImage),
                0, Graphics2D.Filled2DType.Poly);
              // Fill and line properties are copied, so the new image does not share them with the
              // source primitive.
              imgProps.FillProps = new Torvolio.CyGUI.Drawing.FillProperties(img.FillProps);
              imgProps.LineProps = new Torvolio.CyGUI.Drawing.LineProperties(img.LineProps);
              newSymb = new Graphics2D.BaseImage(document, true,
                new Vector3(pts[0]),
                new Vector3(pts[1]),
                new Vector3(pts[2]),
                new Vector3(pts[3]),
                imgProps);
            }
            #endregion
            #region V2DText
            else if (v2do is V2DText)
            {
              V2DText txt2 = v2do as V2DText;
              // Text is rebuilt from its owning BText to keep its text properties; text without
              // such an owner is dropped.
              Torvolio.CyCore.Text.BText bTxt = txt2.Owner as Text.BText;
              if (bTxt == null)
                continue;
              Vector3 pos = new Vector3(txt2.Position);
              newSymb = new Text.BText(document, this[0].View, true, pos, bTxt.TextProps);
            }
            #endregion
            if (newSymb != null)
            {
              // Each new object keeps the source drawing priority, so the stacking order in the
              // copy stays the same.
              newSymb.DrawingPriority = v2do.DrawingPriority;
              newObjectList.Add(newSymb);
            }
          } // while (v2enum.MoveNext())
          IViewMap sourceView = this[0];
          // New objects are inserted after the whole list has been read, outside the enumeration
          // of the source primitives.
          foreach (BaseObject bso in newObjectList)
          {
            document.InsertExclusively(bso, sourceView, Document.UndoMode.None);
          }
        }
      }
    }


    /// <summary>
    /// Initializes from geometric object list.
    /// </summary>
    /// <param name="list">The list.</param>
    private void InitializeFromGeo(Torvolio.CyMath.Collections.Poly2List list)
    {
      if (list == null)
        return;
      IViewMap bswm = this[0];
      if (bswm == null)
        return;
      // Polygons get black continuous outlines with width 0 and an empty fill; lines share the
      // same line properties.
      Graphics2D.Filled2DProperties fProps = new Graphics2D.Filled2DProperties(typeof(Graphics2D.BasePoly),
        0, Graphics2D.Filled2DType.Poly,
        new Torvolio.CyGUI.Drawing.LineProperties(Torvolio.CyGUI.Drawing.LineStyle.Continuous,
        0.0f, System.Drawing.Color.Black),
        new Torvolio.CyGUI.Drawing.FillProperties(Torvolio.CyGUI.Drawing.FillProperties.Empty));
      Graphics2D.Line2DProperties lProps = new Graphics2D.Line2DProperties(typeof(Graphics2D.BaseLine),
        0, fProps.LineProps);
      foreach (Torvolio.CyMath.Geo2D.Poly2 p2 in list)
      {
        BaseObject newSymb = null;
        // Entries with fewer than two points produce no object.
        if (p2.Points.Count == 2)
        {
          newSymb = new Graphics2D.BaseLine(document, true, new Vector3(p2.Points[0]),
            new Vector3(p2.Points[1]), lProps);
        }
        else if (p2.Points.Count > 2)
        {
          Geo3D.Poly3 pN3d = new Geo3D.Poly3(p2);
          newSymb = new Graphics2D.BasePoly(document, true, pN3d, fProps);
        }
        if (newSymb != null)
        {
          document.InsertExclusively(newSymb, bswm, Document.UndoMode.None);
        }
      }

    }

    #endregion
  } // class ViewManGraphics
}
