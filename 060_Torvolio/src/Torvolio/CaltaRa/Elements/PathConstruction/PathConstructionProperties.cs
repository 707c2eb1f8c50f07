/*
 * Holds the settings and geometry of a path element that is built along lines: a cross-section
 * profile, the source lines, the polylines those lines are cut into, and one list of PathSegment
 * objects per polyline. CreateSegments turns each polyline's consecutive point pairs into
 * segments, and CreateFace builds the profile from the width and height. The segment lists and
 * segmentedPath are shared state kept in step: segments[i][j] spans points j and j+1 of polyline
 * i, and EditLength and RemoveSegment change both together. Values move between instances through
 * CopyValuesTo, which the copy constructor and Clone use, through serialization, and through
 * configuration defaults.
 */
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Point = Torvolio.CyMath.Vector3;
using Poly2 = Torvolio.CyMath.Geo2D.Poly2;
using Profile2 = Torvolio.CyMath.Geo2D.Profile2;


namespace Torvolio.CaltaRa.Elements.PathConstruction
{
    [Serializable]
    public class PathConstructionProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Variablen

        /// <summary>
        /// Default cross-section size of 0.1 by 0.1. CreateFace uses these fields directly for the
        /// rectangle profile.
        /// </summary>
        protected double height = 0.1;
        protected double width = 0.1;

        /// <summary>
        /// The plane type is stored and serialized as an int, and read back with GetInt32.
        /// </summary>
        protected PathPlaneType planeType;

        #endregion
        #region Felder

        /// <summary>
        /// Cross-section profile. When it is set, the Width and Height properties report its
        /// bounding box instead of the fields.
        /// </summary>
        private Profile2 face;
        private MeasurePosition editType;
        private ProfileType profileType;
        /// <summary>
        /// One source line per path section. EditLength indexes it by PathSegment.PathIndex, the
        /// same index that is used for segments and segmentedPath.
        /// </summary>
        private Line3List paths = new Line3List();
        /// <summary>
        /// Outer index is the polyline in segmentedPath, inner index is the segment within it. A
        /// polyline with n points has n - 1 segments when the two are in step.
        /// </summary>
        private BaseList<BaseList<PathSegment>> segments = new BaseList<BaseList<PathSegment>>();

        /// <summary>
        /// Chooses which line EditLength measures and edits: FlattenLine when true, SegmentLine
        /// when false. Only the true case changes geometry.
        /// </summary>
        private bool flatPathWidth = true;
        private Poly3List segmentedPath = new Poly3List();
        private double segmentLength;
        private bool userChanged = false;
        private bool withSegments = true;
        private bool averageSegmentLength;
        /// <summary>
        /// Only reported by RealSegmentLength while averageSegmentLength is set.
        /// </summary>
        private double realSegmentLength;
        private bool useNextLargestSegSize;

        #endregion

        #region Konstruktor

        /// <summary>
        /// Builds a new instance with the default materials and a rectangle face made from the
        /// default width and height.
        /// </summary>
        public PathConstructionProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
        {

            Initialize();
        }

