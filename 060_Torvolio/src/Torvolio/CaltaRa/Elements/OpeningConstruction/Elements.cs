using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyRoof;
using Util = Torvolio.CyMath.Util;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    /// <summary>
    /// Element of a frame.
    /// </summary>
    [System.Serializable]
    public abstract class ElementBase : System.ICloneable, ICopyable<ElementBase>, ISerializable
    {
        #region Methods

        /// <see cref="System.ICloneable.Clone"/>
        public abstract object Clone();

        /// <summary>
        /// Returns the name of the element type.
        /// </summary>
        /// <returns>The name of the element type.</returns>
        public abstract string GetTypeName();

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementBase"/> class.
        /// </summary>
        /// <param name="parentFrame">Parent.</param>
        /// <param name="defaultProfile">Default profile.</param>
        public ElementBase(FrameBase parentFrame, Profile defaultProfile)
        {
            // The parent is needed at once to look up the profile index in the construction's
            // profile list.
            if (parentFrame == null)
                throw new BaseArgumentNullException("parentFrame");

            parent = parentFrame;
            depthOffset = 0.0;
            matIndexInside = 0;
            matIndexOutside = 0;

            profile = defaultProfile;
            // profileID is the profile's position found by reference in the construction's list.
            // It is what gets serialized instead of the profile itself.
            profileID = parent.Parent.Profiles.IndexOfReference(profile);
            
            axis = new Line2();
            edge1 = new Line2();
            edge2 = new Line2();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementBase"/> class.
        /// </summary>
        /// <param name="source">Source element.</param>
        public ElementBase(ElementBase source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            // The lines are allocated before copying because doCopyTo copies values into the
            // destination's existing Line2 objects.
            axis = new Line2();
            edge1 = new Line2();
            edge2 = new Line2();

            source.doCopyTo(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementBase"/> class using an archive.
        /// </summary>
        /// <param name="info">Info.</param>
        /// <param name="context">Context.</param>
        protected ElementBase(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // Only scalar values are restored here. Parent and profile stay unset until
            // ReconstructReferences runs, and the edge lines start empty even when the archive
            // holds edges.
            depthOffset = info.GetDouble("depthOffset");
            matIndexInside = info.GetInt32("matIndexInside");
            matIndexOutside = info.GetInt32("matIndexOutside");
            profileID = info.GetInt32("profileID");

            axis = new Line2();
            edge1 = new Line2();
            edge2 = new Line2();
        }
        #endregion

        #region ICopyable implementation

        /// <see cref="ICopyableTo{ElementBase}.CopyValuesTo"/>
        public void CopyValuesTo(ElementBase destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            // Copying onto itself is a no-op.
            if (destination == this)
                return;

            // Goes through the virtual CopyValuesFrom so derived classes also copy their own
            // fields.
            destination.CopyValuesFrom(this);
        }

        /// <see cref="ICopyableFrom{ElementBase}.CopyValuesFrom"/>
        public virtual void CopyValuesFrom(ElementBase source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");
            // Self-copy guard; derived overrides repeat this check after calling the base.
            if (source == this)
                return;

            source.doCopyTo(this);
        }

        #endregion

        #region ISerializable implementation

        /// <see cref="ISerializable.GetObjectData"/>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("depthOffset", depthOffset);
            info.AddValue("matIndexInside", matIndexInside);
            info.AddValue("matIndexOutside", matIndexOutside);
            info.AddValue("profileID", profileID);
            // Edges are written only when the current writer is a DocumentWriter whose
            // "Compatible_1x" option is true. Otherwise they are left out of the archive.
            bool compatible_1x = false;
            SerializationContext containerContext = (context.Context as SerializationContext);
            if (containerContext != null)
            {
                DocumentWriter dw = containerContext.CurrentWriter as DocumentWriter;
                if (dw != null)
                {
                    object val = dw.WriterOptions["Compatible_1x"];
                    if (val != null)
                        compatible_1x = (bool)val;
                }
            }
            if (compatible_1x)
            {
                info.AddValue("edge1", edge1);
                info.AddValue("edge2", edge2);
            }
        }

        #endregion

        #region Property accessors

        /// <summary>
        /// Gets the parent.
        /// </summary>
        /// <value>The parent.</value>
        public FrameBase Parent
        {
            get
            {
                return parent;
            }
        }

        /// <summary>
        /// Gets or sets the depth offset.
        /// </summary>
        /// <value>The depth offset.</value>
        public double DepthOffset
        {
            get
            {
                return depthOffset;
            }
            set
            {
                depthOffset = value;
            }
        }

        /// <summary>
        /// Gets or sets the material index.
        /// </summary>
        /// <value>The material index.</value>
        public int MaterialIndex
        {
            get
            {
                // -1 signals that the inside and outside materials differ.
                if (matIndexInside == matIndexOutside)
                    return matIndexOutside;
                else
                    return -1;
            }
            set
            {
                // Setting the combined index overwrites both sides.
                matIndexInside = value;
                matIndexOutside = value;
            }
        }

        /// <summary>
        /// Gets or sets the material index of the inside.
        /// </summary>
        /// <value>The material index of the inside.</value>
        public int MaterialIndexInside
        {
            get
            {
                return matIndexInside;
            }
            set
            {
                matIndexInside = value;
            }
        }

        /// <summary>
        /// Gets or sets the material index of the outside.
        /// </summary>
        /// <value>The material index of the outside.</value>
        public int MaterialIndexOutside
        {
            get
            {
                return matIndexOutside;
            }
            set
            {
                matIndexOutside = value;
            }
        }

        /// <summary>
        /// Gets the axis.
        /// </summary>
        /// <value>The axis.</value>
        public Line2 Axis
        {
            get
            {
                return axis;
            }
        }

        /// <summary>
        /// Gets the edge1.
        /// </summary>
        /// <value>The edge1.</value>
        public Line2 Edge1
        {
            get
            {
                return edge1;
            }
        }

        /// <summary>
        /// Gets the edge2.
        /// </summary>
        /// <value>The edge2.</value>
        public Line2 Edge2
        {
            get
            {
                return edge2;
            }
        }

        /// <summary>
        /// Gets the profile.
        /// </summary>
        /// <value>The profile.</value>
        public Profile Profile
        {
            get
            {
                return profile;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this element is computed or not.
        /// </summary>
        public bool IsComputed
        {
            get
            {
                // Freshly created edges are equal, so an element counts as computed only once its
                // two edges differ.
                return !edge1.Equals(edge2);
            }
        }

        #endregion

        #region General element functions

        /// <summary>
        /// Create solids besed on the current state of this element and the parent frame.
        /// </summary>
        /// <param name="solids">List of solids to add.</param>
        public virtual void CreateSolids(SolidCollList solids)
        {
            if (solids == null)
                throw new BaseArgumentNullException("solids");

            // The outline is built with zero overlap, so the swept solid matches the edges
            // exactly.
            Poly3 profileContour = CreateOutlinePoly3();

            // The sweep runs along Y over the profile depth, then the solid is shifted by the
            // frame's and the element's depth offsets. Example: a frame offset of 10 and an
            // element offset of 5 put the solid's start at y = 15.
            Vector3 sweepVec = Vector3.unitY * profile.Depth;

            Solid solid = new Solid();
            solid.Sweep(profileContour, sweepVec, profile.MaterialIndexInside, profile.MaterialIndexOutside, profile.MaterialIndexInside);

            solid.Translate(0.0, parent.DepthOffset + depthOffset, 0.0);

            solids.Add(solid);
        }

        /// <summary>
        /// Creates a planar outline.
        /// </summary>
        /// <returns>An outline poly.</returns>
        public Poly2 CreateOutlinePoly2(double overlap)
        {
            return CreateOutlinePoly2(overlap, false);
        }

        /// <summary>
        /// Creates a planar outline.
        /// </summary>
        /// <param name="overlap"></param>
        /// <param name="autoOverlap"></param>
        /// <returns>An outline poly.</returns>
        public Poly2 CreateOutlinePoly2(double overlap, bool autoOverlap)
        {
            // Directions are normalized so that only orientation is compared below.
            Vector2 axisDir = (axis.p2 - axis.p1);
            Vector2 edge1Dir = (edge1.p2 - edge1.p1);
            Vector2 edge2Dir = (edge2.p2 - edge2.p1);
            axisDir.Normalize();
            edge1Dir.Normalize();
            edge2Dir.Normalize();
            double edge1OverlaphFront, edge1OverlapBack, edge2OverlaphFront, edge2OverlapBack;
            edge1OverlaphFront = edge1OverlapBack = edge2OverlaphFront = edge2OverlapBack = overlap;
            // With autoOverlap, the fixed overlap is replaced by the distance from each axis end
            // to the matching edge end. A zero-length axis keeps the fixed overlap.
            if (autoOverlap && !Util.NearZero(axis.Length))
            {
                // An axis whose ends share x is treated as vertical and measured in y; any other
                // axis is measured in x. Example: an axis running y 0..100 with an edge in the
                // same direction running y 5..95 extends that edge by 5 at the front and 5 at the
                // back.
                if (Util.NearZero(axis.p2.x - axis.p1.x))
                {
                    // When an edge runs opposite to the axis, its p2 lies at the axis p1 end, so
                    // the ends are paired crosswise.
                    if (edge1Dir.NearEqual(axisDir))
                    {
                        edge1OverlaphFront = Util.Abs(axis.p1.y - edge1.p1.y);
                        edge1OverlapBack = Util.Abs(axis.p2.y - edge1.p2.y);
                    }
                    else
                    {
                        edge1OverlaphFront = Util.Abs(axis.p1.y - edge1.p2.y);
                        edge1OverlapBack = Util.Abs(axis.p2.y - edge1.p1.y);
                    }
                    if (edge2Dir.NearEqual(axisDir))
                    {
                        edge2OverlaphFront = Util.Abs(axis.p1.y - edge2.p1.y);
                        edge2OverlapBack = Util.Abs(axis.p2.y - edge2.p2.y);
                    }
                    else
                    {
                        edge2OverlaphFront = Util.Abs(axis.p1.y - edge2.p2.y);
                        edge2OverlapBack = Util.Abs(axis.p2.y - edge2.p1.y);
                    }
                }
                else
                {
                    if (edge1Dir.NearEqual(axisDir))
                    {
                        edge1OverlaphFront = Util.Abs(axis.p1.x - edge1.p1.x);
                        edge1OverlapBack = Util.Abs(axis.p2.x - edge1.p2.x);
                    }
                    else
                    {
                        edge1OverlaphFront = Util.Abs(axis.p1.x - edge1.p2.x);
                        edge1OverlapBack = Util.Abs(axis.p2.x - edge1.p1.x);
                    }
                    if (edge2Dir.NearEqual(axisDir))
                    {
                        edge2OverlaphFront = Util.Abs(axis.p1.x - edge2.p1.x);
                        edge2OverlapBack = Util.Abs(axis.p2.x - edge2.p2.x);
                    }
                    else
                    {
                        edge2OverlaphFront = Util.Abs(axis.p1.x - edge2.p2.x);
                        edge2OverlapBack = Util.Abs(axis.p2.x - edge2.p1.x);
                    }
                }
                
            }
            // Edges are only copied when some overlap is non-zero. Extending the copies leaves the
            // element's own edges unchanged.
            Line2 edge1Mod = edge1;
            Line2 edge2Mod = edge2;
            if (!Util.NearZero(edge1OverlaphFront) || !Util.NearZero(edge1OverlapBack) || !Util.NearZero(edge2OverlaphFront) || !Util.NearZero(edge2OverlapBack))
            {
                edge1Mod = new Line2(edge1);
                edge1Mod.Extend(edge1OverlaphFront, edge1OverlapBack);
                edge2Mod = new Line2(edge2);
                edge2Mod.Extend(edge2OverlaphFront, edge2OverlapBack);
            }
            Poly2 poly = new Poly2();
            poly.Closed = true;

            poly.Points.Add(new Vector2(edge1Mod.p1.x, edge1Mod.p1.y));
            poly.Points.Add(new Vector2(edge1Mod.p2.x, edge1Mod.p2.y));

            // Edge1 is added forwards and edge2 backwards so the closed outline does not cross
            // itself. If edge2 already runs opposite to edge1, its own order already leads back.
            if (edge1Dir.NearEqual(edge2Dir))
            {
                poly.Points.Add(new Vector2(edge2Mod.p2.x, edge2Mod.p2.y));
                poly.Points.Add(new Vector2(edge2Mod.p1.x, edge2Mod.p1.y));
            }
            else
            {
                poly.Points.Add(new Vector2(edge2Mod.p1.x, edge2Mod.p1.y));
                poly.Points.Add(new Vector2(edge2Mod.p2.x, edge2Mod.p2.y));
            }
            return poly;
        }

        /// <summary>
        /// Creates a planar outline.
        /// </summary>
        /// <returns>An outline poly.</returns>
        public Poly3 CreateOutlinePoly3()
        {
            Poly2 poly2 = CreateOutlinePoly2(0.0, false);
            // Clockwise winding is set before raising the outline into the XZ plane, where it is
            // swept along Y.
            poly2.Winding = Util.WindingRule.WindingRuleClockwise;

            return poly2.Raise(Util.AxisType.AxisTypeY, Plane.planeXZ);
        }

        /// <summary>
        /// Sets a profile related to this element.
        /// </summary>
        /// <param name="width">The width of the profile mantle.</param>
        /// <param name="depth">The depth of the profile mantle.</param>
        public void SetProfile(double width, double depth)
        {
            // Ignored when there is no parent or construction. The construction supplies the
            // profile and updates profileID through the ref argument.
            if ((parent != null) && (parent.Parent != null))
                profile = parent.Parent.SetProfile(width, depth, ref profileID);
        }

        /// <summary>
        /// Sets a profile related to this element.
        /// </summary>
        /// <param name="newProfile">The new profile.</param>
        public void SetProfile(Profile newProfile)
        {
            if (parent == null)
                return;
            // The construction may return its own stored profile instead of the argument, and it
            // updates profileID.
            profile = parent.Parent.SetProfile(newProfile, ref profileID);
        }
        #endregion

        #region Reconstruction

        /// <summary>
        /// Reconstructs the references.
        /// </summary>
        /// <param name="parentFrame">Parent frame.</param>
        public virtual void ReconstructReferences(FrameBase parentFrame)
        {
            parent = parentFrame;
            // An out-of-range id, including a negative one, falls back to the first profile. This
            // requires the construction to hold at least one profile.
            if ((profileID < 0) || (profileID >= parent.Parent.Profiles.Count))
                profile = parent.Parent.Profiles[0];
            else
                profile = parent.Parent.Profiles[profileID];
        }

        #endregion

        #region Properties
        #endregion

        #region Members

        /// <summary>
        /// Parent.
        /// </summary>
        protected FrameBase parent;

        /// <summary>
        /// Offset in depth direction.
        /// </summary>
        protected double depthOffset;

        /// <summary>
        /// The material index of the inside.
        /// </summary>
        protected int matIndexInside;

        /// <summary>
        /// The material index of the outside.
        /// </summary>
        protected int matIndexOutside;

        /// <summary>
        /// A profile.
        /// </summary>
        protected Profile profile;

        /// <summary>
        /// The ID of a profile.
        /// </summary>
        private int profileID;

        /// <summary>
        /// The central axis.
        /// </summary>
        protected Line2 axis;

        /// <summary>
        /// The first edge curve.
        /// </summary>
        protected Line2 edge1;

        /// <summary>
        /// The second edge curve.
        /// </summary>
        protected Line2 edge2;

        #endregion

        #region Private methods

        /// <summary>
        /// Copies to.
        /// </summary>
        /// <param name="dest">Destination element.</param>
        private void doCopyTo(ElementBase dest)
        {
            // The parent is shared, not copied.
            dest.parent = parent;
            dest.depthOffset = depthOffset;
            dest.matIndexInside = matIndexInside;
            dest.matIndexOutside = matIndexOutside;
            dest.profile = profile;
            // Without a profile the id is kept as is. With one, the id is looked up again in the
            // destination parent's list so it matches that list.
            if (profile == null)
                dest.profileID = profileID;
            else
                dest.profileID = dest.parent.Parent.Profiles.IndexOfReference(dest.profile);
            dest.axis.CopyValuesFrom(axis);
            dest.edge1.CopyValuesFrom(edge1);
            dest.edge2.CopyValuesFrom(edge2);
        }

        #endregion
    }

    /// <summary>
    /// Element of a frame that belongs to a mullion-section of this frame.
    /// </summary>
    [System.Serializable]
    public class ElementFrameMullion : ElementFrame
    {
        #region Methods

        /// <see cref="System.ICloneable.Clone"/>
        public override object Clone()
        {
            return new ElementFrameMullion(this);
        }

        /// <see cref="ElementBase.GetTypeName"/>
        public override string GetTypeName()
        {
            return ResourceHelper.GetString("strElementFrameMullion");
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameMullion"/> class.
        /// </summary>
        /// <param name="parentFrame">Parent frame.</param>
        public ElementFrameMullion(FrameBase parentFrame)
            : base(parentFrame)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameMullion"/> class.
        /// </summary>
        /// <param name="parentFrame">Parent frame</param>
        /// <param name="node1">First node.</param>
        /// <param name="node2">Second node. Must be at the same raster column position or raster row position.</param>
        public ElementFrameMullion(FrameBase parentFrame, RasterNode node1, RasterNode node2)
            : base(parentFrame, node1, node2)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameMullion"/> class.
        /// </summary>
        /// <param name="source">Source element.</param>
        public ElementFrameMullion(ElementFrameMullion source)
            : base(source)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameMullion"/> class using an archive.
        /// </summary>
        /// <param name="info">Info.</param>
        /// <param name="context">Context.</param>
        protected ElementFrameMullion(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
        #endregion
    }

    /// <summary>
    /// Element of a frame that extends the mullion to the bounding polygon (parts above frame, no circle support).
    /// </summary>
    [System.Serializable]
    public class ElementFrameExtension : ElementBase
    {
        #region Methods

        /// <see cref="System.ICloneable.Clone"/>
        public override object Clone()
        {
            return new ElementFrameExtension(this);
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameExtension"/> class.
        /// </summary>
        /// <param name="parentFrame">Parent.</param>
        /// <param name="defaultProfile">Default profile.</param>
        public ElementFrameExtension(FrameBase parentFrame, Profile defaultProfile)
            : base(parentFrame, defaultProfile)
        {
            // -1 means the extension is not yet tied to any grid cell.
            posID = -1;
            external = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameExtension"/> class.
        /// </summary>
        /// <param name="source">Source element.</param>
        public ElementFrameExtension(ElementFrameExtension source)
            : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");
            posID = source.posID;
            external = source.external;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameExtension"/> class using an archive.
        /// </summary>
        /// <param name="info">Info.</param>
        /// <param name="context">Context.</param>
        protected ElementFrameExtension(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            // These keys must match the ones written in GetObjectData.
            posID = info.GetInt32("posID");
            external = info.GetBoolean("external");
        }

        #endregion

        #region ICopyable implementation

        /// <see cref="ElementBase.CopyValuesFrom"/>
        public override void CopyValuesFrom(ElementBase source)
        {
            base.CopyValuesFrom(source);
            // The base call returns early on self-copy but this method continues, so the check is
            // repeated here.
            if (source == this)
                return;
            // A source of another element type throws after the base values have already been
            // copied.
            ElementFrameExtension fe = (source as ElementFrameExtension);
            if (fe == null)
                throw new BaseArgumentException("Parameter has not type 'ElementFrameExtension'.", "source");
            posID = fe.posID;
            external = fe.external;
        }

        #endregion

        #region ISerializable Implementation

        /// <see cref="ElementBase.GetObjectData"/>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("posID", posID);
            info.AddValue("external", external);
        }

        #endregion

        #region GeneralInformation

        /// <see cref="ElementBase.GetTypeName"/>
        public override string GetTypeName()
        {
            // External extensions get their own label.
            if (external)
                return ResourceHelper.GetString("strElementFrameExtensionExternal");
            else
                return ResourceHelper.GetString("strElementFrameExtension");
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the identifier, indicating, to which combination of frame columns and frame rows this element is related to.
        /// </summary>
        /// <value>The Index into the grid cell array, which this element is related to.</value>
        public int PosID
        {
            get
            {
                return posID;
            }
            set
            {
                posID = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="ElementFrameExtension"/> is extend to the outside or not.
        /// </summary>
        /// <value><c>true</c> if external; otherwise, <c>false</c>.</value>
        public bool External
        {
            get
            {
                return external;
            }
            set
            {
                external = value;
            }
        }

        #endregion

        #region Members

        /// <summary>
        /// This value indicates, to which combination of frame columns and frame rows this element is related to.
        /// </summary>
        private int posID;

        /// <summary>
        /// Indicates whether the extension is supposed to extend over the upper (or lower) bounding yet also below the frame (true) or
        /// just stops at the lower bounding corners (false).
        /// </summary>
        private bool external;
        #endregion
    }

    /// <summary>
    /// Element of a frame that belongs to a transom-section of this frame.
    /// </summary>
    [System.Serializable]
    public class ElementFrameTransom : ElementFrame
    {
        #region Methods

        /// <see cref="System.ICloneable.Clone"/>
        public override object Clone()
        {
            return new ElementFrameTransom(this);
        }

        /// <see cref="ElementBase.GetTypeName"/>
        public override string GetTypeName()
        {
            return ResourceHelper.GetString("strElementFrameTransom");
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameTransom"/> class.
        /// </summary>
        /// <param name="parentFrame">Parent frame.</param>
        public ElementFrameTransom(FrameBase parentFrame)
            : base(parentFrame)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameTransom"/> class.
        /// </summary>
        /// <param name="parentFrame">Parent frame.</param>
        /// <param name="node1">First node.</param>
        /// <param name="node2">Second node. Must be at the same raster column position or raster row position.</param>
        public ElementFrameTransom(FrameBase parentFrame, RasterNode node1, RasterNode node2)
            : base(parentFrame, node1, node2)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameTransom"/> class.
        /// </summary>
        /// <param name="source">Source element.</param>
        public ElementFrameTransom(ElementFrameTransom source)
            : base(source)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFrameTransom"/> class using an archive.
        /// </summary>
        /// <param name="info">Info.</param>
        /// <param name="context">Context.</param>
        protected ElementFrameTransom(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
        #endregion
    }
}
