/*
 * Provides a tool base class that can run nested inside other tools and reports its lifecycle
 * through events, plus a small payload wrapper for those events. The overridden activate,
 * deactivate, data-received and finish hooks first run the base tool behaviour and then raise the
 * matching event with a null payload. If an event has no subscriber, an error is logged instead.
 * Helper methods read the current snap results to find a beam-component element, a plane under the
 * cursor, or a point just past a snapped surface, and they work differently in 2D and 3D view
 * maps. LeaveObject makes the tool its own result and returns DATA.
 */
using System;

using System.Text;
using System.Windows.Forms;


using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

using Torvolio.CyCore.Guides;

using Torvolio.CyVisu;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CyGUI;

using FenviVan.MelvaTix.Elements.Beams;

using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Application = Torvolio.CyCore.Application;


namespace FenviVan.MelvaTix.Tools
{
    /// <summary>
    /// Carries an arbitrary payload for the ToolNestable events; every raise in this class passes
    /// null.
    /// </summary>
    public class ToolEventSenderArgs
    {
        public object data;

        public ToolEventSenderArgs(object data)
        {
            this.data = data;
        }
    
    }
}


namespace FenviVan.MelvaTix.Tools
{
    public class ToolNestable : Tool 
    {
        public event OnFinishEventHandler onFinish;
        public event OnActivateEventHandler onActivate;
        public event OnDeactivateEventHandler onDeactivate;
        public event OnDataReceivedEventHandler onDataReceived;
        public event OnSelectedObjectEventHandler OnSelectedObject;
        /// <summary>
        /// Set from outside through Parent; this class never reads it itself.
        /// </summary>
        private ToolNestable parent;
        /// <summary>
        /// Stored for callers and subclasses through Step; nothing in this class changes it.
        /// </summary>
        private Int32 step;
        private bool shiftSelectionActive;
        /// <summary>
        /// Maintained by callers; IsNotSingleSelection and IsSelectionEmpty are derived from it.
        /// </summary>
        private int selectionCount;
        /// <summary>
        /// Defaults to true and is only exposed through IsCursor here.
        /// </summary>
        private bool isCursor = true;
        /// <summary>
        /// Stays null when no list is given, which SnapBeamComponents treats as accepting any
        /// AECNcNodeElement.
        /// </summary>
        private TypeList selObjTypeList;

        /// <summary>
        /// Copies the caller's types into a new private TypeList, so later edits to the passed list
        /// leave the filter unchanged. It also allows the tool while drawing and lets points leave
        /// the working plane.
        /// </summary>
        public ToolNestable(
           Document          doc,
           BFoil             foil,
           String            undoText,
           Cursor            cursor,
           TypeList SelObjTypeList  )
           :
           base(
              doc,
              foil,
              undoText,
              cursor,
              Tool.ExclusiveMode.ExclusiveCooperative)

        {
            if (SelObjTypeList != null)
            {
                selObjTypeList = new TypeList();

                foreach (Type type in SelObjTypeList)
                {
                    selObjTypeList.Add(type);
                }
            }
            this.flags = Tool.ToolFlags.AllowInDraw;
            this.restrictToWorkingPlane = false;
        }

        /// <summary>
        /// Leaves the type filter null and keeps the base flags and working-plane setting; only the
        /// exclusive mode is chosen by the caller.
        /// </summary>
        public ToolNestable(
           Document          doc,
           BFoil             foil,
           String            undoText,
           Cursor            cursor,
           Tool.ExclusiveMode exclusiveMode)
           :
           base(
              doc,
              foil,
              undoText,
              cursor,
              exclusiveMode)
        {
        }

        #region Public Propertie

        public bool IsCursor
        {
            get { return this.isCursor; }
            set { this.isCursor = value; }
        }

        public int SelectionCount 
        {
            get { return this.selectionCount; }
            set { this.selectionCount = value; }
        }

