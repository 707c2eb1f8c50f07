/*
 * An abstract base for N-point tools that place a BConstructionalElement into a wall. The
 * constructor creates a WallElementToolConstraint, subscribes OnEnteringWall and OnLeavingWall to
 * its events and pushes it onto ToolConstraintStack. InsertionWall and ValidPosition are read from
 * that constraint. cursoringObject is the element shown at the cursor. The tool exposes its
 * Properties, applies confirmed dialog data to it, derives toggle offsets from it and disposes it
 * on deactivation. An arrow scene node is loaded from a data file at construction, and its
 * triangles are kept as polygons.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements.Openings;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// A tool to create 'BConstructionalElements' attached to a wall.
    /// </summary>
    public abstract class WallElementTool : ToolNPoints
    {
        #region data members ------------------------------------------------------

        /// <summary>
        /// Created in the constructor. It decides which wall the cursor is in and whether the
        /// position is valid.
        /// </summary>
        protected WallElementToolConstraint toolConstraint;

        /// <summary>
        /// The element previewed at the cursor. It is null after construction and after
        /// OnDeactivate. ToggleOffset, OnPropertiesChanged and UpdateToggleOffsets dereference it
        /// without a check, so they expect it to be set.
        /// </summary>
        protected BConstructionalElement cursoringObject;

        protected WallReferenceSide wallRefSide;

        #region arrow object for user feedback
        /// <summary>
        /// Arrow to show the user where the element is headed.
        /// </summary>
        protected ISceneNode arrowObject;
        /// <summary>
        /// One Poly3Ex per arrow triangle, filled by FillPolyArrayIterative. It is null whenever
        /// arrowObject failed to load.
        /// </summary>
        protected Poly3ExList arrowEdges;
        #endregion

        #region enumerations
        public enum WallReferenceSide
        {
            /// <summary>
            /// Insert starts from wall center axis.
            /// </summary>
            Axis,
            
            /// <summary>
            /// Insert starts from the inner wall side.
            /// </summary>
            Inside,
            
            /// <summary>
            /// Insert starts from the outer wall side.
            /// </summary>
            Outside
        }
        #endregion
        #endregion


        #region constructor and dispose ------------------------------------------

        protected WallElementTool(Document doc, BFoil foil, String undoText,
            Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclMode, Int32 requestedPointCount,
            InsertionDirection insertionDirection)
            : base(doc, foil, undoText, cursor, exclMode, requestedPointCount)
        {
            restrictToWorkingPlane = false;
            // New tools measure insertion from the wall centre axis.
            wallRefSide = WallReferenceSide.Axis;
            toolConstraint = new WallElementToolConstraint(this,
                insertionDirection);
            // These subscriptions route the constraint's wall transitions to the virtual handlers
            // below, so subclasses react by overriding them rather than by subscribing themselves.
            toolConstraint.EnteringWall += OnEnteringWall;
            toolConstraint.LeavingWall += OnLeavingWall;
            ToolConstraintStack.Push(toolConstraint);

            cursoringObject = null;

            // set up userfeedback
            this.InitArrowObject();


        }
        #endregion


        #region properties  ------------------------------------------------------

        public BConstructionalElement CursoringObject {
            get { return cursoringObject; }
        }

        /// <summary>Returns the BaseWall the element is cursoring currently.</summary>
        public BaseWall InsertionWall {
            get {
                // Both properties fall back to a default, no wall and not valid, if the constraint
                // is null.
                if(toolConstraint == null) return null;
                return toolConstraint.InsertionWall;
                }
        }

        public Boolean ValidPosition {
            get {
                if(toolConstraint == null) return false;
                return toolConstraint.ValidPosition;
            }
        }
        #endregion

        /// <summary>
        /// By default the width is always 1, and assigning it only logs a message. A subclass whose
        /// element has a real width must override both accessors.
        /// </summary>
        public virtual Double ElementWidth 
        {
            get { return 1; }
            set { 
		        Logging.Log(this, "Override the set-accessor of " +
                    "'WallElementTool.ElementWidth'!");
            }
        }

        public override BasePropertiesCollList Properties {
            get {
                if(cursoringObject != null)
                    return cursoringObject.Properties;
                else
                    return null;
            }
        }


        #region overrides  -------------------------------------------------------

        ///<summary>Passes the correct viewmap.</summary>
        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);
            // The base handling runs for every view map, but the cursor is only rebuilt for the
            // view the tool is currently working in.
            if(viewMap != currentViewMap) return;

            UpdateCursor();
        }

        /// <summary>
        /// Process a point passed via the document's point tracker.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            return base.TransferPoint(point);
        }
        #endregion

        public override Vector3 ToggleOffset
        {
            get
            {
                Vector3 offSet = new Vector3(base.ToggleOffset);

                // The cursoring object adjusts the offset built from the base value before it is
                // returned. This requires cursoringObject to be set.
                cursoringObject.TransformToggleOffset(offSet);

                return offSet;
            }
        }


        public override void OnDeactivate(Tool.Result result)
        {
            base.OnDeactivate(result);

            // reset the transparent visualization to its original value
            // restore original visualization and set transparency mode
            if( this.toolConstraint.InsertionWall != null && 
                this.toolConstraint.InsertionWall.Props.WallType != WallType.FacadeElements )
            {
                this.toolConstraint.InsertionWall.TransparentVisualization = false;
            }

            if(cursoringObject != null) {
                // The element is disposed and then cleared, so later calls such as Properties see
                // null instead of a disposed object.
                cursoringObject.Dispose();
                cursoringObject = null;
            }
        }

        public override void OnPropertiesChanged(Int32 caseID,
            Torvolio.PrilaZo.Windows.Forms.DialogEventArgs e)
        {
            // Cancelled dialogs change nothing. On OK the data goes into the element first,
            // because both the 3D cursor and the toggle offsets are rebuilt from the element
            // afterwards.
            if(e.DialogResult == DialogResult.OK) {
                cursoringObject.ApplyDataToObject(Properties, null);
                UpdateCursor3D();
                UpdateToggleOffsets();
            }
        }

        ///<summary>Returns the height level of the insertion wall's center line,
        ///or 0 if there is no insertion wall.</summary>
        public virtual Double GetInsertionLevel()
        {
            if(toolConstraint.InsertionWall != null)
                return toolConstraint.InsertionWall.CenterLine.p1.z;
            return 0;
        }

        #region handler for toolconstraint events

        ///<summary>Tells the 'BConstructionalElement' it's enter the wall.
        /// It then sets 'LastInsertionWall', clearCallcache and
        /// reconstructs opening solidgeometry.</summary>
        protected virtual void OnEnteringWall()
        {
            // Only openings react to entering a wall; other element types pass through unchanged.
            BaseOpening opening = cursoringObject as BaseOpening;
            if(opening != null) // reset mitre, just for sure
            {
                BaseOpeningProperties props =
                    opening.OpeningProps as BaseOpeningProperties;
                if(props != null)
                {
                    // Mitre data is cleared before ConstructSolidGeometry, so the rebuild cannot
                    // use mitre info from the wall previously hovered.
                    props.MitreInfoLeft = null;
                    props.MitreInfoRight = null;
                }
                opening.OnParentChanged(); /* update LastInsertionWall property! */
                opening.ConstructSolidGeometry();

                // re-insert wall to clear mitring callcaches
                BaseWall wall = opening.Parent as BaseWall;
                if(wall != null) {
                    // Removing and then inserting the same wall, in this order, refreshes its view
                    // entry without changing the document's walls.
                    wall.Document.ViewManRemove(wall, true);
                    wall.Document.ViewManInsert(wall, true);
                }
            }
        }


        protected virtual void OnLeavingWall(BaseWall lastInsertionWall)
        {
            /* nothing to do here */
        }
        #endregion

        #region other handling
        /// <summary>
        /// Empty hook, called from ModifyCursorOnReplace for the current view map.
        /// </summary>
        protected virtual void UpdateCursor()
        {
        }

        /// <summary>
        /// Empty hook, called after dialog data has been applied to the element.
        /// </summary>
        protected virtual void UpdateCursor3D()
        {
        }

        protected internal void UpdateToggleOffsets()
        {
            // Offsets are reset first so that repeated calls replace, rather than accumulate, the
            // element's offsets.
            ResetToggleOffsets();
            cursoringObject.AddToggleOffsets(toggleOffsets, (Modifications)28);
        }
        #endregion

        #region user feedback  ---------------------------------------------------

        ///<summary>Inits the scenenode that is used for arrow visualization.</summary>
        private void InitArrowObject()
        {
            // The arrow file is looked up under the application's startup folder. If the file is
            // missing or loading throws, arrowObject and arrowEdges are both left null, so users
            // of the arrow must check for null.
            String path = System.Windows.Forms.Application.StartupPath + "\\Data\\Arrow.cyg";
            if(System.IO.File.Exists(path)) {
                try {
                    arrowObject = SceneManager.LoadSceneNode(path);
                    arrowObject.HardCenterObject();
                    arrowObject.IsInternal = true;
                    arrowObject.Selectable = false;

                    // store arrow edges as a Poly3Ex for intersection detection
                    // with the cavity of the insertion wall
                    arrowEdges = new Poly3ExList();
                    this.FillPolyArrayIterative(this.arrowObject, this.arrowEdges);

                } catch(Exception e) {
                    Logging.Log(this, "InitArrowObject", e.Message, 
                        LoggingType.Error);
                    arrowObject = null;
                    arrowEdges = null;
                }
            } else {
                arrowObject = null;
                arrowEdges = null;
            }
        }

        private void FillPolyArrayIterative(ISceneNode node, Poly3ExList polys)
        {
            // Walks the node and then each child, depth-first and recursively, appending one
            // closed triangle polygon per valid face of each display list.
            if(node == null || polys == null) return;
            IDisplayList disList = node.DisplayList;
            if(disList != null) {
                Int32[] faceVertex = new Int32[3];
                for(Int32 i = 0; i < disList.FaceCount; i++) {
                    disList.GetFace(i, ref faceVertex[0], ref faceVertex[1], ref faceVertex[2]);
                    // A face with any negative vertex index is skipped; for example, (0, 1, -1)
                    // adds nothing.
                    if(faceVertex[0] >= 0 && faceVertex[1] >= 0 && faceVertex[2] >= 0) {
                        Vector3 point1 = new Vector3();
                        Vector3 point2 = new Vector3();
                        Vector3 point3 = new Vector3();
                        disList.GetVertex(faceVertex[0], point1);
                        disList.GetVertex(faceVertex[1], point2);
                        disList.GetVertex(faceVertex[2], point3);
                        Poly3 poly = new Poly3();
                        poly.Closed = true;
                        poly.Points.Add(point1);
                        poly.Points.Add(point2);
                        poly.Points.Add(point3);

                        // Each triangle becomes its own Poly3Ex with a single contour, so the list
                        // length equals the number of valid faces.
                        Poly3Ex polyEx = new Poly3Ex();
                        polyEx.AddContour(poly);

                        polys.Add(polyEx);
                    }
                }
            }

            for(Int32 child = 0; child < node.ChildCount; child++) {
                FillPolyArrayIterative(node.GetChild(child), polys);
            }
        }
        #endregion
    }
}
