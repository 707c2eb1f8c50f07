using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Graphics2D;
using System.ComponentModel;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Dragging;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// A rectangle marking the area to print. Its four corners p1 to p4 come from the base rect,
    /// and the element stores no fields of its own.
    /// </summary>
    [Serializable()]
    [NineRays.Obfuscator.NotObfuscate]
    public class PsiPrintBoxElement : BaseRect, IPsiThermElement, IResizableObject
    {
        #region member functions

        public PsiPrintBoxElement(Document doc, bool viewSpecific, Vector3 pt1, Vector3 pt2, Vector3 pt3, Vector3 pt4,
                                   Filled2DProperties properties2D)
            : base(doc, viewSpecific, pt1, pt2, pt3, pt4, properties2D)
        {
            // Drawing priority 0 places the frame relative to other drawn elements.
            this.DrawingPriority = 0;
        }

        /// <summary>
        /// create clone of input
        /// </summary>
        public PsiPrintBoxElement(PsiPrintBoxElement source)
            : base(source)
        {
            // Does nothing beyond the base copy, because CopyValuesTo is empty.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// This constructor is required for deserialization, and we shuoldn't really need to do anything here
        /// besides call the base class deserialization constructor.
        /// </summary>
        protected PsiPrintBoxElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
        // The four corners of the base rect's outline.
        private Vector3 p1 { get { return poly.Points[0]; } set { poly.Points[0] = value; } }
        private Vector3 p2 { get { return poly.Points[1]; } set { poly.Points[1] = value; } }
        private Vector3 p3 { get { return poly.Points[2]; } set { poly.Points[2] = value; } }
        private Vector3 p4 { get { return poly.Points[3]; } set { poly.Points[3] = value; } }

        public virtual void CopyValuesTo(PsiPrintBoxElement des)
        {
       
        }
        /// <summary>
        /// Serialize the object to the info (actually, we let the base implemenation do this)
        /// This is where we actually serialize. Don't forget to call the base class serialization
        /// version, and don't forget to write a version number to the stream.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        /// <summary>
        /// Called to read references to other objects after all objects are constructed
        /// from the given document
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
        }

        /// <summary>
        /// returns if this element is mutable by the given modification.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            // Resizing and rotating are refused through this check. Resize is still overridden
            // below.
            if (FlagSet.AnyFlagsSet(modification, Modifications.Resized | Modifications.Rotated))
                return false;

            return true;
        }

        /// <summary>
        /// Part of the IBaseObject interface
        /// you may overwrite it, but the base call is important
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            base.UpdateModified(eventArgs);
            BaseObjectEventDescription effect = eventArgs.Description;
        }

        #region static functions
        /// <summary>
        /// Returns the first print box in the list, or null when the list is null or has none. Any
        /// further boxes are ignored.
        /// </summary>
        public static PsiPrintBoxElement Find(BaseObjectCollList list)
        {
            if (list == null)
                return null;

            PsiPrintBoxElement result = null;

            foreach (BaseObject obj in list)
            {
                result = obj as PsiPrintBoxElement;
                if (result != null)
                {
                    break;
                }

            }
            return result;
        }

        /// <summary>
        /// Any exception, including a null foil, gives null.
        /// </summary>
        public static PsiPrintBoxElement Find(BFoil foil)
        {
            try
            {
                return PsiPrintBoxElement.Find(foil.BaseObjectList);
            }
            catch
            {
                return null;
            }
        }
        #endregion

        /// <summary>
        /// Move this entity by a translation vector
        /// </summary>
        /// <param name="translation">The translation wiht the absolute coordinates</param>
        /// /// <param name="createUndoEntry">Flag to enable or disable the creation of and undo redo entry</param>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
        }

        /// <summary>
        /// Rotate the entity about a rotation axis 
        /// </summary>
        /// <param name="center">The rotation center</param>
        /// <param name="axis">The rotation axis</param>
        /// <param name="angle">The angle of rotation in radians</param>
        /// /// <param name="createUndoEntry">Flag to enable or disable the creation of and undo redo entry</param>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);
        }


        /// <summary>
        /// Transforms the entity with a matrix
        /// </summary>
        /// <param name="matrix">The transformation matrix</param>
        /// /// <param name="createUndoEntry">Flag to enable or disable the creation of and undo redo entry</param>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            base.Transform(matrix, createUndoEntry);
        }

        /// <summary>
        /// This function adds the internal 2D representation of the object to the
        /// given 2D viewmanger.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                // The fill is forced to alpha 75 before drawing, so the frame shows as
                // translucent. Example: an opaque red (255,255,0,0) becomes (75,255,0,0). This
                // changes the stored fill colour.
                if (Props2D.FillProps.FillColor.A != 75)
                {
                    Color colAlfa = Color.FromArgb(75, Props2D.FillProps.FillColor);

                    Props2D.FillProps.FillColor = colAlfa;
                }
                // Errors while drawing are logged and swallowed.
                base.Insert2DRep(viewMan);
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.both);
            }
        }

        /// <summary>
        /// This function adds the internal 3D representation of the object to the
        /// given 3D viewmanger.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {

        }

        /// <summary>
        /// Returns the rectangle for the top view, otherwise forwards to the base implementation
        /// </summary>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // In the top view the outline is the four corners p1 to p4 as a closed polygon, with Z
            // dropped. Other views use the base outline.
            if (viewMan is ViewManTopView)
            {
                Poly2 poly2 = new Poly2();
                int index = poly2.Points.Add(new Vector2(this.p1));
                index = poly2.Points.Add(new Vector2(this.p2));
                index = poly2.Points.Add(new Vector2(this.p3));
                index = poly2.Points.Add(new Vector2(this.p4));
                poly2.Closed = true;
                return poly2;
            }
            return base.GetPoly2D(viewMan);
        }

        /// <summary>
        /// Same closed four-point outline as the top-view case, for use without a view manager.
        /// </summary>
        public Poly2 GetPoly2D()
        {
            Poly2 poly2 = new Poly2();
            int index = poly2.Points.Add(new Vector2(this.p1));
            index = poly2.Points.Add(new Vector2(this.p2));
            index = poly2.Points.Add(new Vector2(this.p3));
            index = poly2.Points.Add(new Vector2(this.p4));
            poly2.Closed = true;
            return poly2;
        }
 
        public override object Clone()
        {
            PsiPrintBoxElement cloneObj = new PsiPrintBoxElement(this);
            // The clone gets a new guid. CloneUndo keeps the guid.
            cloneObj.objectGuid = System.Guid.NewGuid();
            return cloneObj;
        }
        public override object CloneUndo()
        {
            return new PsiPrintBoxElement(this);
        }

        public override string GetTypeName(TypeNameCase nameCase)
        {
            // The single and collection names share one resource text. Any other case uses the
            // base name.
            switch (nameCase)
            {
            case TypeNameCase.Single:
            {
                return ResourceHelper.GetString("printbox_s");
            }
            case TypeNameCase.CollPresentation:
            {
                return ResourceHelper.GetString("printbox_s");
            }
            case TypeNameCase.Context:
            {
                return ResourceHelper.GetString("printbox");
            }
            default:
                return base.GetTypeName(nameCase);
            }
        }

        public override IList GetDataFromObject(bool deepCopyDataObjects)
        {
            IList list = base.GetDataFromObject(deepCopyDataObjects);
            return list;
        }


        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
        }
 
        /// <summary>
        /// Every resize modification is accepted.
        /// </summary>
        public bool CanDoModification(ResizeModifications modification)
        {
            return true;
        }
        public Torvolio.CyMath.IGeo3D ResizeData
        {
            get
            {
                // The resize handles work on the current outline, lifted to 3D.
                return new Poly3(this.GetPoly2D());
            }
        }
        public Torvolio.CyMath.Plane ResizePlane
        {
            get
            {
                // Resizing happens in a horizontal plane through the origin of the element's
                // transformation.
                return new Plane(Vector3.unitZ, transformation.Matrix.Origin);
            }
        }
        // function to apply the (modified) resize data
        public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
        {
            // The base resize runs first. The corners are then reset to the axis-aligned bounding
            // box of the new geometry, so any shape collapses to a rectangle.
            base.Resize(resizeData, createUndoEntry);
            try
            {
                Poly3 poly = resizeData.newGeo as Poly3;
                // When the new geometry is not a Poly3, the base result is kept unchanged.
                if (poly == null)
                    return;

                poly.RemoveDuplicates();
                poly.RemoveUnnecessaryPoints();

                BBox3 bbox = poly.GetBBox();
                    
                // The corner order is min-x/max-y, min-x/min-y, max-x/min-y, max-x/max-y, all at
                // max z. Example: a box from (0,0) to (4,2) gives (0,2), (0,0), (4,0), (4,2).
                p1 = new Vector3(bbox.min.x , bbox.max.y, bbox.max.z );
                p2 = new Vector3(bbox.min.x , bbox.min.y , bbox.max.z );
                p3 = new Vector3(bbox.max.x , bbox.min.y , bbox.max.z );
                p4 = new Vector3(bbox.max.x , bbox.max.y , bbox.max.z);

            }
            catch (System.Exception ex)
            {
                // Errors are logged without an owning object and are not passed on.
                Logging.Log( null, ex.StackTrace, LoggingType.both);
            }

        }
        #endregion

        #region IPsiThermElement

        public bool IsPartOfPsiTherm
        {
            get { return true; }
        }

        public bool NewCalculationIsNecessary
        {
            get { return false; }
        }

        #endregion IPsiThermElement

        #region dragging

        public override DragPointList GetDragPoints(DragPoint.eType type)
        {
            // For start/end and inner points, one start/end drag point is returned with no link
            // points and no position.
            if ((type == DragPoint.eType.StartOrEndPoint) || (type == DragPoint.eType.InnerPoint))
            {
                DragPointList result = new DragPointList();

                List<Vector3> points = new List<Vector3>();
                points.Add(p1);
                foreach (Vector3 p in points)
                {
                    result.Add(new DragPoint() { Type = DragPoint.eType.StartOrEndPoint, LinkPoint1 = null, LinkPoint2 = null, IsModified = false });
                }

                return result;
            }
            else if (type == DragPoint.eType.Section)
            {
                // One section drag point is made per edge, joining each corner to the next. The
                // modulo closes the ring, so the fourth edge runs from p4 back to p1.
                DragPointList result = new DragPointList();
                DragPointList result2 = new DragPointList();
                List<Vector3> points = new List<Vector3>();
                points.Add(p1);
                points.Add(p2);
                points.Add(p3);
                points.Add(p4);
                int noSteps = points.Count;
                for (int i = 0; i < noSteps; i++)
                {
                    int j = (i + 1) % noSteps;
                    result.Add(new DragPoint() { Type = type, LinkPoint1 = points[i], LinkPoint2 = points[j] });
                }

                return result;
            }
            // Other drag point types are left to the base.
            return base.GetDragPoints(type);
        }
        #endregion 

    }

}