        public bool ShiftSelectionActive
        {
            get { return this.shiftSelectionActive; }
            set { this.shiftSelectionActive = value; }
        }






        /// <summary>
        /// True for every count except exactly one, so an empty selection also counts as not
        /// single.
        /// </summary>
        internal bool IsNotSingleSelection
        {
            get
            {
                if (this.SelectionCount == 1)
                {
                    return false;
                }
                return true;
            }
        }

        internal bool IsSelectionEmpty
        {
            get
            {
                if (this.SelectionCount == 0)
                {
                    return true;
                }
                return false;
            }
        }

        public Int32 Step
        {
            get { return this.step; }
            set { this.step = value; }
        }

        public ToolNestable Parent
        {
            get { return this.parent; }
            set { this.parent = value; }
        }
        #endregion




        /// <summary>
        /// All five events share one signature: the sender is the tool and the args wrap the
        /// payload.
        /// </summary>
        public delegate void OnFinishEventHandler(object sender, ToolEventSenderArgs args);
        public delegate void OnActivateEventHandler(object sender, ToolEventSenderArgs args);
        public delegate void OnDeactivateEventHandler(object sender, ToolEventSenderArgs args);
        public delegate void OnDataReceivedEventHandler(object sender, ToolEventSenderArgs args);
        public delegate void OnSelectedObjectEventHandler(object sender, ToolEventSenderArgs args);


        /// <summary>
        /// Unlike the private raisers below, a missing subscriber is ignored here without logging.
        /// </summary>
        public void FireOnSelectedObject(Object sender, ToolEventSenderArgs args)
        {
            if (OnSelectedObject != null)
                OnSelectedObject(sender, args);
        }

