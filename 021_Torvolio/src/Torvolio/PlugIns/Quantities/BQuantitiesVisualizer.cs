/*
 * Turns the quantity results of objects inside the selected foils into drawing elements flagged
 * PreviewAndDeleteWhenReady for 2D views, and into a scene graph for 3D views. Settings come from
 * one QuantitiesVisualizerProperties copy kept in objectProps and read back through
 * VisualizerProps. Its text settings also produce the font shared by the 2D labels and by
 * CalculateTextDimensions, so UpdateLocalData must run whenever those settings are created,
 * applied or deserialized. Both insert methods walk visibility, then foil, then child object, and
 * ask each matching child for length, area or volume results using the visibility's Params.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CySolid;

namespace Torvolio.PlugIns.Quantities
{
  [Serializable()]
  public class BQuantitiesVisualizer : BaseObject
  {
    /// <summary>
    /// Z position for filled dissected area pieces in 2D, one below the 20 used for labels.
    /// </summary>
    private static readonly int vAreaZPosition = 19;
    private static readonly int textZPosition = 20;
    /// <summary>
    /// AreaColor is the fill for undissected areas in 3D and also seeds the 2D hatch fill below.
    /// </summary>
    private static readonly Color AreaColor = Color.LightBlue;
    private static readonly Color VolumeColor = Color.LightGreen;
    /// <summary>
    /// UpdateLocalData creates this from AreaFormulaTextData and disposes it when replacing it;
    /// Dispose also releases it. Every 2D label and every text measurement uses it.
    /// </summary>
    private System.Drawing.Font font;

    /// <summary>
    /// One generator shared by all instances, so each call to the colour helpers yields a fresh
    /// colour.
    /// </summary>
    private static readonly Random rnd = new Random();

    /// <summary>
    /// Thin light blue outline for length polygons and segments in 2D.
    /// </summary>
    private static readonly LineProperties vAreaLineProperties = new LineProperties(0.35f,Color.LightBlue);
    /// <summary>
    /// Outline for area polygons; dissected pieces copy vAreaHatchFillProperties and change only
    /// its fill colour.
    /// </summary>
    private static readonly LineProperties sectionAreaLineProperties = new LineProperties(0,Color.Black);
    private static readonly HatchFillProperties vAreaHatchFillProperties = new HatchFillProperties(FillStyle.ByColor,AreaColor);
	

    /// <summary>
    /// Stores its own clone of the given properties, so later edits to the caller's object do not
    /// reach this visualizer; the font is then built from that clone.
    /// </summary>
    public BQuantitiesVisualizer(Document doc, QuantitiesVisualizerProperties properties)
      : base(doc)
    {
      QuantitiesVisualizerProperties localProperties = (QuantitiesVisualizerProperties)properties.Clone();
      objectProps.Add(localProperties);

      UpdateLocalData();

      drawingPriority = 20;
    }

    /// <summary>
    /// Copy constructor used by Clone and CloneUndo; the font is not shared but rebuilt from
    /// whatever properties VisualizerProps finds after the base copy.
    /// </summary>
    public BQuantitiesVisualizer(BQuantitiesVisualizer source)
      : base(source)
    {
      UpdateLocalData();
    }

    /// <summary>
    /// Leaves font null; OnDeserialization creates it once the object graph is complete.
    /// </summary>
    protected BQuantitiesVisualizer(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
      : base(info, context)
    {
      // empty
    }

    #region Internal

    /// <summary>
    /// Lets Dispose run its body once only, so repeated calls neither dispose the font twice nor
    /// repeat base disposal.
    /// </summary>
    private bool m_bIsDisposed = false;

    /// <summary>
    /// releases resources
    /// </summary>
    /// <param name="disposing"></param>
    protected override void Dispose(bool disposing)
    {
      if (!m_bIsDisposed)
      {
        try
        {
          // The font is released only on explicit disposal and left alone during finalization.
          if (disposing && font != null)
          {
            font.Dispose();
            font = null;
          }

          m_bIsDisposed = true;
        }
        finally
        {
          // In finally so the base class is released even if disposing the font throws.
          base.Dispose(disposing);
        }
      }
    }

    #endregion

    #region BaseObject

    /// <summary>
    /// indicates whether the base object can be modified by the specified modification 
    /// </summary>
    /// <param name="modification"></param>
    /// <returns></returns>
    override public bool IsMutableBy(Modifications modification)
    {
      // No modification applies to this object.
      return false;
    }

    /// <summary>
    /// must return true, when the base object is pale in the specified viewMap
    /// </summary>
    /// <param name="viewMap"></param>
    /// <returns></returns>
    override public bool IsPale(IViewMap viewMap)
    {
      return false;
    }

    /// <summary>
    /// updates itself, if something was modified
    /// </summary>
    /// <param name="eventArgs"></param>
    override public void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      // empty
    }

    /// <summary>
    /// After new data is applied, the settings are copied into
    /// Quantities.DefaultVisualizerProperties, the dissection settings refreshed and listeners
    /// notified. The font is then rebuilt, since AreaFormulaTextData may have changed.
    /// </summary>
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      base.OnAppliedData(eventArgs);

      QuantitiesVisualizerProperties filteredProps = VisualizerProps;
      if (filteredProps != null)
      {
        filteredProps.CopyValuesTo(Quantities.DefaultVisualizerProperties);
        filteredProps.UpdateDissectionSettings();
        filteredProps.OnChanged(EventArgs.Empty);
      }

      UpdateLocalData();
    }

    #endregion

    /// <summary>
    /// Draws length and area results; volume visibilities add nothing in 2D. In top views and
    /// sections a visibility needs the matching draw flag, while other 2D view kinds check no flag.
    /// </summary>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      QuantitiesVisualizerProperties visualizerProperties = VisualizerProps;

      if (visualizerProperties == null)
      {
        return;
      }

      // Only entries that are BFoil are used, and their child objects are the ones measured.
      BaseObjectCollList foils = visualizerProperties.GetSelectedWallAssociateObject();

      foreach (QuantitiesVisibility visibility in visualizerProperties.Visibilities)
      {
        if (visibility.Visible == false)
        {
          continue;
        }

        if (viewMan is ViewManTopView)
        {
          if (FlagSet.AnyFlagsSet(visibility.DrawFlags, QuantitiesVisibility.DrawingFlags.DrawInTopViews) == false) { continue; }
        }
        else if (viewMan is ViewManSection)
        {
          if (FlagSet.AnyFlagsSet(visibility.DrawFlags, QuantitiesVisibility.DrawingFlags.DrawInSections) == false) { continue; }
        }

        foreach (IBaseObject obj in foils)
        {
          BFoil foil = obj as BFoil;
          if (foil == null)
          {
            continue;
          }
          
          foreach (IBaseObject childObject in foil.BaseObjectList)
          {
            // Accepts exact matches and subclasses, so a visibility for a base type also covers
            // derived object types.
            Type childType = childObject.GetType();
            if (childType != visibility.BaseObjectType)
            {
              if (childType.IsSubclassOf(visibility.BaseObjectType) == false)
              {
                continue;
              }
            }
            switch (visibility.QuantitiesType)
            {
              case QuantitiesType.Volume:
                break;

              case QuantitiesType.Length:
                ILengthProvider lp = childObject as ILengthProvider;
                if (lp != null)
                {
                  LengthResult res = lp.GetLengthResult(visibility.Params);
                  if (res != null)
                  {
                    foreach (Poly3 poly in res.Polygons)
                    {
                      // A two-point result is drawn as one segment; longer polygons are drawn as
                      // unfilled outlines.
                      if (poly.PointCount == 2)
                      {
                        viewMan.InsertLineSegment(this, poly.Points[0], poly.Points[1], vAreaLineProperties, V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady, 20);
                      }
                      else
                      {
                        viewMan.InsertPoly3Ex(this, new Poly3Ex(poly), vAreaLineProperties, HatchFillProperties.Empty, V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady, 20);
                      }

                      double textWidth = 0;
                      double textHeight = 0;

                      string textToInsert;
                      // Uses the configured length unit; without one it falls back to metres with
                      // two decimals, e.g. 3.456 becomes "3.46 m".
                      Unit unit = Torvolio.CyCore.Application.Settings.Unit.Units[(int)UnitType.Length];
                      if (unit != null)
                      {
                        textToInsert = unit.FormatValue(poly.Length, true);
                      }
                      else
                      {
                        textToInsert = string.Format("{0:##0.00} m", poly.Length);
                      }

                      // The label box is measured first and passed to InsertText with the text,
                      // which sits at the polygon's center.
                      CalculateTextDimensions(textToInsert, viewMan.View, visualizerProperties.AreaFormulaTextData, ref textWidth, ref textHeight);

                      viewMan.InsertText(this, poly.GetCenter(), textToInsert, font, textWidth, textHeight,
                        visualizerProperties.AreaFormulaTextData, V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady,
                        textZPosition);
                    }
                  }
                }
                break;

              case QuantitiesType.Area:
                IAreaProvider ar = childObject as IAreaProvider;
                if (ar != null)
                {
                  AreaResult res = ar.GetAreaResult(visibility.Params);
                  if (res != null)
                  {
                    if (visualizerProperties.ShowDissectedAreas)
                    {
                      // Each dissected piece gets its own copy of the hatch properties with a
                      // random bluish fill, so neighbouring pieces can be told apart.
                      Poly3List plist = res.DissectionResult.CreatePolygons();
                      foreach (Poly3 poly in plist)
                      {
                        HatchFillProperties hfp = new HatchFillProperties(vAreaHatchFillProperties);
                        hfp.FillColor = CreateRandomColorForVisibleAreaCalculation();
                        viewMan.InsertPoly3(this, poly, sectionAreaLineProperties, hfp, V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady, vAreaZPosition);
                      }

                      if (visualizerProperties.ShowAreaFormula)
                      {
                        foreach (Poly3 poly in plist)
                        {
                          // Only pieces whose Tag carries an AreaResultEntityInfo get a formula
                          // label.
                          AreaResultEntityInfo info = poly.Tag as AreaResultEntityInfo;
                          if (info != null)
                          {
                            double textWidth = 0;
                            double textHeight = 0;

                            // Measures against the view of the first view map, reached by casting
                            // viewMan to ViewMapCollList.
                            CalculateTextDimensions(info.Formula, ((ViewMapCollList)viewMan)[0].View, visualizerProperties.AreaFormulaTextData, ref textWidth, ref textHeight);

                            viewMan.InsertText(this, poly.GetCenter(), info.Formula, font, textWidth, textHeight,
                              visualizerProperties.AreaFormulaTextData, V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady,
                              textZPosition);
                          }
                        }
                      }
                    }
                    else
                    {
                      // Undissected: each result polygon gets the same light blue fill and an area
                      // label at the center of its first contour.
                      foreach (Poly3Ex poly in res.Polygons)
                      {
                        viewMan.InsertPoly3Ex(this, poly, sectionAreaLineProperties, vAreaHatchFillProperties, V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady, 20);

                        double textWidth = 0;
                        double textHeight = 0;

                        string textToInsert;
                        // Same unit fallback as for length, e.g. 12.5 becomes "12.50 m²".
                        Unit unit = Torvolio.CyCore.Application.Settings.Unit.Units[(int)UnitType.Area];
                        if (unit != null)
                        {
                          textToInsert = unit.FormatValue(poly.Area, true);
                        }
                        else
                        {
                          textToInsert = string.Format("{0:##0.00} m²", poly.Area);
                        }

                        CalculateTextDimensions(textToInsert, viewMan.View, visualizerProperties.AreaFormulaTextData, ref textWidth, ref textHeight);

                        viewMan.InsertText(this, poly.Contours[0].GetCenter(), textToInsert, font, textWidth, textHeight,
                          visualizerProperties.AreaFormulaTextData, V2DObjectBehaviorFlags.PreviewAndDeleteWhenReady,
                          textZPosition);
                      }
                    }
                  }
                }
                break;
            }
          }
        }
      }
    }

    /// <summary>
    /// Collects coloured edges, area geometry and volume solids under one group node tagged with
    /// this object's GUID. The node reaches the view only if it received anything; otherwise it is
    /// disposed.
    /// </summary>
    public override void Insert3DRep(ViewMan3D viewMan)
    {
      QuantitiesVisualizerProperties visualizerProperties = VisualizerProps;
      if (visualizerProperties == null)
      {
        return;
      }

      BaseObjectCollList foils = visualizerProperties.GetSelectedWallAssociateObject();

      //create visualization-root-node
      IGroupNode root = SceneManager.CreateGroupNode();
      root.GUID = objectGuid;

      //draw some 3D-symbols
      foreach (QuantitiesVisibility visibility in visualizerProperties.Visibilities)
      {
        // In 3D only the DrawIn3DViews flag counts.
        if (visibility.Visible == false || FlagSet.AnyFlagsSet(visibility.DrawFlags, QuantitiesVisibility.DrawingFlags.DrawIn3DViews) == false)
        {
          continue;
        }
        foreach (IBaseObject obj in foils)
        {
          BFoil foil = obj as BFoil;
          if (foil == null)
          {
            continue;
          }
          foreach (IBaseObject childObject in foil.BaseObjectList)
          {
            Type childType = childObject.GetType();
            if (childType != visibility.BaseObjectType)
            {
              if (childType.IsSubclassOf(visibility.BaseObjectType) == false)
              {
                continue;
              }
            }
            switch (visibility.QuantitiesType)
            {
              case QuantitiesType.Length:
                ILengthProvider lp = childObject as ILengthProvider;
                if (lp == null)
                {
                  // Inside the switch, continue moves on to the next child object.
                  continue;
                }
                LengthResult res = lp.GetLengthResult(visibility.Params);
                if (res == null)
                {
                  continue;
                }
                foreach (Poly3 poly in res.Polygons)
                {
                  // One random colour per polygon, so all its edges share it.
                  Color4 color = new Color4(CreateRandomColorForVisibleAreaCalculation());

                  foreach (Line3 line in poly.GetEdges())
                  {
                    ColoredLine3 l = new ColoredLine3();
                    l.Color = color;
                    l.Line.p1.CopyValuesFrom(line.p1);
                    l.Line.p2.CopyValuesFrom(line.p2);
                    // Finite, unselected segments that are not kept on top, attached to the root.
                    l.Endless = false; l.ParentNode = root; l.StayOnTop = false; l.Selected = false;
                    root.Lines3D.Add(l);
                  }
                }
                break;

              case QuantitiesType.Area:
                IAreaProvider ar = childObject as IAreaProvider;
                if (ar == null)
                {
                  continue;
                }
                AreaResult res2 = ar.GetAreaResult(visibility.Params);
                if (res2 == null)
                {
                  continue;
                }
                if (visualizerProperties.ShowDissectedAreas)
                {
                  foreach(Poly3 poly in res2.DissectionResult.CreatePolygons())
                  {
                    IGeometryNode area = SceneManager.CreateGeometryNode();
                    area.AddPolygon(poly);
                    area.Material = SceneManager.CreateBaseMaterial();
                    area.Material.BaseColor.CopyValuesFrom(CreateRandomColorForVisibleAreaCalculation());
                    area.Material.TwoSided = true;
                    root.AddChild(area);
                  }
                }
                else
                {
                  // All undissected areas of one object go into a single node with the fixed
                  // AreaColor, visible from both sides.
                  IGeometryNode area = SceneManager.CreateGeometryNode();
                  area.AddPolygons(res2.Polygons);
                  area.Material = SceneManager.CreateBaseMaterial();
                  area.Material.BaseColor.CopyValuesFrom(AreaColor);
                  area.Material.TwoSided = true;
                  root.AddChild(area);
                }
                break;

              case QuantitiesType.Volume:
                IVolumeProvider vp = childObject as IVolumeProvider;
                if (vp != null)
                {
                  VolumeResult res3 = vp.GetVolumeResult(visibility.Params);

                  ISceneNode vSolidNode = null;

                  // Nothing is added without a result or a solid; dissected display also needs
                  // res3.Result.
                  if (res3 != null && res3.Solid != null)
                  {
                    if (visualizerProperties.ShowDissectedVolumes && res3.Result != null)
                    {
                      vSolidNode = SceneManager.CreateGroupNode();
                      foreach (Solid solid in res3.Result)
                      {
                        // Null pieces and pieces below VolumeOutputThreshold are dropped: with a
                        // threshold of 0.001, a piece of volume 0.0005 is not shown.
                        if (solid == null || solid.Volume() < visualizerProperties.VolumeOutputThreshold)
                        {
                          continue;
                        }

                        ISceneNode sceneNode = solid.VisualizationObject(null);
                        if (sceneNode != null)
                        {
                          // Random reddish colour per piece, so adjacent pieces differ.
                          sceneNode.Material.BaseColor.CopyValuesFrom(CreateRandomColorForVolumeColoring());
                          vSolidNode.AddChild(sceneNode);
                        }
                      }
                    }
                    else
                    {
                      // The whole solid is shown in the fixed VolumeColor.
                      vSolidNode = res3.Solid.VisualizationObject(null);
                      vSolidNode.Material.BaseColor.CopyValuesFrom(VolumeColor);
                    }
                  }

                  if (vSolidNode != null)
                  {
                    root.AddChild(vSolidNode);
                  }
                }
                break;
            }
          }
        }
      }

      if (root.ChildCount > 0 || root.Lines3D.Count > 0)
      {
        viewMan.InsertVisualizationObject(this, root);
      }
      else
      {
        SceneManager.DisposeSceneNode(root);
      }
    }

    /// <summary>
    /// A clone is a new object, so it gets a fresh GUID; CloneUndo does not assign one.
    /// </summary>
    public override object Clone()
    {
      BQuantitiesVisualizer clone = new BQuantitiesVisualizer(this);
      clone.objectGuid = Guid.NewGuid();
      return clone;
    }

    public override object CloneUndo()
    {
      return new BQuantitiesVisualizer(this);
    }

    /// <summary>
    /// only necessary if you have overlooked to mark a member as non-serled and you need to initialise it
    /// </summary>
    /// <param name="sender"></param>
    public override void OnDeserialization(object sender)
    {
      base.OnDeserialization(sender);
      
      // Rebuilds the font, which the deserialization constructor leaves unset.
      UpdateLocalData();
    }

    public override string GetTypeName(TypeNameCase nameCase)
    {
      switch (nameCase)
      {
        case TypeNameCase.ToLower:
          // Only the lower-case name comes from the resource string; other cases use the base
          // name.
          return ResourceHelper.GetString("strVisualizerUndoText");

        default:
          return base.GetTypeName(nameCase);
      }
    }

    public QuantitiesVisualizerProperties VisualizerProps
    {
      get
      {
        // Returns the QuantitiesVisualizerProperties entry of objectProps, or null when none is
        // present; every caller here checks for null.
        return this.objectProps.GetTypedObject(typeof(QuantitiesVisualizerProperties)) as QuantitiesVisualizerProperties;
      }
    }

    /// <summary>
    /// Replaces the font from the current text settings, disposing the old one first; without
    /// properties the existing font is kept.
    /// </summary>
    private void UpdateLocalData()
    {
      QuantitiesVisualizerProperties filteredProps = VisualizerProps;
      if (filteredProps == null)
      {
        return;
      }

      if (font != null)
      {
        font.Dispose();
      }
      font = filteredProps.AreaFormulaTextData.CreateFont();
    }

    /// <summary>
    /// Fills textWidth and textHeight with a label's box size, measured with Graphics from the
    /// view's form when it is a visible Form, else from the main MDI form. If neither exists, both
    /// values stay as passed in.
    /// </summary>
    private void CalculateTextDimensions(string txt, IView view, TextData data, ref double textWidth, ref double textHeight)
    {
      Form frm = view as Form;
      if (frm == null || frm.Visible == false)
      {
        frm = Torvolio.CyCore.Application.MDIForm;
      }
      if (frm != null)
      {
        Graphics g = frm.CreateGraphics();

        double aH = 1;

        V2DText.GetTextBoxDIN(g, font, V2DText.GetOutputText(txt, view.Document, view), ref textWidth, ref textHeight, ref aH, false);

        g.Dispose();
        // Scaled text keeps the measured aspect ratio but takes its width from aH times the world
        // height. For example, a measured 40 by 10 gives a ratio of 4; with aH 2 and WorldHeight
        // 0.5 the box becomes 1.0 by 0.25.
        if (data.Scaled)
        {
          double modfac = textWidth / textHeight;
          textWidth = aH * data.WorldHeight;
          textHeight = textWidth / modfac;
        }
        else
        {
          // An unscaled text keeps its size on paper: the plan's scale makes world units of it.
          double scale = ((ViewMan2D)view.ViewMap.ViewMan).Scale;
          textWidth *= scale;
          textHeight *= scale;
        }
      }
    }

    #region Color generation methods

    /// <summary>
    /// Red and green range from 50 to 249 and blue is fixed at 255, giving varied light bluish
    /// tones.
    /// </summary>
    private static Color CreateRandomColorForVisibleAreaCalculation()
    {
      return Color.FromArgb(rnd.Next(50, 250), rnd.Next(50, 250), 255);
    }

    /// <summary>
    /// Red is fixed at 255 and green and blue range from 50 to 249, giving reddish tones for volume
    /// pieces.
    /// </summary>
    private static Color CreateRandomColorForVolumeColoring()
    {
      return Color.FromArgb(255, rnd.Next(50, 250), rnd.Next(50, 250));
    }

    #endregion
  }
}
