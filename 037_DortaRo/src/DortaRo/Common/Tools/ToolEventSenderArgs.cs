/*
 * Provides the interactive tools that pick elements and planes in 2D and 3D views.
 * TorvolioToolNestable wraps the base tool lifecycle in events whose payload is a
 * ToolEventSenderArgs, and it offers snapping helpers that turn the current snap data or cursor
 * position into a bar element, an NC element or a PlanePN. TorvolioToolRectOnPlane collects a
 * reference plane and then two corner points. TorvolioToolSelectElements builds selectedObj from
 * picks that go through SnapNcEleComponents. The type filter (selTypeList), SelectionCount and
 * ShiftSelectionActive are shared state: the key handlers set ShiftSelectionActive, and
 * TransferPoint passes it to AddSelectedObject.
 */
using System;
using ResourceHelper = Torvolio.PlugIns.RoofConsEx.ResourceHelper;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using DortaRo.Elements;
using DortaRo.Elements.BarElements;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.PlugIns.RoofConsEx;
using Application = Torvolio.CyCore.Application;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace DortaRo.Common.Tools
{   
   /// <summary>
   /// Carries one untyped payload with each tool event; the lifecycle events in this file pass
   /// null, while the selection event passes the picked object.
   /// </summary>
   public class ToolEventSenderArgs
    {
      public object data = null;
      public ToolEventSenderArgs(object data)
      {
         this.data = data;
      }
    }

    public class TorvolioToolNestable : Tool
    {
       public bool IsCursor
       {
          get { return isCursor; }
          set { isCursor = value; }
       }
       private bool isCursor = true;
       /// <summary>
       /// Each event has its own delegate type with the same signature, and the raising code in
       /// this file passes the tool itself as sender.
       /// </summary>
       public delegate void OnFinishEventHandler(object sender, ToolEventSenderArgs args);
       public event OnFinishEventHandler onFinish;
       public delegate void OnActivateEventHandler(object sender, ToolEventSenderArgs args);
       public event OnActivateEventHandler onActivate;
       public delegate void OnDeactivateEventHandler(object sender, ToolEventSenderArgs args);
       public event OnDeactivateEventHandler onDeactivate;
       public delegate void OnDataReceivedEventHandler(object sender, ToolEventSenderArgs args);
       public event OnDataReceivedEventHandler onDataReceived;
       public delegate void OnSelectedObjectEventHandler(object sender, ToolEventSenderArgs args);
       public event OnSelectedObjectEventHandler OnSelectedObject;

       private TorvolioToolNestable parent = null; 
       public int SelectionCount
       {
          get { return selectionCount; }
          set { selectionCount = value; }
       }

       public bool ShiftSelectionActive
       {
          get { return shiftSelectionActive; }
          set { shiftSelectionActive = value; }
       }
       private bool shiftSelectionActive = false;
       /// <summary>
       /// SelectionCount 0 means no limit (EndlessSelection is true), 1 means single selection
       /// (MultiSelect is false), and any other value, negatives included, counts as
       /// multi-selection with that many slots.
       /// </summary>
       private int selectionCount = 0;

       /// <summary>
       /// True for every SelectionCount except 1; for example, 0 and 3 both give true.
       /// </summary>
       protected bool MultiSelect
       {
          get
          {
              if (SelectionCount == 1)
              {
                  return false;
              }

              return true;
          }
       }

       /// <summary>
       /// Reports the unlimited case: true only when SelectionCount is exactly 0.
       /// </summary>
       internal bool EndlessSelection
       {
          get
          {
              if (SelectionCount == 0)
              {
                  return true;
              }

              return false;
          }
       }
       private int step = 0;
       public int Step
       {
          get { return step; }
          set { step = value; }
       }
       public TorvolioToolNestable Parent
       {
          get { return parent; }
          set { parent = value; }
       }

       protected TypeList SelTypeList
       {
          get { return selTypeList; }
       }
       /// <summary>
       /// A null list means no type filter, and each snapping helper then falls back to its own
       /// default element test.
       /// </summary>
       private TypeList selTypeList = null;
       public Tool CalledTool
         {
            get { return calledTool; }
            set { calledTool = value; }
         }
       private Tool calledTool = null;
       /// <summary>
       /// Copies the given types into a fresh TypeList, so adding types to the caller's list
       /// afterwards does not change filtering here. It overwrites the flags with autoRedraw only
       /// and lets points leave the working plane.
       /// </summary>
       public TorvolioToolNestable(Document doc, BFoil foil, String undoText, Tool calledTool, Cursor cursor, TypeList SelObjTypeList)
      :base (doc, foil, undoText, cursor, ExclusiveMode.Exclusive)
      {
         this.calledTool = calledTool;
         if (SelObjTypeList != null)
         {
            this.selTypeList = new TypeList();
            foreach (System.Type t in SelObjTypeList)
            {
               this.selTypeList.Add(t);
            }
         }
         flags = Tool.ToolFlags.autoRedraw;
         this.restrictToWorkingPlane = false;
      }

      /// <summary>
      /// This overload leaves calledTool and selTypeList null and does not touch the base flags, so
      /// its snapping runs unfiltered.
      /// </summary>
      public TorvolioToolNestable(Document doc, BFoil foil, String undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
         : base(doc, foil, undoText, cursor, exclusiveMode)
      {
      }

       /// <summary>
       /// Public so that code outside the tool can raise the selection event; it does nothing when
       /// no handler is attached.
       /// </summary>
       public void FireOnSelectedObject(object sender, ToolEventSenderArgs args)
       {
          if (OnSelectedObject != null) OnSelectedObject(sender, args);
       }

       /// <summary>
       /// Each Fire helper logs a warning and returns when nobody has subscribed, so a missing
       /// handler shows up in the log instead of as a null reference.
       /// </summary>
       private void FireOnFinish(object a, ToolEventSenderArgs b)
       {
          if (onFinish == null)
          {
             Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Warning);
             return;
          }
          onFinish(a, b);
       }

       private void FireOnActivate(object a, ToolEventSenderArgs b)
       {
          if (onActivate == null)
          {
             Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Warning);
             return;
          }
          onActivate(a, b);
       }

       private void FireOnDeactivate(object a, ToolEventSenderArgs b)
       {
          if (onDeactivate == null)
          {
             Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Warning);
             return;
          }
          onDeactivate(a, b);
       }

       private void FireOnDataReceived(object a, ToolEventSenderArgs b)
       {
          if (onDataReceived == null)
          {
             Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Warning);
             return;
          }
          onDataReceived(a, b);
       }

       /// <summary>
       /// Resolves the cursor position to a bar element. With 3D snap data in a 3D view, it returns
       /// the first snapped object whose root GUID maps to an IBarNcBaseElement accepted by
       /// selTypeList, or null if none is accepted. In every other case it asks the active 2D view
       /// map for the objects under the point.
       /// </summary>
       public FenviVan.MelvaTix.Elements.IBarNcBaseElement SnapBarComponents(Vector3 point)
       {
          try
          {
             SnapInfo snapInfo = this.snapInfo;

             // When there is no snap data, or the view is not 3D, control falls through to the 2D
             // detection below instead of returning.
             if (snapInfo != null && snapInfo.Count > 0 && CurrentViewMap is ViewMap3D)
             {
                foreach (SnapData sp in snapInfo)
                {
                   if (sp.SnapObject3D != null)
                   {
                      FenviVan.MelvaTix.Elements.IBarNcBaseElement iE = Document.FindBaseObjectByGuid(sp.SnapObject3D.Root.GUID) as FenviVan.MelvaTix.Elements.IBarNcBaseElement;
                      if (iE != null)
                      {
                         if (this.selTypeList == null) return iE;
                         if (this.selTypeList.IndexOf(iE.GetType()) >= 0) return iE;
                      }
                   }
                }
                return null;
             }
             // This uses Application.ActiveViewMap, not CurrentViewMap, so a non-2D active view
             // returns null here.
             ViewMap2D viewmap2d = Application.ActiveViewMap as ViewMap2D;
             if (viewmap2d == null) return null;

             ObjectDetectionArgs odArgs = new ObjectDetectionArgs();
             if (this.selTypeList != null)
             {
                foreach (System.Type t in this.selTypeList)
                {
                   odArgs.IncludeTypes.Add(t);
                }
             }
             else
             {
                // Without a filter, null detection args are passed and the result list is scanned
                // for the first bar element. With a filter, the first hit is taken as-is and cast,
                // giving null if it is not a bar element.
                odArgs = null;
             }
             BaseObjectCollList boList = viewmap2d.ObjectsUnderCursor(point, odArgs);
             if (boList != null)
             {
                if (odArgs == null)
                {
                   foreach (Object o in boList)
                   {
                      if (o is FenviVan.MelvaTix.Elements.IBarNcBaseElement) return o as FenviVan.MelvaTix.Elements.IBarNcBaseElement;
                   }
                }
                else
                {
                   return boList[0] as FenviVan.MelvaTix.Elements.IBarNcBaseElement;
                }
             }
             return null;
          }
          catch (Exception ex)
          {
             // Any exception in the lookup is logged at debug level with only its stack trace, and
             // the caller receives null.
             Logging.Log(this, ex.StackTrace, LoggingType.Debug);
          }
          return null;
       }

       /// <summary>
       /// Same flow as SnapBarComponents, but for INcElement. On the 2D path detection args are
       /// always passed, limited to BarNcBaseElement when there is no filter, and the first hit is
       /// cast to INcElement.
       /// </summary>
       public global::DortaRo.Elements.INcElement SnapNcEleComponents(Vector3 point)
       {
           try
           {
               SnapInfo snapInfo = this.snapInfo;

               if (snapInfo != null && snapInfo.Count > 0 && CurrentViewMap is ViewMap3D)
               {
                   foreach (SnapData sp in snapInfo)
                   {
                       if (sp.SnapObject3D != null)
                       {
                           INcElement iE = Document.FindBaseObjectByGuid(sp.SnapObject3D.Root.GUID) as INcElement;
                           if (iE != null)
                           {
                               if (this.selTypeList == null) return iE;
                               if (this.selTypeList.IndexOf(iE.GetType()) >= 0) return iE;
                           }
                       }
                   }
                   return null;
               }
               ViewMap2D viewmap2d = Application.ActiveViewMap as ViewMap2D;
               if (viewmap2d == null) return null;

               ObjectDetectionArgs odArgs = new ObjectDetectionArgs();
               if (this.selTypeList == null)
               {
                   odArgs.IncludeTypes.Add(typeof(BarNcBaseElement));
               }
               else
               {
                   foreach (System.Type t in this.selTypeList)
                   {
                       odArgs.IncludeTypes.Add(t);
                   }
               }
               BaseObjectCollList boList = viewmap2d.ObjectsUnderCursor(point, odArgs);
               if (boList != null)
               {
                   return boList[0] as INcElement;
               }
               return null;
           }
           catch (Exception ex)
           {
               Logging.Log(this, ex.StackTrace, LoggingType.Debug);
           }
           return null;
       }
       /// <summary>
       /// Derives a plane from the snap data. In a 2D view it uses the first snap line, converted
       /// to world coordinates, and builds a plane through its start whose normal is the cross
       /// product of the line direction and the view ray, so the plane holds both the line and the
       /// view direction. In 3D the first entry with a snap plane, or the first resolvable guide,
       /// wins.
       /// </summary>
       public virtual PlanePN SnapPlanePN(out Object parentObj)
       {
          parentObj = null;
          try
          {
             SnapInfo snapInfo = this.snapInfo;
             if (snapInfo == null) return null;
             if (snapInfo.ViewMap is ViewMap2D)
             {
                foreach (SnapData sp in snapInfo)
                {
                   if (sp.SnapLine != null)
                   {
                      Point p = this.CurrentViewMap.WCtoDC(this.currentPoint);
                      Ray r = (this.CurrentViewMap as ViewMapGeo).GetViewRay(p);
                      ViewMan2D vm2d = snapInfo.ViewMap.ViewMan as ViewMan2D;
                      if (vm2d == null) return null;
                      Line3 l3 = new Line3(new Vector3(sp.SnapLine.p1), new Vector3(sp.SnapLine.p2));
                      Line3 l3_ = vm2d.ViewManCtoWC(l3);
                      Vector3 rot45a = null;
                      Vector3 d = Vector3.Normalize(l3_.p2 - l3_.p1);

                      if (rot45a == null) rot45a = Vector3.CrossProduct(d, r.direction);
                      // The world-space line is handed back as the parent object for the 2D case.
                      parentObj = l3_;
                      return new PlanePN(l3_.p1, rot45a, sp);
                   }
                }
                return null;
             }
             foreach (SnapData sp in snapInfo)
             {
                if (sp.SnapPlane != null)
                {
                   Vector3 pn = sp.SnapPlane.Normal.Clone() as Vector3;
                   Vector3 p1 = sp.SnapPointWC.Clone() as Vector3;
                   if (sp.SnapObject3D != null)
                   {
                      // The parent is looked up through the root GUID of the snapped object and
                      // stays null when the lookup is not a BaseObject.
                      parentObj = Document.FindBaseObjectByGuid(sp.SnapObject3D.Root.GUID) as BaseObject;
                   }
                   return new PlanePN(p1, pn, sp);
                }
                else if (sp.SnapObject3D != null)
                {
                   // Guides are looked up by the snapped object's own GUID, not its root. Entries
                   // that do not resolve to a BGuide3D are skipped, and the loop continues.
                   Torvolio.CyCore.Guides.BGuide3D guide = this.Document.FindBaseObjectByGuid(sp.SnapObject3D.GUID) as Torvolio.CyCore.Guides.BGuide3D;
                   if (guide != null)
                   {
                      Vector3 p1 = Vector3.Normalize(guide.P2 - guide.P1);
                      Vector3 rot45a = null;
                      // The normal is perpendicular to the guide direction. Without a reference
                      // plane, the direction is rotated 90 degrees in XY: a guide from (0,0,0) to
                      // (2,0,0) has direction (1,0,0), which gives normal (0,1,0).
                      if (guide.ReferencePlane != null) rot45a = Vector3.CrossProduct(p1, guide.ReferencePlane.Normal);
                      else
                      {
                         rot45a = new Vector3(-p1.y, p1.x, 0);
                         if (rot45a.Length > 0.00001) rot45a.Normalize();
                         else rot45a = null;
                      }
                      // A vertical guide, for example with direction (0,0,1), yields (0,0,0) in
                      // XY, which is below the 0.00001 length limit, so no plane is returned.
                      if (rot45a == null) return null;
                      parentObj = guide;
                      return new PlanePN(guide.P1, rot45a, sp);
                   }
                }
             }
             return null;
          }
          catch (Exception ex)
          {
             Logging.Log(this, ex.StackTrace, LoggingType.Debug);
          }
          return null;
       }

       /// <summary>
       /// Empty hook that derived tools can override to react when a sub-tool is canceled.
       /// </summary>
       public virtual void SubToolCanceled()
       {

       }
       /// <summary>
       /// Checks if the point is inside a plane. If yes -> Cursor turns magenta.
       /// </summary>
       /// <param name="point">Current cursor point;</param>
       /// <returns></returns>
       public virtual bool IsPlaneExsisting(Vector3 point) 
       {
          return false;
       }
       /// <summary>
       /// Creates an arrow in the form  of 4 triangles
       /// </summary>
       /// <param name="l3">LineStart of Arrow and ArrowDirection</param>
       /// <param name="plane">Plane in which View the Arrow will be seen</param>
       /// <param name="point">Current point, needed for the plane's point.</param>
       /// <returns></returns>
       protected Triangle3List CreateTrianglesFromLine(Line3 l3, PlanePN plane, Vector3 point)
       {
          // Builds a local frame at the foot of the perpendicular from point onto the line: x runs
          // along the line, y is the cross product of the line direction and the plane normal, and
          // z is the plane normal. An extra RotationX is then applied before the triangles are
          // transformed.
          Triangle3List trilist = new Triangle3List();
          Vector3 start = l3.PerpendicularPoint(point);
          Vector3 arrowDir = Vector3.Normalize(l3.p2 - l3.p1);
          Vector3 arrowsize = Vector3.CrossProduct(arrowDir, plane.Normal);
          Matrix4 arrowTransMatrix = new Matrix4();
          arrowTransMatrix.SetCoordinateSystem(start, arrowDir, arrowsize, plane.Normal);
          arrowTransMatrix = Matrix4.RotationX(0, 1) * arrowTransMatrix;
          // In local coordinates all four triangles lie in y = 0 and cover the 4 by 0.5 rectangle
          // from x -2 to 2 and z -0.25 to 0.25. t1 and t2 split it along one diagonal, and t3 and
          // t4 split it along the other.
          Triangle3 t1 = new Triangle3(new Vector3(-2, 0, -0.25), new Vector3(2, 0, -0.25), new Vector3(2, 0, 0.25));
          Triangle3 t2 = new Triangle3(new Vector3(2, 0, 0.25), new Vector3(-2, 0, 0.25), new Vector3(-2, 0, -0.25));
          Triangle3 t3 = new Triangle3(new Vector3(2, 0, 0.25), new Vector3(2, 0, -0.25), new Vector3(-2, 0, 0.25));
          Triangle3 t4 = new Triangle3(new Vector3(-2, 0, 0.25), new Vector3(2, 0, -0.25), new Vector3(-2, 0, -0.25));
          t1.Transform(arrowTransMatrix);
          t2.Transform(arrowTransMatrix);
          t3.Transform(arrowTransMatrix);
          t4.Transform(arrowTransMatrix);
          trilist.Add(t1);
          trilist.Add(t2);
          trilist.Add(t3);
          trilist.Add(t4);
          return trilist;
       }
       /// <summary>
       /// In a 3D view it takes the first snap entry with a plane and intersects the view ray
       /// through currentPoint with that plane. It then moves the result distanceInViewdirection
       /// along the normalized ray direction; a distance of 0 returns the intersection itself.
       /// </summary>
       protected Vector3 GetInterPoint(double distanceInViewdirection)
       {
          SnapInfo snapInfo = this.snapInfo;
          if (snapInfo != null && snapInfo.ViewMap is ViewMap3D)
          {
             for (int i = 0;i<snapInfo.Count;i++)
             {
                if (snapInfo[i].SnapPlane != null)
                {
                   Vector3 pn = snapInfo[i].SnapPlane.Normal.Clone() as Vector3;
                   PlanePN interPlane = new PlanePN(snapInfo[i].SnapPointWC.Clone() as Vector3, pn);
                   Point p = this.CurrentViewMap.WCtoDC(this.currentPoint);
                   Ray r = (this.CurrentViewMap as ViewMapGeo).GetViewRay(p);
                   Vector3 interPoint = interPlane.Intersection(r.origin, r.origin + r.direction);
                   // If the ray gives no intersection, a copy of currentPoint is returned, as in
                   // the 2D and no-plane cases.
                   if (interPoint != null) return interPoint + Vector3.Normalize(r.direction) * distanceInViewdirection;
                   else return new Vector3(currentPoint);

                }
             }
          }
          return new Vector3(currentPoint);
       }
       #region Events

       public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
       {
          base.ModifyCursorOnReplace(viewMap);
          Trace.WriteLine("ToolNestable.ModifyCursorOnReplace");
       }

       /// <summary>
       /// The base Finish runs first, and onFinish is raised only for a finish that was not
       /// aborted; Menu_BarSelectionEnd calls Finish(true), so that path never raises it.
       /// </summary>
       public override Result Finish(Boolean aborted)
       {
          Result result = base.Finish(aborted);
          if (!aborted)
          {
             ToolEventSenderArgs args = new ToolEventSenderArgs(null);
             this.FireOnFinish(this, args);
          }
          return result;
       }
       /// <summary>
       /// The base activation runs before subscribers are notified, and the same order holds for
       /// deactivation and data receipt.
       /// </summary>
       public override void OnActivate()
       {
          base.OnActivate();
          ToolEventSenderArgs args = new ToolEventSenderArgs(null);
          this.FireOnActivate(this, args);
       }

       public override void OnDeactivate(Result result)
       {
          base.OnDeactivate(result);
          ToolEventSenderArgs args = new ToolEventSenderArgs(null);
          this.FireOnDeactivate(this, args);
       }

       public override void OnDataReceived(Result result)
       {
          base.OnDataReceived(result);
          ToolEventSenderArgs args = new ToolEventSenderArgs(null);
          this.FireOnDataReceived(this, args);
       }

       /// <summary>
       /// Does not call the base handler; leaving the view is simply reported as OK.
       /// </summary>
       public override Result OnMouseLeave(object sender, System.EventArgs e, IViewMapGeo viewMap)
       {
          return Result.OK;
       }

       /// <summary>
       /// Refreshes every view for the cursor position before the base mouse-up handling runs.
       /// </summary>
       public override Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
       {
          base.UpdateAllViews(ViewUpdateReason.CursorPosition);
          return base.OnMouseUp(sender, e, viewMap, contextMenu);
       }

       /// <summary>
       /// Makes this tool the resulting object and returns leaveObject; callers either return that
       /// result from a handler or pass it to ToolStack.Pop.
       /// </summary>
       protected Result LeaveObject()
       {
          this.ResultingObject = this;
          return Result.leaveObject;
       }
       #endregion
    }
    #region RectOnPlane
    /// <summary>
    /// Collects the input in three transfers. The first sets the reference plane, the second stores
    /// P1 and switches the cursor to crosswire plus rectangle, and the third stores P2 and
    /// finishes. Which branch runs depends on Referenceplane and Count after the base transfer.
    /// </summary>
    public class TorvolioToolRectOnPlane : TorvolioTool3dUniversal
    {
       public TorvolioToolRectOnPlane(Document doc, BFoil foil, String undoText, Cursor cursor)
         : base(doc, foil, undoText, cursor, ExclusiveMode.NotExclusive, ToolPolygon.PolyType.Open)
       {
          restrictToWorkingPlane = false;
          referencePlane = null;
       }

       protected override Result TransferPoint(Vector3 point)
       {
          base.TransferPoint(point);
          if (Referenceplane == null)
          {
             SetReferencePlane(point);
             // The cursor flags are reset to none before the new set is assigned.
             UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.none;
             UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.crosswire;
          }
          else if (Count == 1)
          {
             P1 = new Vector3(targetPoint);
             UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.none;
             UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.crosswire | Cursor3dUniversalFlags.rect;
          }
          else if (Count > 1)
          {
             P2 = new Vector3(targetPoint);
             return Result.finished;
          }
          return Result.OK;
       }
       /// <summary>
       /// Replaces the base status text with the plane prompt only while no reference plane has
       /// been set.
       /// </summary>
       public override void SetStatusbarText()
       {
          base.SetStatusbarText();
          if (referencePlane == null)
             Application.StatusbarText = ResourceHelper.GetString("strEnterPlane");
       }
    }

    #endregion
    #region SelObjects
    public class TorvolioToolSelectElements : TorvolioToolNestable
    {
       /// <summary>
       /// statusText is the prefix of the status line; a non-empty statusTodo replaces the default
       /// selection prompt.
       /// </summary>
       public string statusText = "";
       public string statusTodo = "";
       /// <summary>
       /// Holds the current selection; AddSelectedObject keeps it in step with the highlighted
       /// objects, and Escape empties it.
       /// </summary>
       public BaseObjectCollList selectedObj = new BaseObjectCollList();
       public TorvolioToolSelectElements(Document doc, BFoil foil, Tool calledTool, String undoText, Cursor cursor, TypeList selTypeList)
       :base(doc,foil,undoText,calledTool,cursor,selTypeList)
       {
          this.flags = ToolFlags.autoRedraw;
       }

       /// <summary>
       /// Return leaves the tool at once with this tool as the result, and Shift in multi mode is
       /// consumed. Neither of these calls the base handler; every other key, Escape included,
       /// reaches it.
       /// </summary>
       public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
       {
          if (e.KeyCode == Keys.Return)
          {
             return LeaveObject();
          }
          else if (e.KeyCode == Keys.ShiftKey)
          {
             if (this.MultiSelect == true)
             {
                // Shift enables additive picking only when more than one element may be selected.
                // Releasing Shift clears it again.
                this.ShiftSelectionActive = true;
                return Result.OK;
             }
          }
          else if (e.KeyCode == Keys.Escape)
          {
             // The objects are un-highlighted before the list is cleared, because deselection
             // works from the list contents. The calling tool is then deactivated with cancel.
             TorvolioTool3dUniversal.DeSelectObjects(true, document, selectedObj);
             this.selectedObj.Clear();
             Tool tool = CalledTool;
             if (tool != null)
             {
                CalledTool.OnDeactivate(Result.cancel);
             }
          }
          return base.OnKeyDown(sender, e, viewMap);
       }

       public override Result OnKeyUp(object sender, KeyEventArgs e, IViewMapGeo viewMap)
       {
          if (e.KeyCode == Keys.ShiftKey)
          {
             this.ShiftSelectionActive = false;
          }
          return base.OnKeyUp(sender, e, viewMap);
       }
       /// <summary>
       /// The base handler runs first, and its result is discarded because this always returns OK.
       /// A right-click with a supplied menu stores it and lets FillMenu populate it.
       /// </summary>
       public override Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
       {
          base.OnMouseUp(sender, e, viewMap, contextMenu);

          if (e.Button == MouseButtons.Right)
          {
             if (contextMenu != null)
             {
                menu = contextMenu;
                FillMenu();
             }
          }
          return Result.OK;
       }

	   public override void Menu_ExitClick(object sender, EventArgs e)
       {
          base.Menu_ExitClick(sender, e);
          // After the base exit handling, the tool is popped off the document's tool stack with
          // toolDone.
          this.Document.ToolStack.Pop(Tool.Result.toolDone);
       }

       public void DeSelectObjects(bool updateScreen)
       {
          TorvolioTool3dUniversal.DeSelectObjects(updateScreen, this.Document, this.selectedObj);
       }
       /// <summary>
       /// Selects an element and adds it to a Collection to work with it. 
       /// If multiselect-> all added elements will be worked with. 
       /// If not, just the last selected element is added to the Collection.
       /// </summary>
       /// <param name="multiSelect"></param>
       /// <param name="obj"></param>
       protected void AddSelectedObject(bool multiSelect, BaseObject obj)
       {
          // View updates are accumulated while the selection changes, and the finally block
          // re-enables them only if this call disabled them. All current highlights are cleared
          // first, the list is changed, and then every remaining entry is highlighted in each view
          // manager.
          bool viewManNeedsUpdating = this.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates | ViewManEnableToggleFlags.AccumulateUpdates);
          try
          {
             this.DeSelectObjects(false);
             // Picking an object that is already selected removes it, whatever multiSelect is, and
             // the selection event is still raised for it.
             if (this.selectedObj.IndexOf(obj) >= 0)
             {
                this.selectedObj.Remove(obj);
             }
             else if (this.SelectionCount != 0 ? this.selectedObj.Count >= this.SelectionCount && multiSelect != false : false)
             {
                this.selectedObj.RemoveAt(this.selectedObj.Count - 1);
                this.selectedObj.Add(obj);
             }
             else if (this.SelectionCount == 0 ? multiSelect != false : false)
             {
                this.selectedObj.Add(obj);
             }
             else if (multiSelect)
             {
                this.selectedObj.Add(obj);
             }
             else
             {
                this.selectedObj.Clear();
                this.selectedObj.Add(obj);
             }
             this.FireOnSelectedObject(this, new ToolEventSenderArgs(obj));
             foreach (BaseObject o in this.selectedObj)
             {
                BaseObject obj2 = o;
                foreach (ViewMan vm in this.Document.ViewManContainer)
                {
                   obj2.IsSelected = true;
                   obj2.Select(vm);
                }
             }
          }
          finally
          {
             if (viewManNeedsUpdating)
             {
                this.Document.EnableAllViewMans(true);
             }
          }
       }

    /// <summary>
    /// Snaps an NC element at the point and stores the pick point in its Bough Tag. In a 2D view,
    /// Tag is refined to the intersection of the element's first NC ray with the view ray through
    /// the point, and the plain point is kept when they do not intersect. A pick that finds nothing
    /// still returns OK and changes nothing.
    /// </summary>
    protected override Result TransferPoint(Vector3 point)
         {
            INcElement iE = this.SnapNcEleComponents(point);
            if (iE != null)
            {
                NcBaseNode bough = iE.Bough as NcBaseNode;
                bough.Tag = point.Clone() as Vector3;
                if (this.CurrentViewMap.ViewMan is ViewMan2D)
                {
                    NcPage pg = new NcPage(iE.Bough, 0, false);
                    RayXYZ ncray = pg.GetRay(0, 0);
                    Point p = this.CurrentViewMap.WCtoDC(point);
                    Ray r = (this.CurrentViewMap as ViewMapGeo).GetViewRay(p);
                    RayXYZ r2 = new RayXYZ(false, r.origin, r.direction); 
                    Vector3 insectPoint = RayXYZ.InterSectionTwoRays(ncray, r2);
                    if (insectPoint != null) bough.Tag = insectPoint;
                }
                // ShiftSelectionActive, set by the key handlers, decides between additive and
                // replacing selection.
                this.AddSelectedObject(this.ShiftSelectionActive, iE as BaseObject);
            }
            return Result.OK;
         }

       /// <summary>
       /// Builds the status line as prefix, separator, task, a multi-select hint, and the next-step
       /// prompt. The hint is left out only when SelectionCount is 1.
       /// </summary>
       public override void SetStatusbarText()
       {
          base.SetStatusbarText();
          String todo = "";
          if (statusTodo.Length < 1)
             todo = ResourceHelper.GetString("strStatusSelectElements");
          else
          {
             todo = statusTodo;
          }
          if (SelectionCount == 1)
          {
             Application.StatusbarText = statusText + ResourceHelper.GetString("strStatusSeparator") + todo + ResourceHelper.GetString("strStatusSpace") + ResourceHelper.GetString("strStatusToolNextStep");
          }
          else
          {
             Application.StatusbarText =
                statusText + ResourceHelper.GetString("strStatusSeparator") +
                todo + ResourceHelper.GetString("strStatusSpace") +
                ResourceHelper.GetString("strStatusToolSelectMulti") + ResourceHelper.GetString("strStatusSpace") +
                ResourceHelper.GetString("strStatusToolNextStep");
          }
       }

       /// <summary>
       /// Empty hook, called from right-click handling once menu has been set, for derived tools to
       /// add entries.
       /// </summary>
       public virtual void FillMenu()
       {
       }

       /// <summary>
       /// Does nothing when the selection is empty or there is no tool stack. Otherwise it finishes
       /// as aborted, so onFinish is not raised, and pops with the LeaveObject result, which hands
       /// this tool over as the resulting object.
       /// </summary>
       public void Menu_BarSelectionEnd(object sender, EventArgs e)
       {
          if (this.selectedObj.Count > 0)
          {
             ToolStack stack = this.document.ToolStack;
             if (stack != null)
             {
                this.Finish(true);

                stack.Pop(LeaveObject());
             }
          }
       }
    }
    #endregion
}