        /// <summary>
        /// Each Raise method logs an error and returns when nobody has subscribed, so a missing
        /// handler shows up in the log instead of throwing.
        /// </summary>
        void RaiseOnFinish(object sender, ToolEventSenderArgs args) 
        { 
            if (onFinish == null)
            {
                Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Error); 
                return;
            } 
            onFinish(sender, args);
        }
        void RaiseOnActivate(object sender, ToolEventSenderArgs args) 
        { 
            if (onActivate == null)
            {
                Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Error);
                return;
            } 
            onActivate(sender, args); 
        }
        void RaiseOnDeactivate(object sender, ToolEventSenderArgs args) 
        { 
            if (onDeactivate == null)
            {
                Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Error); 
                return;
            } 
            onDeactivate(sender, args);   
        }
        void RaiseOnDataReceived(object sender, ToolEventSenderArgs args) 
        {
            if (onDataReceived == null)
            {
                Logging.Log(this, ResourceHelper.GetString("TODO: howErrorNoPluginFunction"), LoggingType.Error); 
                return;
            } 
            onDataReceived(sender, args);
        }
        /// <summary>
        /// Finds the element under the snap or cursor. In a 3D view with snaps, it returns the
        /// first snap whose 3D object's root resolves by GUID to an AECNcNodeElement of an allowed
        /// type. Otherwise it asks the active 2D view map for the objects under point, limited to
        /// the allowed types, and takes the first one.
        /// </summary>
        public AECNcNodeElement SnapBeamComponents(Vector3 point)
        {
            try
            {

                SnapInfo snaps = this.snapInfo;
                if (snaps != null && snaps.Count > 0 && this.CurrentViewMap is ViewMap3D)
                {
                    foreach (SnapData item in snaps)
                    {
                        if (item.SnapObject3D != null)
                        {
                            AECNcNodeElement useralObject = Document.FindBaseObjectByGuid(item.SnapObject3D.Root.GUID) as AECNcNodeElement;
                            if (useralObject != null)
                            {
                                if (selObjTypeList == null)
                                {
                                    return useralObject;
                                }
                                if (selObjTypeList.IndexOf(useralObject.GetType()) >= 0)
                                {
                                    return useralObject;
                                }

                            }
                        }
                    }
                    // Snaps existed but none matched, so the 2D search below is skipped and the
                    // result is null.
                    return null;
                }

                // The 2D path uses the application's active view map, not CurrentViewMap as the 3D
                // check above does.
                ViewMap2D viewMap2D = Application.ActiveViewMap as ViewMap2D;
                if (viewMap2D == null)
                    return null;

                ObjectDetectionArgs odargs = new ObjectDetectionArgs();
                if (selObjTypeList == null)
                {
                    // Without a filter, detection includes AECNcNodeElement; with a filter, only
                    // the listed types are included.
                    odargs.IncludeTypes.Add(typeof(AECNcNodeElement));
                }
                else
                {
                    foreach (Type type in selObjTypeList)
                    {
                        odargs.IncludeTypes.Add(type);
                    }

                }


                BaseObjectCollList bocl = viewMap2D.ObjectsUnderCursor(point, odargs);

                if (bocl != null)
                {
                    // Only the first hit is considered; if it is not an AECNcNodeElement, the
                    // result is null.
                    return bocl[0] as AECNcNodeElement;
                }



            }
            catch (Exception e)
            {
                // Any exception is logged at debug level with its stack trace and turned into a
                // null result.
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
                return null;
            }
            return null;
        }
        /// <summary>
        /// Derives a plane from the first usable snap and reports through parentObj what the plane
        /// came from. In a 2D view it uses the first snap with a SnapLine. In 3D it uses the first
        /// snap that carries a plane or resolves to a guide. Without snap info it returns null.
        /// </summary>
        public PlanePN SnapPlanePN(out object parentObj)
        {
            parentObj = null;
            try
            {
                
                SnapInfo snaps = this.snapInfo;
                if (snaps == null)
                    return null;

                if (snaps.ViewMap is ViewMap2D)
                {

                    foreach (SnapData item in snaps)
                    {

                        if (item.SnapLine != null)
                        {
                            // The view ray through the current point supplies the second direction
                            // of the plane in 2D.
                            System.Drawing.Point viewMapPoint = CurrentViewMap.WCtoDC(this.currentPoint);
                            Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(viewMapPoint);
                            ViewMan2D vman2D = snaps.ViewMap.ViewMan as ViewMan2D;
                            if (vman2D == null)
                                return null;

                            Line3 localLine3 = new Line3(new Vector3(item.SnapLine.p1), new Vector3(item.SnapLine.p2));
                            // SnapLine is in view-manager coordinates; converting it to world
                            // coordinates puts it in the same space as the view ray.
                            Line3 wcLine3D = vman2D.ViewManCtoWC(localLine3);
                            Vector3 n = null;

                            Vector3 dirLine3 = Vector3.Normalize(wcLine3D.p2 - wcLine3D.p1);


                            if (n == null)
                            {
                                // The normal is perpendicular to both the line and the view ray,
                                // so the plane contains the snapped line and runs along the line
                                // of sight.
                                n = Vector3.CrossProduct(dirLine3, viewRay.direction);
                            }

                            // The caller receives the world-space line as the parent object.
                            parentObj = wcLine3D;
                            return new PlanePN(wcLine3D.p1, n);
                        }
                    }
                    return null;
                }

                else
                {

                    foreach (SnapData item in snaps)
                    {
                        if (item.SnapPlane != null)
                        {
                            Vector3 n = item.SnapPlane.Normal.Clone() as Vector3;
                            Vector3 insertionPoint = item.SnapPointWC.Clone() as Vector3;

                            if (item.SnapObject3D != null)
                            {
                                // The parent is the document object owning the snapped object's
                                // root, or null if it is not a BaseObject.
                                parentObj = Document.FindBaseObjectByGuid(item.SnapObject3D.Root.GUID) as BaseObject;
                            }


                            return new PlanePN(insertionPoint, n);
                        }
                        else if (item.SnapObject3D!=null)
                        {

                            // Without a snap plane, a snapped guide is turned into a plane; this
                            // lookup uses the object's own GUID, not its root's.
                            BGuide3D guide3D = Document.FindBaseObjectByGuid(item.SnapObject3D.GUID) as BGuide3D;
                            if (guide3D != null)
                            {
                                Vector3 p1 = guide3D.P1;
                                Vector3 dirLine3 = Vector3.Normalize(guide3D.P2 - guide3D.P1);

                                Vector3 n = null;
                                if (guide3D.ReferencePlane != null)
                                {
                                    n = Vector3.CrossProduct(dirLine3, guide3D.ReferencePlane.Normal);
                                }
                                else
                                {
                                    // Without a reference plane, rotating the direction 90° in XY
                                    // gives a horizontal normal and so a vertical plane through
                                    // the guide. Example: a guide from (0,0,0) to (3,0,0) has
                                    // direction (1,0,0) and normal (0,1,0). A vertical guide gives
                                    // a length of at most 1e-5, and the method then returns null.
                                    n = new Vector3(-dirLine3.y, dirLine3.x, 0);
                                    if (n.Length > 1e-5)
                                    {
                                        n.Normalize();
                                    }
                                    else
                                    {
                                        n = null;
                                    }
                                }
                                if (n == null)
                                    return null;
                                parentObj = guide3D;
                                return new PlanePN(p1, n);
                            }

                        }
                    }

                    return null;
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
                return null;
            }
        }

       
        /// <summary>
        /// Hook for subclasses when a sub-tool is canceled; it does nothing here.
        /// </summary>
        public virtual void SubToolCanceled()
        {



        }

        /// <summary>
        /// Subclasses override this to report a plane at point; the base always answers false.
        /// </summary>
        public virtual bool IsPlaneExsisting(Vector3 point)
        {
            return false;
        }



        /// <summary>
        /// Builds a small marker mesh at line l3 near point. A frame is placed at the foot of the
        /// perpendicular from point to the line, with U along the line, V = U × plane normal, and
        /// the normal as the third axis. The frame is then premultiplied by RotationX(0, 1).
        /// </summary>
        protected Triangle3List CreateTrianglesFromLine (Line3 l3 , PlanePN plane,Vector3 point ) 
        {

          Triangle3List meshTriangles = new Triangle3List();
          Vector3 St = l3.PerpendicularPoint(point);
          Vector3 U = Vector3.Normalize(l3.p2 - l3.p1);
          Vector3 V = Vector3.CrossProduct(U, plane.Normal);
          Matrix4 m = new Matrix4();
          m.SetCoordinateSystem(St, U, V, plane.Normal);

          m = Matrix4.RotationX(0, 1) * m;
          
          Triangle3 tr1 = new Triangle3();
          Triangle3 tr2 = new Triangle3();
          Triangle3 tr3 = new Triangle3();
          Triangle3 tr4 = new Triangle3();
          
          
          // All four triangles lie in local y = 0 and cover the same rectangle, x from -2 to 2 and
          // z from -0.25 to 0.25. tr1/tr2 split it on one diagonal; tr3/tr4 split it on the other,
          // with the opposite vertex order.
          tr1.p1 = new Vector3(-2, 0, -0.25);
          tr1.p2 = new Vector3(2, 0, -0.25);
          tr1.p3 = new Vector3(2, 0,  0.25);

          tr2.p1 = new Vector3(2, 0, 0.25);
          tr2.p2 = new Vector3(-2, 0, 0.25);
          tr2.p3 = new Vector3(-2, 0, -0.25);

          tr3.p1 = new Vector3(2, 0, 0.25);
          tr3.p2 = new Vector3(2, 0, -0.25);
          tr3.p3 = new Vector3(-2, 0, 0.25);
          
          tr4.p1 = new Vector3(-2, 0, 0.25);
          tr4.p2 = new Vector3(2, 0, -0.25);
          tr4.p3 = new Vector3(-2, 0, -0.25);

          tr1.Transform(m);
          tr2.Transform(m);

          tr3.Transform(m);
          tr4.Transform(m);

          meshTriangles.Add(tr1);
          meshTriangles.Add(tr2);

          meshTriangles.Add(tr3);
          meshTriangles.Add(tr4);
          return meshTriangles;


        }

        /// <summary>
        /// Intersects the view ray with the first snapped plane in a 3D view and moves the hit
        /// small units further along the normalized ray. Example: a hit at (0,0,0) with ray
        /// direction (0,0,-2) and small = 0.01 gives (0,0,-0.01). In every other case it returns a
        /// copy of the current point.
        /// </summary>
        internal Vector3 GetSpatialPoint(double small) 

        {

            SnapInfo snaps = this.snapInfo;
            if (snaps != null && snaps.ViewMap is ViewMap3D)
            {



                for (int i = 0; i < snaps.Count; i++)
                {

                    if (snaps[i].SnapPlane != null)
                    {

                        Vector3 n = snaps[i].SnapPlane.Normal.Clone() as Vector3;
                        Vector3 insertionPoint = snaps[i].SnapPointWC.Clone() as Vector3;
                        PlanePN plane = new PlanePN(insertionPoint, n);

                        System.Drawing.Point viewMapPoint = CurrentViewMap.WCtoDC(this.currentPoint);
                        Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(viewMapPoint);

                       Vector3 P1 =  plane.Intersection(viewRay.origin, viewRay.origin + viewRay.direction);
                       // When no intersection is returned, it falls back to the current point
                       // instead of trying later snaps.
                       if (P1 != null)
                       {
                           return P1 + Vector3.Normalize(viewRay.direction) * small;
                       }
                       else 
                       {
                           return new Vector3(this.currentPoint);
                       }

                    }
                }
            }



          return new Vector3(this.currentPoint);


        }


        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);
            System.Diagnostics.Trace.WriteLine("ToolNestable.ModifyCursorOnReplace");
        }

        #region Override mouse events

        /// <summary>
        /// The finish event is raised only for a finish that was not aborted, after the base has
        /// produced its result, which is returned unchanged.
        /// </summary>
        public override Tool.Result Finish(bool aborted)
        {
            Tool.Result result = base.Finish(aborted); 
            if (aborted == false) 
            { 
                ToolEventSenderArgs args = new ToolEventSenderArgs(null); RaiseOnFinish(this, args); 
            }                 
            return result;
        }

        public override void OnActivate()
        {
            base.OnActivate();
            ToolEventSenderArgs args = new ToolEventSenderArgs(null);
            RaiseOnActivate(this, args); 
        }

        public override void OnDeactivate(Tool.Result result)
        {
            base.OnDeactivate(result);
            ToolEventSenderArgs args = new ToolEventSenderArgs(null);
            RaiseOnDeactivate(this, args);
        }
        
        public override void OnDataReceived(Tool.Result result)
        {
            base.OnDataReceived(result);
            ToolEventSenderArgs args = new ToolEventSenderArgs(null);                
            RaiseOnDataReceived(this, args);
        }

        /// <summary>
        /// Ignores mouse-leave entirely, without calling the base, so the tool keeps running.
        /// </summary>
        public override Tool.Result OnMouseLeave(object sender, EventArgs e, IViewMapGeo viewMap)
        {

            return Tool.Result.CONTINUE;
        }

        public override Tool.Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
        {
            // All views are refreshed before the base handles the release.
            UpdateAllViews(ViewUpdateReason.Control);
            return base.OnMouseUp(sender, e, viewMap, contextMenu); 
        
        
        }



       #endregion
    
       #region Protected methods

       /// <summary>
       /// Because the tool itself becomes the resulting object, whoever receives the DATA result
       /// gets this tool and can read its fields.
       /// </summary>
       protected Tool.Result LeaveObject()
       {
           // Post data to parent 
           this.ResultingObject = this;

           return Tool.Result.DATA;
       }
       #endregion  
        
       #region Nested types

       #endregion
    }
}