        /// <summary>
        /// The CopyValuesTo call resolves to the override below, which also deep-copies this
        /// class's own values because the target is a PathConstructionProperties.
        /// </summary>
        public PathConstructionProperties(AECProperties source) : base(source)
        {
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Loads a saved instance. Any read failure is swallowed, so the fields that were not read
        /// keep their initial values. The face is then rebuilt and the segments refreshed in the
        /// finally block in every case.
        /// </summary>
        public PathConstructionProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            try
            {
                height = info.GetDouble("height");
                width = info.GetDouble("width");
                paths = (Line3List)info.GetValue("paths", typeof(Line3List));
                profileType = (ProfileType)info.GetValue("profileType", typeof(ProfileType));
                segmentLength = info.GetDouble("segmentLength");
                userChanged = info.GetBoolean("userChanged");
                segmentedPath = (Poly3List)info.GetValue("segmentedPath", typeof(Poly3List));
                withSegments = info.GetBoolean("withSegments");
                averageSegmentLength = info.GetBoolean("averageSegmentLength");
                realSegmentLength = info.GetDouble("realSegmentLength");
                useNextLargestSegSize = info.GetBoolean("useNextLargestSegSize");
                face = (Profile2)info.GetValue("face", typeof(Profile2));
                planeType = (PathPlaneType)info.GetInt32("planeType");

                try
                {
                    // GetObjectData stores the lists as "segments0".."segmentsN" plus "segCount",
                    // so a missing combined "segments" entry throws here and the indexed form is
                    // read in the catch.
                    segments = info.GetValue("segments", typeof(BaseList<BaseList<PathSegment>>)) as BaseList<BaseList<PathSegment>>;
                }

                catch
                {
                    segments = new BaseList<BaseList<PathSegment>>();
                    int count = info.GetInt32("segCount");
                    for (int i = 0; i < count; i++)
                    {
                        segments.Add(info.GetValue("segments" + i.ToString(), typeof(BaseList<PathSegment>)) as BaseList<PathSegment>);
                    }
                }
            }
            catch { }
            finally
            {
                // The segment lists read above are kept and only get their geometry from
                // segmentedPath. They are rebuilt only when their count does not match it.
                CreateFace(true);
                // If every read succeeded, the counts usually match and the lists loaded above are
                // kept. If the outer catch fired before segmentedPath was read, segmentedPath is
                // still empty, so no segments are built.
                CreateSegments(segments.Count != segmentedPath.Count);
            }
        }
        #endregion
        #region Eigenschaften

        public Profile2 Face
        {
            get { return face; }
            set { face = value; }
        }

        public Line3List Path
        {
            get { return paths; }
            set { paths = value; }
        }

        public Poly3List SegmentedPath
        {
            get { return segmentedPath; }
        }
        #endregion
        #region Methoden

        /// <summary>
        /// With changeSegments set, the lists are cleared and rebuilt one per polyline. Otherwise
        /// segments[i] must already exist for each polyline, and only lists whose length equals
        /// PointCount - 1 get new FlattenLine and SegmentLine values. A list with any other length
        /// is left unchanged. A userWidth above zero replaces the width field as the segment width.
        /// </summary>
        public virtual void CreateSegments(bool changeSegments, double userWidth = 0)
        {
            if (changeSegments)
            {
                segments.Clear();
            }

            for (int i = 0; i < segmentedPath.Count; i++)
            {
                Poly3 poly = segmentedPath[i];
                // A null polyline ends the whole method, so polylines after it get no segments.
                if (poly == null) return;

                BaseList<PathSegment> newSegments = new BaseList<PathSegment>();
                for (int j = 0; j < poly.PointCount - 1; j++)
                {
                    SegmentPosition position = i == segmentedPath.Count - 1 && j == poly.PointCount - 2 ? SegmentPosition.LastSegment : j == poly.PointCount - 2 ? SegmentPosition.FirstSegment : SegmentPosition.Inside;
                    // Example: a polyline with 4 points gives j = 0, 1, 2, which is three segments
                    // along point pairs (0,1), (1,2) and (2,3), each tagged with j and polyline
                    // index i.
                    PathSegment newSegment = AddPathSegment(new Line3(poly.Points[j], poly.Points[j + 1]), j, i, changeSegments, userWidth, position);
                    if (changeSegments)
                    {
                        newSegments.Add(newSegment);
                    }
                    else if (segments[i].Count == poly.PointCount - 1)
                    {
                        // Copying into the existing objects keeps their identity, Guid and
                        // user-changed state, so CurrentSegment and FindSegment lookups stay
                        // valid.
                        segments[i][j].FlattenLine.CopyValuesFrom(newSegment.FlattenLine);
                        segments[i][j].SegmentLine.CopyValuesFrom(newSegment.SegmentLine);
                    }
                }

                if (changeSegments)
                {
                    segments.Add(newSegments);
                }
            }
        }

