/*
 * Wraps a multi-contour Poly3Ex as a document object and keeps it in step with a
 * Filled2DProperties entry. Move, Rotate, Transform and Mirror apply to the whole polygon after
 * the base handling. The coordinate origin, width, height, angle and toggle offsets are all taken
 * from the first contour only. OnAppliedData scales every contour by factors derived from that
 * first contour, then turns the whole polygon about the first contour's centre. The object draws
 * only into 2D views, and only into the top view unless it is view-specific.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore;

namespace Torvolio.CyCore.Graphics2D {
	[System.Serializable]
    public partial class BasePolyEx : BaseObject, IGrapics2DElement, IToggleOffsetProvider {

        /// <summary>
        /// The shape in world coordinates. Contours[0] is the reference contour for origin, size
        /// and angle, so the polygon needs at least one contour.
        /// </summary>
        protected Poly3Ex poly;
        // the serialization key of the polygon and the resource names of the type names
        private const string strPoly = "Poly";
        /// <summary>
        /// Resource keys resolved by ResourceHelper in GetTypeName.
        /// </summary>
        private const string ShortTypeName = "BasePolyEx.ShortTypeName";
        private const string LongTypeName = "BasePolyEx.LongTypeName";
        private const string TreeViewTypeName = "BasePolyEx.TreeViewTypeName";
        #region Constructors
        public BasePolyEx (Document doc, bool viewSpecific, Poly3Ex poly, Filled2DProperties properties)
            : base (doc) {
            ObjectVersion = 1;
            this.poly = (Poly3Ex)poly.Clone();
            // The coordinate origin goes to the first contour's centre, not to the centre of the
            // whole shape.
            transformation.Move (poly.Contours[0].GetCenter());
            Filled2DProperties props = (Filled2DProperties)properties.Clone();
            // The cloned properties are seeded with first-contour measurements, so OnAppliedData
            // finds no difference until a user edits them.
            props.Angle = this.Angle;
            props.Width = this.Width;
            props.Height = this.Height;
            int idx = this.objectProps.Add (props);
            this.objectViewSpecific = viewSpecific;
        }

        public BasePolyEx (BasePolyEx source)
            : base (source) {
            // Copy constructor shared by Clone and CloneUndo; the copy gets its own polygon.
            poly = (Poly3Ex)source.poly.Clone();
        }

        protected BasePolyEx (SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base (info, context) {
            // Reads back the polygon that GetObjectData wrote under the same key.
            poly = (Poly3Ex)info.GetValue (strPoly, typeof (Poly3Ex));
        }
        #endregion Constructors

        public override void UpdateModified (BaseObjectEventArgs eventArgs) {
            // Grapics2D cannot have a user transformation
        }

        public override void Move(CyMath.Vector3 translation, bool createUndoEntry) {
            // The same translation is applied to the polygon after the base handling, so the
            // geometry follows the object.
            base.Move(translation, createUndoEntry);
            this.poly.Translate(translation);
        }
        
        public override void Rotate(CyMath.Vector3 center, CyMath.Vector3 axis, double angle, bool createUndoEntry) {
            base.Rotate (center, axis, angle, createUndoEntry);
            this.poly.Rotate (center, axis, angle);
        }

        public override void Transform (Matrix4 matrix, bool createUndoEntry) {
            base.Transform (matrix, createUndoEntry);
            poly.Transform (matrix);
        }

        public override void Mirror (Vector3 center, Vector3 axis, bool createUndoEntry) {
            // The reflection across the plane with normal axis through center is applied to the
            // polygon as a matrix.
            base.Mirror (center, axis, createUndoEntry);
            // axis is the mirror plane's normal
            poly.Transform (Matrix4.Mirror (new Plane (axis, center)));
        }

        public override bool IsMutableBy (Modifications modification) {
            // Rotation about any axis is refused; angle changes come through OnAppliedData or
            // RotateInViewPlane.
            if (FlagSet.AnyFlagsSet (modification, Modifications.RotateX | Modifications.RotateY | Modifications.RotateZ)) {
                return false;
            }
            return true;
        }

        public override void Insert2DRep (ViewMan2D viewMan) {
            // A non-view-specific object draws only into the top view. Section views use the
            // NoClip insert, and all other views use InsertPoly3Ex.
            if (!IsViewSpecific) {
                if (!(viewMan is ViewManTopView))
                    return;
            }
            if (viewMan is ViewManSection) {
                ((ViewManSection)viewMan).InsertPoly3ExNoClip (this, this.poly,
                    this.Props2D.LineProps, this.Props2D.FillProps,
                    V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable);
            } else {
                viewMan.InsertPoly3Ex (this, this.poly,
                    this.Props2D.LineProps, this.Props2D.FillProps,
                    V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable);
            }
        }
        /// <summary>
        /// No 3D representation.
        /// </summary>
        public override void Insert3DRep (ViewMan3D viewMan) {
            return;
        }

        public override Poly2 GetPoly2D(ViewMan2D viewMan) {
            // Unlike the single-polygon variant, there is no top-view shortcut: every view uses
            // the base implementation.
            return base.GetPoly2D(viewMan);
        }

        public override object Clone () {
            BasePolyEx bbo = new BasePolyEx (this);
            // Clone issues a fresh Guid, while CloneUndo keeps the copied identity.
            bbo.objectGuid = Guid.NewGuid();
            return bbo;
        }
        public override object CloneUndo () {
            return new BasePolyEx (this);
        }

        public override string GetTypeName (TypeNameCase nameCase) {
            switch (nameCase) {
                case TypeNameCase.ShortTypeName:
                return ResourceHelper.GetString (ShortTypeName);
                case TypeNameCase.LongTypeName:
                return ResourceHelper.GetString (LongTypeName);
                case TypeNameCase.TreeViewTypeName:
                return ResourceHelper.GetString (TreeViewTypeName);
            } // switch
            return base.GetTypeName (nameCase);
        }

        public override IList GetDataFromObject(bool deepCopyDataObjects) {
            // The Filled2DProperties in the returned data is refreshed with the first contour's
            // measurements.
            IList data = base.GetDataFromObject(deepCopyDataObjects);
            BasePropertiesCollList data2d = data as BasePropertiesCollList;
            if (data2d != null) {
                Filled2DProperties props2d = data2d.GetTypedObject(typeof(Filled2DProperties)) as Filled2DProperties;
                if (props2d != null) {
                    props2d.Width = this.Width;
                    props2d.Height = this.Height;
                    props2d.Angle = this.Angle;
                }
            }
            return data;
        }

        /// <summary>
        /// Override the base to resize the poly to match the Properties boundary.
        /// </summary>
        /// <param name="eventArgs"></param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs) {
            base.OnAppliedData(eventArgs);
            // Update the size and position from the variables in Property2D
            Filled2DProperties objProps = this.Props2D;
            if (objProps != null) {
                // some kind of scaling is to be applied
                double currentW = this.Width;
                double currentH = this.Height;
                // Scaling runs only when a non-zero target differs from the first contour's
                // extent.
                if ((!Util.NearZero(objProps.Width) && !Util.NearEqual(currentW, objProps.Width)) ||
                (!Util.NearZero(objProps.Height) && !Util.NearEqual(currentH, objProps.Height))) {
                    // the the current object is another dimension than the properties object 
                    double scaleWidth = (double)(objProps.Width / currentW);
                    double scaleHeight = (double)(objProps.Height / currentH);
                    if (this.objectFoil is BView2D) {
                        BView2D bview2D = (BView2D)this.objectFoil;
                        if (bview2D.IsSectionView) {
                            ViewMan2D viewMan = bview2D.View.ViewMap.ViewMan as ViewMan2D;
                            if (viewMan != null) { 
                                Plane viewPlane = viewMan.ViewPlane;
                                // Bounding box of the whole Poly3Ex in world coordinates; the
                                // target width is split over x and y by the view plane normal
                                // components.
                                BBox3 bbox = this.poly.GetBBox(); // in world
                                double scaleWidthSectionX = objProps.Width * Util.Abs(viewPlane.Normal.y) / bbox.Width;
                                double scaleWidthSectionY = objProps.Width * Util.Abs(viewPlane.Normal.x) / bbox.Depth;
                                // Each contour is scaled separately with the same three factors.
                                foreach (Poly3 contour in this.poly.Contours) {
                                    contour.Scale (scaleWidthSectionX, scaleWidthSectionY, scaleHeight);
                                }
                            }
                        } else {
                            // the boundarybox of the view is: polyCovergae,but a poly may not follow this
                            foreach (Poly3 contour in this.poly.Contours) {
                                contour.Scale (scaleWidth, scaleHeight, 1); // cause we are scaling in normal
                            }
                        }
                    } else {
                        // not a view layer
                        foreach (Poly3 contour in this.poly.Contours) {
                            contour.Scale (scaleWidth, scaleHeight, 1); // cause we are scaling in normal
                        }
                    }
                    // update object coord system origin
                    this.transformation.MoveTo(this.poly.Contours[0].GetCenter());
                }

                // now also rotate the polygon to the desired angle (important only in views)
                double currAngle = this.Angle;
                if (!Util.NearEqual(currAngle, objProps.Angle)) {
                    // apply a rotation in z direction
                    double deltaAngle = objProps.Angle - currAngle;
                    // The sign is inverted for objects that are not view-specific, as in the
                    // single-polygon variant. For example, 10 to 30 becomes -20.
                    if (!this.IsViewSpecific) {
                        deltaAngle *= -1;
                    }
                    Plane polyPlane;
                    // just rotate around the first contours center
                    polyPlane = this.poly.GetPolygonPlane();
                    this.poly.Rotate (this.poly.Contours[0].GetCenter(), polyPlane.Normal, deltaAngle);

                }
            }
        }


        /// <summary>
        /// activate this by checking the base class interface
        /// </summary>
        /// <param name="toggleOffsets"></param>
        /// <returns></returns>
        public bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification) {
            // Only the first contour's points produce offsets, each running from the point to that
            // contour's centre; the method always returns true.
            Vector3 center = this.poly.Contours[0].GetCenter();
            foreach (Vector3 pt in this.poly.Contours[0].Points) {
                toggleOffsets.Add(center - pt);
            }
            return true;
        }


        public override void GetObjectData (SerializationInfo info, System.Runtime.Serialization.StreamingContext context) {
            base.GetObjectData (info, context);
            // Writes the polygon under the key read by the deserialization constructor.
            info.AddValue (strPoly, this.poly);
        }
        public void TransformToggleOffset (Vector3 toggleOffset) { }
        public void RotateInViewPlane (Vector3 center, double angle ) {
            // Rotates about world z through the given centre, without an undo entry, through the
            // Rotate override.
            this.Rotate (center, Vector3.unitZ, angle, false);
        }

        #region Public Properties
        
        [AssignableProperty (typeof (ResourceHelper), "strProps2D", AssignablePropertyType.OneToOne)]
        public Filled2DProperties Props2D {
            get {
                // The first Filled2DProperties in the property list, or null.
                return objectProps.GetTypedObject (typeof (Filled2DProperties)) as Filled2DProperties;
            }
        }

        /// <summary>
        /// the polygon defining the shape.
        /// </summary>
        public new Poly3Ex Polygon {
            get {
                return poly;
            }
        }

        public new double Width {
            get {
                // Width, Height and Angle are measured from the first contour on every read; other
                // contours do not affect them.
                return (this.poly.Contours[0].FlatWidth);
            }
        }

        public new double Height {
            get {
                return (this.poly.Contours[0].FlatHeight);
            }
        }

        public new double Angle {
            get {
                return (this.poly.Contours[0].FlatAngle);
            }
        }

        #endregion Public Properties
    } // BasePolyEx
} // Namespace Torvolio.CyCore.Graphics2D
