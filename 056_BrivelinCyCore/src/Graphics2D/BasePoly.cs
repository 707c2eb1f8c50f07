/*
 * Wraps one 3D polygon as a document object and keeps that polygon in step with a
 * Filled2DProperties entry. Every Move, Rotate, Transform and Mirror runs the base handling first
 * and then applies the same change to the polygon. Width, Height and Angle are always measured
 * from the polygon and copied into the properties on construction and in GetDataFromObject. When
 * edited properties come back, OnAppliedData scales and rotates the polygon to match and
 * re-centres the object's transformation. The object draws only into 2D views, and only into the
 * top view unless it is view-specific.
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
    public partial class BasePoly : BaseObject, IGrapics2DElement, IToggleOffsetProvider {

        /// <summary>
        /// The shape in world coordinates; all size, angle and drawing reads come from it. Each
        /// constructor stores its own clone or the deserialized value, so later edits never reach
        /// the polygon passed in or the source object's polygon.
        /// </summary>
        protected Poly3 poly;
        // the serialization key of the polygon and the resource names of the type names
        private const string strPoly = "Poly";
        /// <summary>
        /// These three strings are resource keys resolved by ResourceHelper in GetTypeName, not
        /// display text.
        /// </summary>
        private const string ShortTypeName = "BasePoly.ShortTypeName";
        private const string LongTypeName = "BasePoly.LongTypeName";
        private const string TreeViewTypeName = "BasePoly.TreeViewTypeName";
        #region Constructors
        public BasePoly (Document doc, bool viewSpecific, Poly3 poly, Filled2DProperties properties)
            : base (doc) {
            ObjectVersion = 1;
            this.poly = (Poly3)poly.Clone();
            // The object's coordinate origin is placed at the polygon centre; OnAppliedData keeps
            // this in step with MoveTo after each rescale.
            transformation.Move (poly.GetCenter());
            Filled2DProperties props = (Filled2DProperties)properties.Clone();
            // The cloned properties are overwritten with values measured from the polygon, so
            // stored and real geometry start equal and OnAppliedData finds nothing to scale or
            // rotate until a user edits them.
            props.Angle = this.Angle;
            props.Width = this.Width;
            props.Height = this.Height;
            this.objectProps.Add (props);
            this.objectViewSpecific = viewSpecific;
        }

        /// <summary>
        /// Copy constructor shared by Clone and CloneUndo; the copy gets its own polygon.
        /// </summary>
        public BasePoly (BasePoly source)
            : base (source) {
            poly = (Poly3)source.poly.Clone();
        }

        /// <summary>
        /// Deserialization constructor; reads the polygon back under the key that GetObjectData
        /// writes.
        /// </summary>
        protected BasePoly (SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base (info, context) {
            poly = (Poly3)info.GetValue (strPoly, typeof (Poly3));
        }
        #endregion Constructors

        public override void UpdateModified (BaseObjectEventArgs eventArgs) {
            // Grapics2D cannot have a user transformation
        }

        public override void Move(CyMath.Vector3 translation, bool createUndoEntry) {
            // Base handling runs first, then the polygon gets the same translation so the stored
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
            // The reflection reaches the polygon as a matrix, the same way Transform applies one.
            base.Mirror (center, axis, createUndoEntry);
            // axis is the mirror plane's normal
            poly.Transform (Matrix4.Mirror (new Plane (axis, center)));
        }

        /// <summary>
        /// Rotation about any of the three axes is refused and every other modification is allowed;
        /// angle changes reach the polygon through OnAppliedData or RotateInViewPlane instead.
        /// </summary>
        public override bool IsMutableBy (Modifications modification) {
            if (FlagSet.AnyFlagsSet (modification, Modifications.RotateX | Modifications.RotateY | Modifications.RotateZ)) {
                return false;
            }
            return true;
        }

        public override void Insert2DRep (ViewMan2D viewMan) {
            // A non-view-specific object draws only into the top view, while a view-specific one
            // draws into any 2D view.
            if (!IsViewSpecific) {
                if (!(viewMan is ViewManTopView))
                    return;
            }
            // Section view managers take the NoClip variant of the insert; every other view
            // manager takes the plain InsertPoly3, with the same line, fill and behaviour flags.
            if (viewMan is ViewManSection) {
                ((ViewManSection)viewMan).InsertPoly3NoClip (this, this.poly,
                    this.Props2D.LineProps, this.Props2D.FillProps,
                    V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable);
            } else {
                viewMan.InsertPoly3 (this, this.poly,
                    this.Props2D.LineProps, this.Props2D.FillProps,
                    V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable);
            }
        }
        /// <summary>
        /// No 3D representation, so the object does not appear in 3D views.
        /// </summary>
        public override void Insert3DRep (ViewMan3D viewMan) {
            return;
        }

        public override Poly2 GetPoly2D(ViewMan2D viewMan) {
            // In the top view the outline is built directly from the polygon; every other view
            // falls back to the base implementation.
            if (viewMan is ViewManTopView) {
                return new Poly2(this.poly);
            }
            return base.GetPoly2D(viewMan);
        }

        public override object Clone () {
            BasePoly bbo = new BasePoly (this);
            // Clone issues a fresh Guid so the copy is a separate object; CloneUndo below keeps
            // the copied identity.
            bbo.objectGuid = Guid.NewGuid();
            return bbo;
        }
        public override object CloneUndo () {
            return new BasePoly (this);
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
            // Any name case other than these three falls back to the base implementation.
            return base.GetTypeName (nameCase);
        }

        public override IList GetDataFromObject(bool deepCopyDataObjects) {
            // After the base collects the data objects, the contained Filled2DProperties is
            // refreshed with the measured width, height and angle. If the list is not a
            // BasePropertiesCollList or holds no such entry, it is returned unchanged.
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
            // Without a Filled2DProperties entry nothing is scaled or rotated.
            if (objProps != null) {
                // some kind of scaling is to be applied
                double currentW = this.Width;
                double currentH = this.Height;
                // Scaling runs only when a non-zero target differs from the measured extent. For
                // example, measured 2 x 1 with a target of 4 x 1 gives scaleWidth 2 and
                // scaleHeight 1.
                if ((!Util.NearZero(objProps.Width) && !Util.NearEqual(currentW, objProps.Width)) ||
                (!Util.NearZero(objProps.Height) && !Util.NearEqual(currentH, objProps.Height))) {
                    // the the current object is another dimension than the properties object 
                    // A polygon without extent along an axis (a straight line along the other)
                    // keeps that axis: it cannot be scaled from nothing.
                    double scaleWidth = Util.NearZero(currentW) ? 1.0 : (double)(objProps.Width / currentW);
                    // For example, a horizontal line measuring 5 x 0 with a target of 10 x 3 gets
                    // scaleWidth 2 and scaleHeight 1.
                    double scaleHeight = Util.NearZero(currentH) ? 1.0 : (double)(objProps.Height / currentH);
                    if (this.objectFoil is BView2D) {
                        BView2D bview2D = (BView2D)this.objectFoil;
                        // In a section view the target width is split over world x and y by the
                        // view plane normal, and the height goes to z. For example, with normal
                        // (0,1,0), target width 6 and bbox.Width 3, the factors are x 2, y 0 and z
                        // scaleHeight.
                        if (bview2D.IsSectionView) {
                            ViewMan2D viewMan = bview2D.View.ViewMap.ViewMan as ViewMan2D;
                            if (viewMan != null) {
                                Plane viewPlane = viewMan.ViewPlane;
                                BBox3 bbox = this.poly.GetBBox(); // in world
                                double scaleWidthSectionX = objProps.Width * Util.Abs(viewPlane.Normal.y) / bbox.Width;
                                double scaleWidthSectionY = objProps.Width * Util.Abs(viewPlane.Normal.x) / bbox.Depth;
                                this.poly.Scale(scaleWidthSectionX, scaleWidthSectionY, scaleHeight);
                            }
                        } else {
                            // the boundarybox of the view is: polyCovergae,but a poly may not follow this
                            this.poly.Scale(scaleWidth, scaleHeight, 1); // cause we are scaling in normal
                        }
                    } else {
                        // not a view layer
                        this.poly.Scale(scaleWidth, scaleHeight, 1); // cause we are scaling in normal
                    }
                    // update object coord system origin
                    this.transformation.MoveTo(this.poly.GetCenter());
                }

                // now also rotate the polygon to the desired angle (important only in views)
                double currAngle = this.Angle;
                if (!Util.NearEqual(currAngle, objProps.Angle)) {
                    // apply a rotation in z direction
                    double deltaAngle = objProps.Angle - currAngle;
                    if (!this.IsViewSpecific) {
                        deltaAngle *= -1;
                    }
                    
                    // but only rotate if there are more then one points!
                    if (this.poly.PointCount > 1) {
                        Plane polyPlane = null;
                        // A two-point polygon has no defined plane of its own. It takes the view
                        // plane when it is view-specific on a BView foil with a 2D view manager,
                        // and otherwise the world XY plane.
                        if (this.poly.PointCount == 2) {
                            // rotating this ploy is detected as a line, thus the normal of the plane is undefined
                            if (this.IsViewSpecific) {
                                // we can get the view planes normal from the foil
                                if (this.Foil is BView) {
                                    ViewMan2D viewMan = ((BView)this.Foil).View.ViewMap.ViewMan as ViewMan2D;
                                    if (viewMan != null) {
                                        polyPlane = viewMan.ViewPlane;
                                    }
                                }
                            } else {
                                // we can expect it to be in the z plane
                                polyPlane = new Plane(Vector3.unitZ, 0);
                            }
                        } else {
                            polyPlane = this.poly.GetPolygonPlane();
                        }

                        // A view-specific two-point polygon outside a BView foil leaves the plane
                        // null, and no rotation happens.
                        if (polyPlane != null) {
                            // The rotation is about the polygon's own centre, so the centre stays
                            // put and the transformation needs no move.
                            this.poly.Rotate (this.poly.GetCenter(), polyPlane.Normal, deltaAngle);
                        }
                    }
                }
            }
        }

        
        /// <summary>
        /// activate this by checking the base class interface
        /// </summary>
        /// <param name="toggleOffsets"></param>
        /// <returns></returns>
        public bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification) {
            // Adds one vector per polygon point, running from the point to the centre. The
            // modification argument is ignored, and the method always returns true.
            Vector3 center = this.poly.GetCenter();
            foreach (Vector3 pt in this.poly.Points) {
                toggleOffsets.Add(center - pt);
            }
            return true;
        }


        public override void GetObjectData (SerializationInfo info, System.Runtime.Serialization.StreamingContext context) {
            base.GetObjectData (info, context);
            // Writes the polygon under the key the deserialization constructor reads.
            info.AddValue (strPoly, this.poly);
        }
        /// <summary>
        /// Does nothing; the offsets produced by AddToggleOffsets are not transformed here.
        /// </summary>
        public void TransformToggleOffset (Vector3 toggleOffset) { }
        public void RotateInViewPlane (Vector3 center, double angle ) {
            // Rotates about world z through the given centre, with no undo entry. It goes through
            // the Rotate override, so the base and the polygon both turn.
            this.Rotate (center, Vector3.unitZ, angle, false);
        }

        #region Public Properties
        
        [AssignableProperty (typeof (ResourceHelper), "strProps2D", AssignablePropertyType.OneToOne)]
        public Filled2DProperties Props2D {
            get {
                // The first Filled2DProperties in the object's property list, or null if there is
                // none.
                return objectProps.GetTypedObject (typeof (Filled2DProperties)) as Filled2DProperties;
            }
        }

        /// <summary>
        /// the polygon defining the shape.
        /// </summary>
        public Poly3 Polygon {
            get {
                // Returns the live polygon, not a copy, so changes through it alter the object
                // without passing through Move or the other overrides.
                return poly;
            }
        }

        public double Width {
            // Width, Height and Angle are measured from the polygon on every read and never
            // stored.
            get {
                return (this.poly.FlatWidth);
            }
        }

        public double Height {
            get {
                return (this.poly.FlatHeight);
            }
        }

        public double Angle {
            get {
                return (this.poly.FlatAngle);
            }
        }

        #endregion Public Properties
    } // BasePoly
} // Namespace Torvolio.CyCore.Graphics2D