        /// <summary>
        /// The base implementation uses only the line, the width and the two indices. It builds a
        /// segment with userWidth when that is positive and with the width field otherwise.
        /// </summary>
        protected virtual PathSegment AddPathSegment(Line3 line3, int index, int pathIndex, bool createNew, double userWidth = 0, SegmentPosition segPos = SegmentPosition.Inside)
        {
            return new PathSegment(line3, userWidth > 0 ? userWidth : width, index, pathIndex);
        }

        public BaseList<BaseList<PathSegment>> Segments
        {
            get => segments;
            set => segments = value;
        }

        public PathSegment CurrentSegment { get; set; }

        /// <summary>
        /// When a face exists, the height comes from its bounding box rather than from the height
        /// field.
        /// </summary>
        public virtual double Height
        {
            get
            {
                if (face != null)
                {
                    return face.GetBBox().Height;
                }

                return height;
            }
            set
            {
            }
        }

        /// <summary>
        /// Same rule as Height, for the bounding-box width. CreateFace uses this property for the
        /// circle profile but the raw fields for the rectangle.
        /// </summary>
        public virtual double Width
        {
            get
            {
                if (face != null)
                {
                    return face.GetBBox().Width;
                }

                return width;
            }
            set
            {
            }
        }

        public MeasurePosition EditType
        {
            get => editType;
            set => editType = value;
        }

        public ProfileType ProfileType
        {
            get => profileType;
            set => profileType = value;
        }

        public virtual double SegmentLength
        {
            get => segmentLength;
            set => segmentLength = value;
        }
        public bool FlatSegmentWidth
        {
            get => flatPathWidth;
            set => flatPathWidth = value;
        }

        /// <summary>
        /// True when the flag is set. Otherwise, with segments on, every polyline's list is
        /// checked for a segment changed by the user.
        /// </summary>
        public bool UserChanged
        {
            get
            {
                if (userChanged)
                {
                    return true;
                }

                if (withSegments)
                {
                    foreach (BaseList<PathSegment> segs in segments)
                    {
                        foreach (PathSegment ps in segs)
                        {
                            if (ps.UserChanged)
                            {
                                return true;
                            }
                        }
                    }
                }

                if (userChanged)
                {
                    return withSegments;
                }

                return false;
            }
            set => userChanged = value;
        }
        public bool WithSegments
        {
            get => withSegments;
            set => withSegments = value;
        }

        public bool AverageSegmentLength
        {
            get => averageSegmentLength;
            set => averageSegmentLength = value;
        }

        /// <summary>
        /// Example: with averageSegmentLength false, the getter returns segmentLength even after a
        /// value is assigned, because the setter only writes realSegmentLength.
        /// </summary>
        public double RealSegmentLength
        {
            get
            {
                if (averageSegmentLength)
                {
                    return realSegmentLength;
                }
                return segmentLength;
            }
            set => realSegmentLength = value;
        }

        public bool UseNextLargestSegSize
        {
            get => useNextLargestSegSize;
            set => useNextLargestSegSize = value;
        }

        public PathPlaneType PlaneType
        {
            get => planeType;
            set => planeType = value;
        }

        /// <summary>
        /// Produces a copy through the copy constructor. Paths, segments and the face are copied
        /// element by element, not shared.
        /// </summary>
        public override object Clone()
        {
            return new PathConstructionProperties(this);
        }

        /// <summary>
        /// Visual materials are disposed before the list is cleared. The list is left empty when
        /// the database returns no material for the path-laying default.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            if (materials.Count > 0)
            {
                materials.DisposeVisuMaterials();
                materials.Clear();
            }

