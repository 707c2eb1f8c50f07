using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa.Elements.PathConstruction
{
    /// <summary>
    /// Implements a straight segment of a path.
    /// </summary>
    [Serializable]
    public class PathSegment : ICopyable<PathSegment>, ICloneable, ISerializable, ICyDialogDefaultsProvider
    {
        #region Variables

        private string description;
        private Line3 segmentLine;
        private Guid guid;
        private int pathIndex;
        private int index;
        private Line3 flattenLine;
        private AECMaterial material;
        private Poly2 topViewPoly;
        private double width;

        private bool isLastSegment;
        /// <summary>
        /// Represents a list of solids that make up the <see cref="PathSegment"/>.
        /// </summary>
        private SolidCollList solids = new SolidCollList();
        bool userChanged = false;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="PathSegment"/> and sets the parameters of this
        /// segment.
        /// </summary>
        /// <param name="segmentLine">The line representing the segment in 3D.</param>
        /// <param name="width">The width of the segment.</param>
        /// <param name="index">The index of the segment in the path.</param>
        /// <param name="pathIndex">The index of the path of this segment. This allows segment to check the path
        /// it belongs to and thus make decisions about the flattening of its line.</param>
        public PathSegment(Line3 segmentLine, double width, int index, int pathIndex)
        {
            this.segmentLine = segmentLine;
            this.width = width;
            this.flattenLine = new Line3(segmentLine);
            // Flattening keeps the x-y of both endpoints and drops the higher end to the lower z,
            // so the flattened line is horizontal at the segment's minimum height. Example:
            // endpoints at z 1.0 and 2.5 both become 1.0.
            if (flattenLine.p1.z < flattenLine.p2.z)
                flattenLine.p2.z = flattenLine.p1.z;
            else
                flattenLine.p1.z = flattenLine.p2.z;

            this.index = index;
            this.pathIndex = pathIndex;
            // The description is built from the index given here. A later change of Index does not
            // rename the segment.
            description = "Segment " + index.ToString();
        }

        public PathSegment(SerializationInfo info, StreamingContext context)
        {
            // Names are matched one at a time, so a saved stream may lack any name. A missing
            // entry leaves the field at its default: null lines, width 0, index 0.
            SerializationInfoEnumerator enumerator = info.GetEnumerator();
            // Material and solids are never written by GetObjectData. After loading, material is
            // null and solids is an empty list, so the caller must assign both again.
            while (enumerator.MoveNext())
            {
                switch (enumerator.Name)
                {
                    case "segmentLine":     segmentLine = info.GetValue(enumerator.Name, typeof(Line3)) as Line3;   break;
                    case "flattenLine":     flattenLine = info.GetValue(enumerator.Name, typeof(Line3)) as Line3;   break;
                    case "description":     description = info.GetString(enumerator.Name);                          break;
                    case "guid":            guid = (Guid)info.GetValue(enumerator.Name, typeof(Guid));              break;
                    case "topViewPoly":     topViewPoly = (Poly2)info.GetValue(enumerator.Name, typeof(Poly2));     break;
                    case "width":           width = info.GetDouble("width");                                        break;
                    case "index":           index = info.GetInt32("index");                                         break;
                    case "pathIndex":       pathIndex = info.GetInt32("pathIndex");                                 break;
                    case "isLastSegment":   isLastSegment = info.GetBoolean(enumerator.Name);                       break;
                    case "userChanged":     userChanged = info.GetBoolean(enumerator.Name);                         break;
                }
            }
        }

        /// <summary>
        /// Copy constructor. Initializes a new instance of <see cref="PathSegment"/> and copies all
        /// local fields of the provided source <see cref="PathSegment"/>.
        /// </summary>
        /// <param name="source">The source <see cref="PathSegment"/> to be copied.</param>
        public PathSegment(PathSegment source)
        {
            // Copying is driven by the source's virtual CopyLocalFieldsTo. A derived source can
            // therefore fill extra fields of this instance, but only those it declares in its own
            // override.
            source.CopyLocalFieldsTo(this);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the Guid value of this <see cref="PathSegment"/>.
        /// </summary>
        public Guid Guid
        {
            get { return guid; }
            set { guid = value; } 
        }

        /// <summary>
        /// Gets or sets the description of this <see cref="PathSegment"/>.
        /// </summary>
        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        /// <summary>
        /// Gets or sets the 3D line representing this <see cref="PathSegment"/>.
        /// </summary>
        public Line3 SegmentLine
        {
            get { return segmentLine; }
            set { segmentLine = value; }
        }

        /// <summary>
        /// Gets the vertical angle of <see cref="PathSegment"/>.
        /// </summary>
        public double VertAngle
        {
            get { return segmentLine.GetAngleTo(PlaneType.XY); }
        }

        /// <summary>
        /// Gets the horizontal angle of <see cref="PathSegment"/>.
        /// </summary>
        public double HoriAngle
        {
            get { return new Line2(segmentLine).Angle; }
        }

        /// <summary>
        /// Gets the index of the <see cref="Path"/> containing this <see cref="PathSegment"/>.
        /// This might be usefull to switch path-specific flattening algorithms.
        /// </summary>
        public int PathIndex
        {
            get { return pathIndex; }
        }

        /// <summary>
        /// Gets or sets the index of this <see cref="PathSegment"/>.
        /// </summary>
        public int Index
        {
            get { return index; }
            protected set { index = value; }
        }

        /// <summary>
        /// Gets or sets the flatten 3D representation of this <see cref="PathSegment"/>. It always has the same start and end x-y, but
        /// the z-value might be different.
        /// </summary>
        public Line3 FlattenLine
        {
            get { return flattenLine; }
            set { flattenLine = value; }
        }

        /// <summary>
        /// Gets or sets the <see cref="AECMaterial"/> of this <see cref="PathSegment"/>.
        /// </summary>
        public AECMaterial Material
        {
            get { return material; }
            set { material = value; }
        }

        /// <summary>
        /// Gets or sets the top view 2D polygon of this <see cref="PathSegment"/>. If no polygon has been set, it is
        /// calculated from the flattened line and the width of the segment.
        /// </summary>
        public Poly2 TopViewPoly
        {
            // A stored polygon always wins. Otherwise a fresh polygon is built on each read from
            // the current flattenLine and width, with no cut, and it is not cached.
            get { return topViewPoly ?? GetTopViewPoly(width, SegmentCutType.None); }
            set { topViewPoly = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="PathSegment"/> is last in its <see cref="Path"/> or not.
        /// </summary>
        public bool IsLastSegment
        {
            get { return isLastSegment; }
            set { isLastSegment = value; }
        }

        /// <summary>
        /// Gets or sets a list of <see cref="Solid"/> instances that this segment is visualized with.
        /// </summary>
        public SolidCollList Solids
        {
            get { return solids; }
            set { solids = value; }
        }

        /// <summary>
        /// Get or sets a value indicating whether this <see cref="PathSegment"/> has been changed by the user manually.
        /// </summary>
        public bool UserChanged
        {
            get { return userChanged; }
            set { userChanged = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="PathSegment"/> is last in some <see cref="Path"/>
        /// row - a consetutive sequence of horizontal paths.
        /// </summary>
        public bool LastInRow
        {
            get; set;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Copies the values of this <see cref="PathSegment"/> instance to the provided <paramref name="destination"/>. Derived classes should override
        /// this method to provide value copying.
        /// </summary>
        /// <param name="destination">The destination <see cref="PathSegment"/>.</param>
        public virtual void CopyValuesTo(PathSegment destination)
        {
        }

        /// <summary>
        /// Copies the values of the provided <paramref name="source"/> parameter to this <see cref="PathSegment"/>. Derived classes
        /// should override this method to provide value copying.
        /// </summary>
        /// <param name="source">The source <see cref="PathSegment"/>.</param>
        public virtual void CopyValuesFrom(PathSegment source)
        {
            // Forwards to the source's CopyValuesTo. The base implementation is empty, so copying
            // only happens when a derived class overrides it.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Line and polygon values are deep-copied, so the target shares no geometry with this
        /// instance. Material, solids and LastInRow are not copied: material is null in the copy,
        /// and LastInRow keeps its default.
        /// </summary>
        protected virtual void CopyLocalFieldsTo(PathSegment target)
        {
            target.segmentLine = new Line3(this.segmentLine);
            target.flattenLine = new Line3(this.flattenLine);
            target.description = this.description;
            target.guid = this.Guid;
            target.pathIndex = this.pathIndex;
            target.index = this.index;
            // When the source has no stored polygon, the target keeps its own value. For a new
            // copy that value is null, so its polygon is computed on demand.
            if (this.topViewPoly != null)
                target.topViewPoly = new Poly2(this.topViewPoly);
            target.width = this.width;
            target.isLastSegment = this.isLastSegment;
            target.userChanged = this.userChanged;
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>A copy of this <see cref="PathSegment"/>.</returns>
        public virtual object Clone()
        {
            PathSegment newSeg = new PathSegment(this);
            return newSeg;
        }

        /// <summary>
        /// Populates a <see cref="SerializationInfo"/> with the data needed to serialize this instance of <see cref="PathSegment"/>.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/> to populate with data.</param>
        /// <param name="context">The destination (see <see cref="StreamingContext"/>) for this serialization.</param>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("segmentLine", segmentLine);
            info.AddValue("flattenLine", flattenLine);
            info.AddValue("description", description);
            info.AddValue("guid", guid);
            info.AddValue("userChanged", userChanged);
            // This may write null. The deserializing constructor then stores null, and TopViewPoly
            // goes back to computing the polygon.
            info.AddValue("topViewPoly", topViewPoly);
            info.AddValue("width", width);
            info.AddValue("index", index);
            info.AddValue("pathIndex", pathIndex);
            info.AddValue("isLastSegment", isLastSegment);
        }

        /// <summary>
        /// Calculates and returns the top view 2D polygon representing this segment.
        /// </summary>
        /// <param name="width">The width of the segment, required to create parallel lines.</param>
        /// <param name="cutType">A value indicating whether or not the start and/or the end of the segment should be extended
        /// to better match other surrounding segments</param>
        /// <returns>A 2D polygon representing this segment.</returns>
        public virtual Poly2 GetTopViewPoly(double width, SegmentCutType cutType)
        {
            // A stored polygon is returned as is, so both width and cutType are ignored. The same
            // instance is returned, so a caller that edits it changes this segment.
            if (topViewPoly != null) return topViewPoly;

            Poly2 poly = new Poly2();

            // The two parallels lie half the width to each side of the flattened line. Example:
            // width 0.3 gives offsets of +0.15 and -0.15.
            Line2 right = new Line2(flattenLine).CreateParallel(width / 2);
            Line2 left = new Line2(flattenLine).CreateParallel(-width /2);

            if (cutType != SegmentCutType.None)
            {
                // Each flagged end grows by the full width, not half of it, so neighbouring
                // segments overlap at corners. Example: width 0.3 with Start|End lengthens both
                // sides by 0.3 at each end.
                right.Extend(cutType.HasFlag(SegmentCutType.Start) ? width : 0, cutType.HasFlag(SegmentCutType.End) ? width : 0);
                left.Extend(cutType.HasFlag(SegmentCutType.Start) ? width : 0, cutType.HasFlag(SegmentCutType.End) ? width : 0);
            }
            // The points go out along the right side and back along the left side, so the four
            // corners form one loop with no crossing edges.
            poly.Points.Add(right.p1);
            poly.Points.Add(right.p2);
            poly.Points.Add(left.p2);
            poly.Points.Add(left.p1);

            poly.Closed = true;
            poly.Winding = WindingRule.NonZero;
            poly.Closed = true;

            return poly;
        }

        /// <summary>
        /// Updates the length of this <see cref="PathSegment"/> by factor <paramref name="difference"/> in the first place. Implement
        /// your updating algorithm here in derived classes.
        /// </summary>
        /// <param name="difference">The update length factor.</param>
        public virtual void UpdateLength(double difference)
        {

        }

        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Base segments keep no stored defaults. Returning false reports that nothing was
            // read.
            return false;
        }

        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return false;
        }
        #endregion
    }
}
