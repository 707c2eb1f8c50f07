/*
 * Keeps a window module of a detail as a document element with two polygon lists, the outline
 * (boundContur) and the clipped area (boundPolys), and moves, rotates and transforms both
 * together. The constructor adds a clone of the given module properties and a module-flagged
 * SuperElementBaseProperties to the property list; the getters find both again by type.
 * Insert2DRep draws only in top views, turning each outline polygon into view coordinates and
 * attaching the module properties to each inserted V2DModuleElement. Only boundContur is
 * serialized; boundPolys is copied by the copy constructor but starts empty after loading.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// The window module of a detail: the outline of all its material areas (BoundContur) as one
    /// area that the mesh leaves inactive, with the module data of its PsiModuleProperties. Its
    /// 2D representation (V2DModuleElement) carries both, so a module symbol saved from it gives
    /// the module back.
    /// </summary>
    [Serializable]
    public class PsiModuleElement : AECElement, IPsiThermElement, ISuperElement
    {
        /// <summary>
        /// Key for boundContur in both GetObjectData and the deserialization constructor; changing
        /// it stops saved documents from loading their outline.
        /// </summary>
        private const string S_BOUND_CONTUR = "boundContur";

        /// <summary>
        /// Outline polygons in world coordinates; each Poly2Ex may hold several contours, and each
        /// contour is drawn as its own closed loop.
        /// </summary>
        private Poly2ExList boundContur = new Poly2ExList();
        /// <summary>
        /// Not written by GetObjectData; the copy constructor copies it, but after deserialization
        /// it is the empty list from this initializer.
        /// </summary>
        private Poly2ExList boundPolys = new Poly2ExList();
        /// <summary>
        /// Chooses the outline colour in Insert2DRep: red when set, black otherwise.
        /// </summary>
        private bool isDoublePoly = false;
        private BaseObject parentObj = null;

        /// <summary>
        /// Not saved; the SuperElements getter recreates the list if it is null, so callers never
        /// get null.
        /// </summary>
        [NonSerialized]
        private List<SuperElementPoly> superElements = new List<SuperElementPoly>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public PsiModuleElement(Document doc, PsiModuleProperties moduleProps, Poly2ExList boundContur)
            : base(doc)
        {
            // Same value as superProps.DrawingPriority below, so the element and its super-element
            // settings sort together.
            drawingPriority = 9;
            this.boundContur = boundContur;
            // The clone, not the caller's object, is stored, so PsiModuleProperties returns this
            // element's own instance.
            objectProps.Add(((CyDialogData)moduleProps).Clone() as BaseProperties);
            SuperElementBaseProperties superProps = new SuperElementBaseProperties(typeof(PsiModuleElement), 0);
            // Marks these super-element settings as those of a module rather than of an ordinary
            // material area.
            superProps.IsModule = true;
            superProps.DrawingPriority = 9;
            objectProps.Add(superProps);
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public PsiModuleElement(PsiModuleElement source) : base(source)
        {
            boundContur = source.boundContur.Copy();
            boundPolys = source.boundPolys.Copy();
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        protected PsiModuleElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            boundContur = (Poly2ExList)info.GetValue(S_BOUND_CONTUR, typeof(Poly2ExList));
        }

        /// <summary>
        /// The module data.
        /// </summary>
        public PsiModuleProperties PsiModuleProperties
        {
            // Searched by type on every call; the as cast gives null when the found object is not
            // PsiModuleProperties.
            get { return objectProps.GetTypedObject(typeof(PsiModuleProperties)) as PsiModuleProperties; }
        }

        public SuperElementBaseProperties SuperProps
        {
            get { return objectProps.GetTypedObject(typeof(SuperElementBaseProperties)) as SuperElementBaseProperties; }
        }

        public Filled2DProperties Props2D
        {
            get { return objectProps.GetTypedObject(typeof(Filled2DProperties)) as Filled2DProperties; }
        }

        /// <summary>
        /// The outline of the module.
        /// </summary>
        public Poly2ExList BoundContur
        {
            get { return boundContur; }
            set { boundContur = value; }
        }

        /// <summary>
        /// The clipped polygons of the module area.
        /// </summary>
        public Poly2ExList BoundPolys
        {
            get { return boundPolys; }
        }

        /// <summary>
        /// The material areas of the module (made from the module symbol, not stored).
        /// </summary>
        public List<SuperElementPoly> SuperElements
        {
            get
            {
                if (superElements == null)
                    superElements = new List<SuperElementPoly>();
                return superElements;
            }
        }

        /// <summary>
        /// Highlight the module as overlapping another area.
        /// </summary>
        public bool IsDoublePoly
        {
            get { return isDoublePoly; }
            set { isDoublePoly = value; }
        }

        /// <summary>
        /// The detail the module belongs to.
        /// </summary>
        public PsiDetailElement ParentObj
        {
            // The field is typed BaseObject, so this getter returns null unless a PsiDetailElement
            // was set.
            get { return parentObj as PsiDetailElement; }
            set { parentObj = value; }
        }

        /// <summary>
        /// A module is never a hole.
        /// </summary>
        public bool IsHole()
        {
            return false;
        }

        public bool IsPartOfPsiTherm
        {
            get { return true; }
        }

        public bool NewCalculationIsNecessary
        {
            // Always true, unlike the legends, which return false: moving or editing a module
            // counts as a change to the calculated detail.
            get { return true; }
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
            // Both lists are shifted so the clipped polygons stay on the outline; only x and y are
            // used, z is ignored.
            foreach (Poly2Ex poly in boundContur)
                poly.Translate(translation.x, translation.y);
            foreach (Poly2Ex poly in boundPolys)
                poly.Translate(translation.x, translation.y);
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);
            // The polygons turn in the XY plane about the projected centre by angle; axis is only
            // passed to the base.
            Vector2 center2D = new Vector2(center.x, center.y);
            foreach (Poly2Ex poly in boundContur)
                poly.Rotate(center2D, angle);
            foreach (Poly2Ex poly in boundPolys)
                poly.Rotate(center2D, angle);
        }

        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            base.Transform(matrix, createUndoEntry);
            // A null matrix still reaches the base call first; only the polygons are left
            // unchanged.
            if (matrix == null)
                return;
            foreach (Poly2Ex poly in boundContur)
                poly.Transform(matrix);
            foreach (Poly2Ex poly in boundPolys)
                poly.Transform(matrix);
        }

        /// <summary>
        /// The module outline is drawn dashed in the top view.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // Section and other views get no representation from this element.
            if (!(viewMan is ViewManTopView))
                return;
            ((ViewManGeo)viewMan).RemoveRepresentation(this, null);
            LineProperties line = new LineProperties(0.35f, isDoublePoly ? System.Drawing.Color.Red : System.Drawing.Color.Black);
            line.PenStyle = PenStyle.Dash;
            FillProperties fill = new FillProperties();
            foreach (Poly2Ex poly in boundContur)
            {
                Poly2Ex vmPoly = new Poly2Ex();
                foreach (Poly2 contour in poly.Contours)
                {
                    Poly2 vmContour = new Poly2();
                    foreach (Vector2 point in contour.Points)
                        vmContour.AddPoint(new Vector2(viewMan.WCtoViewManC(new Vector3(point))));
                    vmContour.Closed = true;
                    vmPoly.AddPoly(vmContour);
                }
                V2DModuleElement v2d = new V2DModuleElement(vmPoly, fill, line,
                    V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable, DrawingPriority);
                // PsiModuleSymbol.PsiModuleProperties reads this back from the first
                // V2DModuleElement that has it, so a symbol saved from this drawing returns the
                // module data.
                v2d.ModuleProps = PsiModuleProperties;
                viewMan.InsertV2DObject(this, v2d);
            }
        }

        public override void Insert3DRep(ViewMan3D viewMan)
        {
        }

        public override object Clone()
        {
            PsiModuleElement elem = new PsiModuleElement(this);
            // Clone gives the copy a new identity, while CloneUndo keeps the guid so an undo entry
            // restores the same object.
            elem.objectGuid = Guid.NewGuid();
            return elem;
        }

        public override object CloneUndo()
        {
            return new PsiModuleElement(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // Only the outline is written; the flag, parent and clipped polygons are not stored.
            info.AddValue(S_BOUND_CONTUR, boundContur);
        }
    }
}