            AECMaterial railingMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatPathLaying"), false, true);
            if (railingMat != null)
            {
                materials.Add(railingMat);
            }
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Keys written here must match the names read in the deserializing constructor. The
            // segment lists go under one key per list plus a count, not under a single "segments"
            // key.
            base.GetObjectData(info, context);
            info.AddValue("profileType", profileType);
            info.AddValue("height", height);
            info.AddValue("width", width);
            info.AddValue("paths", paths);
            for (int i = 0; i < segments.Count; i++)
            {
                info.AddValue("segments" + i.ToString(), segments[i]);
            }

            info.AddValue("segCount", segments.Count);

            info.AddValue("segmentLength", segmentLength);
            info.AddValue("userChanged", userChanged);
            info.AddValue("segmentedPath", segmentedPath);
            info.AddValue("withSegments", withSegments);
            info.AddValue("averageSegmentLength", averageSegmentLength);
            info.AddValue("realSegmentLength", realSegmentLength);
            info.AddValue("useNextLargestSegSize", useNextLargestSegSize);
            info.AddValue("face", face);
            info.AddValue("planeType", planeType);
        }

        /// <summary>
        /// Adds no pages by itself. It raises the adding and added events with the same arguments,
        /// in that order, and always reports success.
        /// </summary>
        public virtual bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(eventArgs);
            FireAddedDialogPages(eventArgs);

            return true;
        }
        /// <summary>
        /// A missing category leaves every value unchanged and returns false. A stored face that is
        /// not a Profile2 sets face to null through the as-cast.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory != null)
            {
                width = configCategory.GetValue("width", width);
                height = configCategory.GetValue("height", height);
                face = configCategory.GetValue("face", face) as Profile2;
            }

            return configCategory != null;
        }

        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory == null) return false;

            configCategory.SetValue("width", width);
            configCategory.SetValue("height", height);
            configCategory.SetValue("face", face);

            return true;
        }
        /// <summary>
        /// The base values are copied first. The type-specific copy runs only when the destination
        /// is a PathConstructionProperties.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            base.CopyValuesTo(destination);

            if (destination is PathConstructionProperties pathProp)
            {
                CopyValuesTo(pathProp);
            }
        }

        /// <summary>
        /// Creates a deep copy. Path lines and segments are duplicated, and CurrentSegment in the
        /// destination is pointed at the clone of this instance's CurrentSegment, so it refers into
        /// the destination's own lists and not back into the source.
        /// </summary>
        private void CopyValuesTo(PathConstructionProperties destination)
        {
            if (paths != null && destination.paths == null)
            {
                destination.paths = new Line3List();
                foreach (Line3 l in paths)
                {
                    destination.paths.Add(new Line3(l));
                }
            }
            else
            {
                destination.paths.Clear();
                foreach (Line3 l in paths)
                {
                    destination.paths.Add(new Line3(l));
                }
            }
            // The destination's segment lists are always replaced, never merged.
            destination.segments = new BaseList<BaseList<PathSegment>>();
            foreach (BaseList<PathSegment> segs in segments)
            {
                BaseList<PathSegment> pathSegs = new BaseList<PathSegment>();
                foreach (PathSegment seg in segs)
                {
                    pathSegs.Add(seg.Clone() as PathSegment);
                    if (seg == CurrentSegment)
                    {
                        destination.CurrentSegment = pathSegs[pathSegs.Count - 1];
                    }
                }

                destination.segments.Add(pathSegs);
            }

            // editType is copied only when a face exists. Without a face, the destination keeps
            // its own face and editType.
            if (face != null)
            {
                if (destination.face == null)
                {
                    destination.face = new Profile2(face);
                }
                else
                {
                    destination.face.CopyValuesFrom(face);
                }

                destination.editType = editType;
            }
            destination.profileType = profileType;
            destination.segmentLength = segmentLength;
            destination.userChanged = userChanged;
            destination.withSegments = withSegments;
            destination.averageSegmentLength = averageSegmentLength;
            destination.realSegmentLength = realSegmentLength;
            destination.useNextLargestSegSize = useNextLargestSegSize;
            destination.planeType = planeType;
            // segmentedPath is copied into the destination's existing list rather than replacing
            // that list.
            destination.segmentedPath.CopyValuesFrom(segmentedPath);
        }

        /// <summary>
        /// Asks for a new length of CurrentSegment and moves one end of it. Start moves p1 and End
        /// moves p2, while Inside does nothing and returns false. CurrentSegment must be set before
        /// the call. The neighbour that shares the moved end is shortened by the same amount, or
        /// removed when it is shorter than the change, and the matching points in segmentedPath are
        /// updated. It returns true and sets userChanged only when flatPathWidth is true and the
        /// dialog was confirmed.
        /// </summary>
        public bool EditLength(MeasurePosition measurePos)
        {
            bool retVal = false;
            EditType = measurePos;
            if (measurePos != MeasurePosition.Inside)
            {
                ChangeElementDialog cUi = new ChangeElementDialog();
                double oldLength;
                if (flatPathWidth)
                {
                    oldLength = CurrentSegment.FlattenLine.Length;
                }
                else
                {
                    oldLength = CurrentSegment.SegmentLine.Length;
                }

                // The dialog shows the old length rounded to 3 decimals, while diff below is taken
                // against the unrounded length.
                cUi.Initialize(Strings.strSegmentLength, Strings.strSegmentLength, Util.Round(oldLength, 3));
                if (cUi.ShowDialog() == DialogResult.OK)
                {
                    // Example: an old length of 2.0 and an entry of 2.5 give diff 0.5, which
                    // lengthens this segment and shortens its neighbour by 0.5. An entry of 1.5
                    // gives -0.5, which lengthens the neighbour, and that neighbour is then never
                    // removed.
                    double diff = cUi.Length - oldLength;
                    if (EditType == MeasurePosition.Start)
                    {
                        if (flatPathWidth)
                        {
                            CurrentSegment.FlattenLine.Extend(diff, 0);
                            // A vertical probe, 1000 units above and below the new flat start
                            // point, finds the point on the possibly sloped SegmentLine that lies
                            // over the new flat start.
                            IntersectionResult cross = new Line3(new Point(CurrentSegment.FlattenLine.p1.x, CurrentSegment.FlattenLine.p1.y, CurrentSegment.FlattenLine.p1.z - 1000), new Point(CurrentSegment.FlattenLine.p1.x, CurrentSegment.FlattenLine.p1.y, CurrentSegment.FlattenLine.p1.z + 1000)).Intersection(CurrentSegment.SegmentLine);
                            if (cross.IsIntersecting)
                            {
                                CurrentSegment.SegmentLine.p1.CopyValuesFrom(cross.Intersection3);
                                CurrentSegment.UpdateLength(diff);
                                if (CurrentSegment.Index > 0)
                                {
                                    PathSegment prev = segments[CurrentSegment.PathIndex][CurrentSegment.Index - 1];

                                    // A previous segment whose flat length is smaller than the
                                    // change is removed outright rather than being reduced to a
                                    // negative length.
                                    if (prev.FlattenLine.Length < diff)
                                    {
                                        RemoveSegment(prev.PathIndex, prev.Index);
                                    }
                                    else
                                    {
                                        prev.SegmentLine.p2.CopyValuesFrom(CurrentSegment.SegmentLine.p1);
                                        prev.UpdateLength(-diff);
                                    }
                                }
                                else if (CurrentSegment.PathIndex > 0)
                                {
                                    // The previous polyline's last segment and its last point, at
                                    // index Count because points outnumber segments by one, follow
                                    // the moved start, which keeps the two polylines joined.
                                    segments[CurrentSegment.PathIndex - 1][segments[CurrentSegment.PathIndex - 1].Count - 1].SegmentLine.p2.CopyValuesFrom(CurrentSegment.SegmentLine.p1);
                                    segmentedPath[CurrentSegment.PathIndex - 1].Points[segments[CurrentSegment.PathIndex - 1].Count].CopyValuesFrom(CurrentSegment.SegmentLine.p1);
                                    segments[CurrentSegment.PathIndex - 1][segments[CurrentSegment.PathIndex - 1].Count - 1].UpdateLength(-diff);
                                }

                                // Point Index of the polyline is the start of segment Index, so it
                                // is set to the new SegmentLine.p1.
                                segmentedPath[CurrentSegment.PathIndex].Points[CurrentSegment.Index].CopyValuesFrom(CurrentSegment.SegmentLine.p1);
                            }
                            else
                            {
                                // The flat line was already extended, so the extension is undone
                                // before reporting failure.
                                CurrentSegment.FlattenLine.Extend(-diff, 0);
                                return false;
                            }
                        }
                    }
                    else
                    {
                        if (flatPathWidth)
                        {
                            // The extension is tried on a copy, so FlattenLine stays unchanged
                            // unless the probe hits SegmentLine.
                            Line3 tempLine = new Line3(CurrentSegment.FlattenLine);
                            tempLine.Extend(0, diff);

                            IntersectionResult cross = new Line3(new Point(tempLine.p2.x, tempLine.p2.y, tempLine.p2.z - 1000), new Point(tempLine.p2.x, tempLine.p2.y, tempLine.p2.z + 1000)).Intersection(CurrentSegment.SegmentLine);
                            if (cross.IsIntersecting)
                            {
                                CurrentSegment.SegmentLine.p2.CopyValuesFrom(cross.Intersection3);
                                CurrentSegment.FlattenLine.Extend(0, diff);
                                if (CurrentSegment.Index < segments[CurrentSegment.PathIndex].Count - 1)
                                {
                                    PathSegment next = segments[CurrentSegment.PathIndex][CurrentSegment.Index + 1];
                                    if (next.FlattenLine.Length < diff)
                                    {
                                        // The user is asked only when this is not the last path
                                        // section and the new end lies off that section's source
                                        // line. The message asks whether to keep the original
                                        // length and delete only the last segment.
                                        if (CurrentSegment.PathIndex < paths.Count - 1 && !(paths[CurrentSegment.PathIndex].OnLineSegment(CurrentSegment.SegmentLine.p2)))
                                        {
                                            if (MessageBox.Show("Nach Änderung der Segmentlänge überschreitet die Länge des " +
                                                "Geländersabschnitts die ursprüngliche Länge. Länge beibehalten und nur letztes Segment löschen?",
                                                "Geländerlänge", MessageBoxButtons.YesNo) == DialogResult.Yes)
                                            {
                                                // Answering Yes undoes the extension and clamps the
                                                // end back to the path section's end point.
                                                CurrentSegment.FlattenLine.Extend(0, -diff);
                                                CurrentSegment.SegmentLine.p2.CopyValuesFrom(paths[CurrentSegment.PathIndex].p2);
                                            }
                                        }

                                        RemoveSegment(next.PathIndex, next.Index);
                                        // The source line's end is moved to the segment's new end
                                        // whatever the user answered, so paths follows the edited
                                        // geometry.
                                        paths[CurrentSegment.PathIndex].p2.CopyValuesFrom(CurrentSegment.SegmentLine.p2);
                                    }
                                    else
                                    {
                                        next.SegmentLine.p1.CopyValuesFrom(CurrentSegment.SegmentLine.p2);
                                        next.UpdateLength(-diff);
                                    }
                                }
                                else
                                {
                                    // At the last segment of a polyline, the first segment of the
                                    // next polyline is the neighbour and gets shorter by diff.
                                    if (CurrentSegment.PathIndex < Segments.Count - 1)
                                    {
                                        Segments[CurrentSegment.PathIndex + 1][0].SegmentLine.p1.CopyValuesFrom(CurrentSegment.SegmentLine.p2);
                                        Segments[CurrentSegment.PathIndex + 1][0].UpdateLength(-diff);
                                    }
                                }
                            }
                            else
                            {
                                // Without an intersection, nothing has been changed and the method
                                // reports failure without setting userChanged.
                                return false;
                            }
                        }

                        // This also runs when flatPathWidth is false. In that case SegmentLine is
                        // unchanged and the step only copies its current end into the next
                        // polyline.
                        if (CurrentSegment.Index == segments[CurrentSegment.PathIndex].Count - 1 && CurrentSegment.PathIndex < segments.Count - 1) //last
                        {
                            segments[CurrentSegment.PathIndex + 1][0].SegmentLine.p1.CopyValuesFrom(CurrentSegment.SegmentLine.p2);
                            segmentedPath[CurrentSegment.PathIndex + 1].Points[0].CopyValuesFrom(CurrentSegment.SegmentLine.p2);
                        }
                        // Point Index + 1 is the end of segment Index, so it is moved to the
                        // segment's new end.
                        segmentedPath[CurrentSegment.PathIndex].Points[CurrentSegment.Index + 1].CopyValuesFrom(CurrentSegment.SegmentLine.p2);
                    }

                    if (flatPathWidth)
                    {
                        retVal = true;
                        userChanged = true;
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Removes point `index` and segment `index` together so the polyline keeps one more point
        /// than its segment list. The point removed is the start of the removed segment, so the
        /// segment before it now reaches the removed segment's end point.
        /// </summary>
        private void RemoveSegment(int pathIndex, int index)
        {
            segmentedPath[pathIndex].Points.RemoveAt(index);
            segments[pathIndex].RemoveAt(index);
        }

        /// <summary>
        /// A linear search over all polylines that returns the first segment with a matching Guid,
        /// or null when none matches.
        /// </summary>
        public virtual PathSegment FindSegment(Guid guid)
        {
            foreach (BaseList<PathSegment> segs in segments)
            {
                foreach (PathSegment seg in segs)
                {
                    if (seg.Guid.Equals(guid))
                    {
                        return seg;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Circle profiles are turned into a closed 32-point polygon. The rectangle is used for the
        /// Default type or when no face exists yet. Any other type with an existing face builds
        /// nothing and leaves the face unchanged. With initProfile false, the shape is built and
        /// then discarded.
        /// </summary>
        public virtual void CreateFace(bool initProfile)
        {
            Poly2 rect = null;
            if (profileType == ProfileType.Circle)
            {
                // Width and Height read the current face's bounding box when a face exists, so a
                // circle inherits the extent of the previous profile.
                rect = new Ellipse2(Vector2.zeroVector, Width / 2, Height / 2).Discretize(32, true);
            }
            else if (profileType == ProfileType.Default || face == null)
            {
                rect = new Poly2();
                // Example: width 0.1 and height 0.1 give corners at (±0.05, ±0.05), centred on the
                // origin, in the order lower-left, upper-left, upper-right, lower-right.
                rect.Points.Add(new Vector2(-width / 2, -height / 2));
                rect.Points.Add(new Vector2(-width / 2, height / 2));
                rect.Points.Add(new Vector2(width / 2, height / 2));
                rect.Points.Add(new Vector2(width / 2, -height / 2));
                rect.Closed = true;
            }

            if (rect != null)
            {
                rect.RemoveUnnecessaryPoints();
                rect.RemoveDuplicates();
                if (initProfile)
                {
                    if (face == null)
                    {
                        face = new Profile2(rect);
                    }
                    else
                    {
                        // The existing Profile2 object is reused and only its polygon is replaced.
                        face.profile = rect;
                    }
                }
            }
        }

        /// <summary>
        /// Materials are set up before the face. This runs only from the type-and-subtype
        /// constructor.
        /// </summary>
        protected virtual void Initialize()
        {
            CreateDefaultMaterials();
            CreateFace(true);
        }

        protected virtual void SetValues()
        {
        }
        #endregion
    }
}
