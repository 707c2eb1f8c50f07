using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Collections;

namespace Brivelin.CyAEC.Elements.RoofPanels
{
    /// <summary>
    /// Holds the mounting calculation result of a solar plant on a roof.
    /// </summary>
    /// <threadsafety static="true" instance="false"/> 
    [Serializable]
    [ClassVersion(3)]
    public class RoofMountingResult : ICloneable, ISerializable, ICopyable<RoofMountingResult>
    {
        #region Constants

        /// <summary>
        /// Must match the ClassVersion attribute. The serialization constructor reads the version 2
        /// and version 3 fields only when the class version is above 1 and above 2.
        /// </summary>
        private const int CURRENT_CLASS_VERSION = 3;

        #endregion

        #region Private fields

        readonly Line3List profileAxesH = new Line3List();
        readonly Line3List profileAxesV = new Line3List();
        readonly Line3List profileAxesHLower = new Line3List();
        readonly Vector3List anchorPositions = new Vector3List();
        readonly Vector3List endClampPositions = new Vector3List();
        readonly Vector3List midClampPositions = new Vector3List();
        readonly Vector3List railClampPositions = new Vector3List();

        double realMidSpan;
        double realMidSpanC;
        double realOverhang;
        double realOverhangC;

        RoofMountingData roofMountingData;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructs a new result object.
        /// </summary>
        /// <param name="roofMountingData">This result object's parent data
        /// object.</param>
        /// <exception cref="T:Brivelin.CyUtil.BaseArgumentNullException"><paramref name="roofMountingData"/> is null.</exception>
        public RoofMountingResult(RoofMountingData roofMountingData)
        {
            // Other methods read the parent's anchor spacing and profile flags through this
            // reference, so it must not be null.
            if (roofMountingData == null)
                throw new BaseArgumentNullException(nameof(roofMountingData));

            this.roofMountingData = roofMountingData;
        }

        /// <summary>
        /// Constructs a new result object as replacement of it's parent
        /// data object.
        /// </summary>
        /// <param name="source">Object to copy settings from.</param>
        public RoofMountingResult(RoofMountingResult source)
        {
            // Field initializers have already created empty lists here, so DoCopyValuesTo can
            // clear and fill them. The parent data reference is not copied and stays null until
            // SetParentRoofMountingData is called.
            source.DoCopyValuesTo(this);
        }

        /// <summary>
        /// Constructor for serialization. Not for external use.
        /// </summary>
        protected RoofMountingResult(SerializationInfo info,
            StreamingContext context)
        {
            // Any failure while reading leaves this object empty rather than throwing. It logs the
            // error and resets every list, and the real span and overhang values stay 0.
            try
            {
                profileAxesH =
                    (Line3List)info.GetValue("profileAxesH", typeof(Line3List));
                profileAxesV =
                    (Line3List)info.GetValue("profileAxesV", typeof(Line3List));
                anchorPositions =
                    (Vector3List)info.GetValue("anchorPositions",
                        typeof(Vector3List));
                endClampPositions =
                    (Vector3List)info.GetValue("endClampPositions",
                        typeof(Vector3List));
                midClampPositions =
                    (Vector3List)info.GetValue("midClampPositions",
                        typeof(Vector3List));
                railClampPositions =
                    (Vector3List)info.GetValue("railClampPositions",
                        typeof(Vector3List));

                // This is the version of the class as the reading program knows it, looked up by
                // type name. It decides which later-added entries are requested.
                int readerVersion =
                    Brivelin.PrilaZo.Serialization.Util.GetCurrentClassVersion(this.GetType().FullName);
                // The real span and overhang values were added in class version 2.
                if (readerVersion > 1)
                {
                    realMidSpan = info.GetDouble("realMidSpan");
                    realMidSpanC = info.GetDouble("realMidSpanC");
                    realOverhang = info.GetDouble("realOverhang");
                    realOverhangC = info.GetDouble("realOverhangC");
                }

                // The lower horizontal profile axes were added in class version 3. When they are
                // not read, the list from the field initializer stays empty.
                if (readerVersion > 2)
                {
                    profileAxesHLower =
                        (Line3List)info.GetValue(
                            "profileAxesHLower", typeof(Line3List));
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e);

                // The readonly fields can still be reassigned here because this is a constructor.
                // Fresh lists drop anything that was partly read.
                this.profileAxesH = new Line3List();
                this.profileAxesV = new Line3List();
                this.anchorPositions = new Vector3List();
                this.endClampPositions = new Vector3List();
                this.midClampPositions = new Vector3List();
                this.railClampPositions = new Vector3List();
                this.profileAxesHLower = new Line3List();
            }
        }

        #endregion

        #region ICloneable

        /// <summary>
        /// Returns a clone' of this object.
        /// </summary>
        /// <returns>Cloned object.</returns>
        public virtual object Clone()
        {
            // The clone has no parent data reference, because the copy constructor does not copy
            // it.
            return new RoofMountingResult(this);
        }
        #endregion

        #region ISerializable

        /// <summary>
        /// For serialization use only - so don't format settings described
        /// in this method body for example.
        /// </summary>
        /// <param name="info">Fill with data.</param>
        /// <param name="context">Streaming context.</param>
        public virtual void GetObjectData(SerializationInfo info,
            StreamingContext context)
        {
            // The entry names must stay the same as the keys read in the serialization
            // constructor, or older saved files will no longer load.
            info.AddValue("profileAxesH", this.profileAxesH);
            info.AddValue("profileAxesV", this.profileAxesV);
            info.AddValue("anchorPositions", this.anchorPositions);
            info.AddValue("endClampPositions", this.endClampPositions);
            info.AddValue("midClampPositions", this.midClampPositions);
            info.AddValue("railClampPositions", this.railClampPositions);
            info.AddValue("realMidSpan", this.realMidSpan);
            info.AddValue("realMidSpanC", this.realMidSpanC);
            info.AddValue("realOverhang", this.realOverhang);
            info.AddValue("realOverhangC", this.realOverhangC);

            // Always written, so a stream saved by this class contains every key that version 3
            // reads.
            info.AddValue("profileAxesHLower", this.profileAxesHLower);
        }

        #endregion

        #region ICopyable<RoofMountingResult>

        /// <summary>
        /// Copies the values of this object to <paramref name="destination"/>. 
        /// This object is not changed.
        /// </summary>
        /// <param name="destination">Copy the values of this object to
        /// this object.</param>
        /// <exception cref="T:Brivelin.CyUtil.BaseArgumentNullException"><paramref name="destination"/> is null.</exception>
        public virtual void CopyValuesTo(RoofMountingResult destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException(nameof(destination));

            // Check for auto-assignment and return if it is.
            if (destination == this)
                return;

            // The null and self checks are already done, so the lists are not cleared and refilled
            // from themselves.
            DoCopyValuesTo(destination);
        }

        /// <summary>
        /// Copies the values of <paramref name="source"/> to this object.
        /// <paramref name="source"/> is not changed.
        /// </summary>
        /// <param name="source">Copy the values of this object to this
        /// object.</param>
        /// <exception cref="T:Brivelin.CyUtil.BaseArgumentNullException"><paramref name="source"/> is null.</exception>
        public virtual void CopyValuesFrom(RoofMountingResult source)
        {
            if (source == null)
                throw new BaseArgumentNullException(nameof(source));

            // Check for auto-assignment and return if it is.
            if (source == this)
                return;

            source.CopyValuesTo(this);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets axes of profiles nearly parallel to the mounting area's
        /// horizontal edge.
        /// </summary>
        public Line3List ProfileAxesH
        {
            get { return profileAxesH; }
        }

        /// <summary>
        /// Gets axes of profiles nearly parallel to the bottom of the lower 
        /// PV module in y-direction.
        /// </summary>
        public Line3List ProfileAxesHLower
        {
            get { return profileAxesHLower; }
        }

        /// <summary>        
        /// Gets axes of profiles nearly parallel to the mounting area's
        /// vertical edge.
        /// </summary>
        public Line3List ProfileAxesV
        {
            get { return profileAxesV; }
        }

        /// <summary>
        /// Gets the positions for anchors into the roof.
        /// </summary>
        public Vector3List AnchorPositions
        {
            get { return anchorPositions; }
        }
        /// <summary>
        /// Gets the positions for end clamps.
        /// </summary>
        public Vector3List EndClampPositions
        {
            get { return endClampPositions; }
        }

        /// <summary>
        /// Gets the positions for mid clamps.
        /// </summary>
        public Vector3List MidClampPositions
        {
            get { return midClampPositions; }
        }

        /// <summary>
        /// Gets the positions for rail clamps.
        /// </summary>
        public Vector3List RailClampPositions
        {
            get { return railClampPositions; }
        }

        /// <summary>
        /// Gets the total length of H profiles.
        /// </summary>
        public double TotalProfileLengthH
        {
            get
            {
                double length = 0.0;
                // Null entries are skipped, so the total is the summed length of all non-null axes
                // and is 0 for an empty list.
                for (int i = 0; i < profileAxesH.Count; ++i)
                {
                    Line3 axis = profileAxesH[i];
                    if (axis == null) continue;
                    length += axis.Length;
                }
                return length;
            }
        }

        /// <summary>
        /// Gets the results total length of lower H profiles.
        /// </summary>
        public double TotalProfileLengthHLower
        {
            get
            {
                double length = 0.0;
                for (int i = 0; i < profileAxesHLower.Count; ++i)
                {
                    Line3 axis = profileAxesHLower[i];
                    if (axis == null) continue;
                    length += axis.Length;
                }
                return length;
            }
        }

        /// <summary>
        /// Gets the results total length of V profiles.
        /// </summary>
        public double TotalProfileLengthV
        {
            get
            {
                double length = 0.0;
                for (int i = 0; i < profileAxesV.Count; ++i)
                {
                    Line3 axis = profileAxesV[i];
                    if (axis == null) continue;
                    length += axis.Length;
                }
                return length;
            }
        }

        /// <summary>
        /// Gets the real mid long profile span.
        /// </summary>
        public double RealMidSpan
        {
            get { return realMidSpan; }
        }

        /// <summary>
        /// Gets the real mid cross profile span.
        /// </summary>
        public double RealMidSpanC
        {
            get { return realMidSpanC; }
        }

        /// <summary>
        /// Gets the real long overhang (end support to clamp).
        /// </summary>
        public double RealOverhang
        {
            get { return realOverhang; }
        }

        /// <summary>
        /// Gets the real cross overhang (end support to clamp).
        /// </summary>
        public double RealOverhangC
        {
            get { return realOverhangC; }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Clears this result and makes it empty.
        /// </summary>
        public void Clear()
        {
            // Only the lists are emptied. The real span and overhang values keep their last
            // results until ComputeRealValues or a copy overwrites them.
            profileAxesH.Clear();
            profileAxesHLower.Clear();
            profileAxesV.Clear();
            anchorPositions.Clear();
            endClampPositions.Clear();
            midClampPositions.Clear();
            railClampPositions.Clear();
        }

        /// <summary>
        /// Computes the vertical profile axes.
        /// </summary>
        /// <param name="mountingArea">Mounting area.</param>
        /// <param name="plantProps">solar plant properties object.</param>
        /// <param name="panelProps">solar panel properties object</param>
        /// <param name="localRafters">local roof rafters.</param>
        public void ComputeVerticalAxes(Poly2 mountingArea,
            BaseSolarPlantProperties plantProps,
            BaseSolarPanelProperties panelProps,
            Line3List localRafters)
        {
            // do nothing if no profile is set
            if (plantProps.MountingData.ProfileV == null)
                return;

            // new axis positions
            ComputeRoofRows(mountingArea, plantProps, panelProps, 
                localRafters, profileAxesV);
        }

        /// <summary>
        /// Computes the horizontal profile axes.
        /// </summary>
        /// <param name="mountingArea">Mounting area.</param>
        /// <param name="plantProps">solar plant properties object.</param>
        /// <param name="panelProps">solar panel properties object</param>
        public void ComputeHorizontalAxes(Poly2 mountingArea,
            BaseSolarPlantProperties plantProps,
            BaseSolarPanelProperties panelProps)
        {
            // An invalid area adds no axes and leaves the existing horizontal axes untouched.
            if (mountingArea == null || !mountingArea.IsValid)
                return;

            // mounting area bbox
            BBox2 mountingAreaBBox = mountingArea.Tag as BBox2;
            // The bounding box is cached in the polygon's Tag. ComputeRoofRows uses the same
            // cache, so the box is computed once per area.
            if (mountingAreaBBox == null)
            {
                mountingAreaBBox = mountingArea.GetBBox();
                mountingArea.Tag = mountingAreaBBox;
            }

            // new axes positions
            double minX = double.MaxValue;
            // These start as sentinels. If no vertical axis belongs to this area, the bounding box
            // limits below decide minX and maxX.
            double maxX = double.MinValue;

            // find outer roof row axes
            foreach (Line3 axis in profileAxesV)
            {
                // Only vertical axes created for this area count. CreateVerticalProfileAxis tags
                // each axis with its mounting area.
                if (axis.Tag != mountingArea)
                    continue;
                if (axis.p1.x < minX)
                    minX = axis.p1.x;
                if (axis.p2.x > maxX)
                    maxX = axis.p2.x;
            }
            // The horizontal extent is the wider of the outer vertical axes and the area's
            // bounding box.
            minX = Util.Min(minX, mountingAreaBBox.min.x);
            maxX = Util.Max(maxX, mountingAreaBBox.max.x);
            
            double halfPanelWidth = 0.5 * panelProps.Width;
            double panelHeight = panelProps.Height;
            double plantWidth = plantProps.GetPlantWidth(panelProps, false);
            double plantHeight = plantProps.GetPlantHeight(panelProps, false);
            // There are two rails per module row, each profileDist from the row centre. For
            // example, ratio 0.5 and panel height 1.7 give rails 0.425 above and below the centre.
            double profileDist = 0.5 *
                plantProps.MountingData.DistanceRatioVert * panelHeight;
            // The rail axis lies half a panel depth plus half a horizontal profile height below
            // the module mid-plane.
            double profileOffsZ = -0.5 * panelProps.Depth -
                0.5 * plantProps.MountingData.ProfileHeightH;
            
            for (int itY = 0; itY < plantProps.CountY; ++itY)
            {
                // This is the centre y of row itY in plant-centred coordinates. For example,
                // height 1.7, gap 0.02 and plant height 3.42 give -0.86 for row 0 and 0.86 for row
                // 1.
                double y = panelHeight * (itY + 0.5) +
                    plantProps.DistanceY * itY - 0.5 * plantHeight;
                // Rows whose lower rail lies below the area are skipped. Rows are in ascending y,
                // so the first row above the area ends the loop.
                if (y + profileDist < mountingAreaBBox.min.y)
                    continue;
                if (y - profileDist > mountingAreaBBox.max.y)
                    break;

                // compute x positions
                Line3List xPositions = 
                    ComputeHorizontalAxesPositions(plantProps, panelProps, 
                        mountingArea, itY, -0.5 * plantWidth);

                // check computation
                if (xPositions == null)
                    continue;
                foreach (Line3 xPos in xPositions)
                {
                    // A run that starts less than half a panel width inside the outer extent is
                    // stretched out to it. A start farther inside keeps its own end. For example,
                    // minX -2.0, start -1.8 and width 1.0 move the start to -2.0.
                    if (xPos.p1.x > minX && 
                        Util.Abs(xPos.p1.x - minX) < halfPanelWidth)
                    {
                        xPos.p1.x = minX;
                    }
                    if (xPos.p2.x < maxX && 
                        Util.Abs(maxX - xPos.p2.x) < halfPanelWidth)
                    {
                        xPos.p2.x = maxX;
                    }

                    // The lower rail is always added. Both ends are lengthened by ExtensionHori.
                    profileAxesH.Add(new Line3(
                        xPos.p1.x - plantProps.MountingData.ExtensionHori,
                        y - profileDist, profileOffsZ, 
                        xPos.p2.x + plantProps.MountingData.ExtensionHori,
                        y - profileDist, profileOffsZ));
                    // The upper rail is added only if it stays below the area's top edge.
                    if (y + profileDist < mountingAreaBBox.max.y)
                    {
                        profileAxesH.Add(new Line3(
                            xPos.p1.x - plantProps.MountingData.ExtensionHori,
                            y + profileDist, profileOffsZ,
                            xPos.p2.x + plantProps.MountingData.ExtensionHori,
                            y + profileDist, profileOffsZ));
                    }
                }
            }
        }

        /// <summary>
        /// Computes anchor positions if a max. distance of anchor-mounts is
        /// set.
        /// </summary>
        /// <param name="mountingArea">Mounting area.</param>
        /// <param name="plantProps">solar plant properties object.</param>
        /// <param name="panelProps">solar panel properties object</param>
        /// <param name="localRafters">local roof rafters.</param>
        /// <param name="parentDepthOffset">depth offset of a lower lying
        /// mounting system.</param>
        public void ComputeAnchorPositions(Poly2 mountingArea,
            BaseSolarPlantProperties plantProps,
            BaseSolarPanelProperties panelProps,
            Line3List localRafters, 
            double parentDepthOffset)
        {
            // A zero vertical anchor spacing turns off all anchor placement, including the
            // rafter-based fallback below.
            if (Util.NearZero(roofMountingData.MaxAnchorDistanceVert))
                return;

            // compute anchor positions related to the vertically oriented
            // profiles
            double offsZ = -0.5 * panelProps.Depth -
                plantProps.MountingData.MountingConstructionDepth -
                parentDepthOffset;
            // Anchors are spaced MaxAnchorDistanceVert apart and centred on each axis midpoint,
            // never on the midpoint itself. For example, midpoint 0, spacing 1.2 and maxY 2.0 give
            // anchors at 0.6 and 1.8.
            foreach (Line3 profileAxis in profileAxesV)
            {
                BBox3 bbox = profileAxis.GetBBox();
                double minY = bbox.min.y;
                double maxY = bbox.max.y;

                // top positions
                Vector3 anchPos = profileAxis.CreateCollinearPointEx(0.5);
                // The anchor depth is below the module by the mounting construction depth, plus
                // the depth of any lower-lying system.
                anchPos.z = offsZ;
                double y = anchPos.y + 0.5 * roofMountingData.MaxAnchorDistanceVert;

                while (y < maxY)
                {
                    anchPos.y = y;
                    anchorPositions.Add(new Vector3(anchPos));                    
                    y += roofMountingData.MaxAnchorDistanceVert;
                }

                // This steps back to the last anchor placed. If none was placed, it steps back to
                // the first candidate. A remaining overhang to the axis end larger than
                // MaxAnchorExtension gets one more anchor at exactly that distance from the end.
                // In the example, 2.0 - 1.8 = 0.2.
                y -= roofMountingData.MaxAnchorDistanceVert;
                if (maxY - y > roofMountingData.MaxAnchorExtension)
                {
                    anchPos.y = maxY - roofMountingData.MaxAnchorExtension;
                    anchorPositions.Add(new Vector3(anchPos));
                }


                // bottom positions
                anchPos = profileAxis.CreateCollinearPointEx(0.5);
                anchPos.z = offsZ;
                y = anchPos.y - 0.5 * roofMountingData.MaxAnchorDistanceVert;
                while (y > minY)
                {
                    anchPos.y = y;
                    anchorPositions.Add(new Vector3(anchPos));
                    y -= roofMountingData.MaxAnchorDistanceVert;
                }

                // This mirrors the top end: it steps back to the last lower anchor and checks the
                // overhang to minY.
                y += roofMountingData.MaxAnchorDistanceVert;
                if (Util.Abs(minY - y) > roofMountingData.MaxAnchorExtension)
                {
                    anchPos.y = minY + roofMountingData.MaxAnchorExtension;
                    anchorPositions.Add(new Vector3(anchPos));
                }
            }

            // check if we computed positions already
            if (profileAxesV.Count > 0 ||
                profileAxesH.Count == 0)
                return;

            // roof rows
            Line3List roofRows = new Line3List();
            // The roof rows are computed into a local list, so profileAxesV stays empty.
            ComputeRoofRows(mountingArea, plantProps, panelProps, 
                localRafters, roofRows);

            // every intersection point of roof rows
            // with horizontal profiles is an anchor point
            foreach (Line3 profileAxis in profileAxesH)
            {
                foreach (Line3 roofRow in roofRows)
                {
                    // The roof rows follow the rafters, so only their p1.x is used. A row counts
                    // when its x lies within the profile's x range, ends included.
                    if (roofRow.p1.x < Util.Min(profileAxis.p1.x, profileAxis.p2.x))
                        continue;
                    if (roofRow.p1.x > Util.Max(profileAxis.p1.x, profileAxis.p2.x))
                        continue;

                    anchorPositions.Add(
                        new Vector3(roofRow.p1.x, profileAxis.p1.y, offsZ));
                }
            }
        }

        /// <summary>
        /// Computes positions for clamps between end and middle, used
        /// to mount the modules on the profiles.
        /// </summary>
        /// <param name="plantProps">solar plant properties object.</param>
        /// <param name="panelProps">solar panel properties object</param>
        public void ComputeModuleClampPositions(
            BaseSolarPlantProperties plantProps,
            BaseSolarPanelProperties panelProps)
        {
            // z offset
            double offsZ = -0.5 * panelProps.Depth;

            // plant dimensions
            double plantWidth = plantProps.GetPlantWidth(panelProps, false);
            double plantHeight = plantProps.GetPlantHeight(panelProps, false);

            // module dimensions
            double panelWidth = panelProps.Width;
            double panelHeight = panelProps.Height;

            for (int itX = 0; itX < plantProps.CountX; ++itX)
            {
                // These are the column's outer module edges. Every earlier column adds one gap.
                // For example, width 1.0 and gap 0.02 give column 1 from -w/2 + 1.02 to -w/2 +
                // 2.02.
                double outerLeft = -0.5 * plantWidth +
                    panelWidth * itX + plantProps.DistanceX * itX;

                double outerRight = -0.5 * plantWidth +
                    panelWidth * (itX + 1.0) + plantProps.DistanceX * itX;

                for (int itY = 0; itY < plantProps.CountY; ++itY)
                {
                    double outerBottom = -0.5 * plantHeight +
                        panelHeight * itY + plantProps.DistanceY * itY;

                    double outerTop = -0.5 * plantHeight +
                        panelHeight * (itY + 1.0) + plantProps.DistanceY * itY;

                    // x-directional profiles
                    foreach (Line3 axisH in profileAxesH)
                    {
                        // find profile axes on row
                        if (axisH.p1.y < outerBottom ||
                            axisH.p1.y > outerTop)
                            continue;

                        // add endclamps
                        if (plantProps.GridFieldHasModule(itX, itY))
                        {
                            // A module with a neighbour on its left shares a mid clamp centred in
                            // the gap. A module without one gets an end clamp on its own left
                            // edge.
                            if (plantProps.GridFieldHasModule(itX - 1, itY))
                                midClampPositions.Add(
                                    new Vector3(
                                    outerLeft - 0.5 * plantProps.DistanceX, 
                                    axisH.p1.y, offsZ));
                            else
                                endClampPositions.Add(new Vector3(
                                    outerLeft, axisH.p1.y, offsZ, false));
                        }
                        else if (plantProps.GridFieldHasModule(itX - 1, itY))
                        {
                            // An empty field to the right of a module takes that module's right
                            // end clamp. It goes at the neighbour's right edge, one gap left of
                            // outerLeft.
                            endClampPositions.Add(new Vector3(
                                outerLeft - plantProps.DistanceX,
                                axisH.p1.y, offsZ, true));
                        }

                        // The last column has no field to its right, so its right end clamp is
                        // added here.
                        if (itX == plantProps.CountX - 1 &&
                            plantProps.GridFieldHasModule(itX, itY))
                        {
                            endClampPositions.Add(new Vector3(
                                outerRight, axisH.p1.y, offsZ, true));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Computes positions for clamps used to mount the rails
        /// on the profiles.
        /// </summary>
        /// <param name="plantProps">solar plant properties object.</param>
        /// <param name="panelProps">solar panel properties object</param>
        public void ComputeRailClampPositions(
            BaseSolarPlantProperties plantProps,
            BaseSolarPanelProperties panelProps)
        {
            // continue only, if both, v and h axes are set
            if (profileAxesH.Count == 0 || profileAxesV.Count == 0)
                return;

            // tweak offsetZ
            double offsZ = -0.5 * panelProps.Depth -
                plantProps.MountingData.ProfileHeightH;

            // find intersections of h and v profiles
            foreach (Line3 axisH in profileAxesH)
            {
                Line2 lineH = new Line2(axisH);
                foreach (Line3 axisV in profileAxesV)
                {
                    Line2 lineV = new Line2(axisV);

                    IntersectionResult sec = lineH.Intersection(lineV);
                    // Crossings within 1e-5 of either segment's end, by line parameter, are left
                    // out. Only interior crossings of both profiles get a clamp.
                    if (sec.IsIntersecting &&
                        sec.LambdaA > 1e-05 && sec.LambdaA < 0.99999 &&
                        sec.LambdaB > 1e-05 && sec.LambdaB < 0.99999)
                    {
                        railClampPositions.Add(new Vector3(sec.Intersection2, offsZ));
                    }
                }
            }
        }

        /// <summary>
        /// Compute the real mid profile spans and overhangs from the
        /// computed profile axes and anchor positions.
        /// </summary>
        public void ComputeRealValues()
        {
            // no data found
            if (profileAxesH.Count == 0 && profileAxesV.Count == 0)
                return;

            // These are reset only after the empty check. With no axes at all, the previous values
            // are kept.
            realMidSpan = 0.0;
            realMidSpanC = 0.0;
            realOverhang = 0.0;
            realOverhangC = 0.0;

            // long profiles/profiles nearly horizontal
            if (roofMountingData.IsProfileHorizontalBottom)
                ComputeRealDistance(profileAxesH, anchorPositions,
                    out realMidSpan, out realOverhang);
            else if (roofMountingData.IsProfileVerticalBottom)
                ComputeRealDistance(profileAxesV, anchorPositions,
                    out realMidSpan, out realOverhang);


            // mid profiles/profiles nearly vertical
            if (profileAxesH.Count > 0 && profileAxesV.Count > 0)
            {
                if (roofMountingData.IsProfileHorizontalTop)
                    ComputeRealDistance(profileAxesH, profileAxesV,
                        out realMidSpanC, out realOverhangC);
                else if (roofMountingData.IsProfileVerticalTop)
                    ComputeRealDistance(profileAxesV, profileAxesH,
                        out realMidSpanC, out realOverhangC);
            }
        }

        #endregion

        #region Private helpers

        /// <summary>
        /// Sets the parent roof mounting data.
        /// </summary>
        /// <param name="roofMountingData">Parent roof mounting data.</param>
        internal void SetParentRoofMountingData(RoofMountingData roofMountingData)
        {
            // This restores the parent reference that copying and cloning do not carry over.
            this.roofMountingData = roofMountingData;
        }

        /// <summary>
        /// Does the work of copying all the fields of this object to the fields
        /// of another.
        /// </summary>
        /// <param name="destination">This object's fields are copied to this
        /// object's fields.</param>
        private void DoCopyValuesTo(RoofMountingResult destination)
        {
            // A null destination is ignored here. The public callers check for it before this is
            // reached.
            if (destination == null)
                return;

            // Each list is cleared and refilled in place, because the list fields are readonly.
            // The destination shares the element objects added by AddRange.
            destination.profileAxesH.Clear();
            destination.profileAxesH.AddRange(this.profileAxesH);

            destination.profileAxesHLower.Clear();
            destination.profileAxesHLower.AddRange(this.profileAxesHLower);

            destination.profileAxesV.Clear();
            destination.profileAxesV.AddRange(this.profileAxesV);

            destination.anchorPositions.Clear();
            destination.anchorPositions.AddRange(this.anchorPositions);

            destination.endClampPositions.Clear();
            destination.endClampPositions.AddRange(this.endClampPositions);

            destination.midClampPositions.Clear();
            destination.midClampPositions.AddRange(this.midClampPositions);

            destination.railClampPositions.Clear();
            destination.railClampPositions.AddRange(this.railClampPositions);

            destination.realMidSpan = this.realMidSpan;
            destination.realMidSpanC = this.realMidSpanC;
            destination.realOverhang = this.realOverhang;
            destination.realOverhangC = this.realOverhangC;
        }

        /// <summary>
        /// Computes the roof rows for a given mounting area.
        /// </summary>
        /// <param name="mountingArea">Mounting area.</param>
        /// <param name="plantProps">solar plant properties object.</param>
        /// <param name="panelProps">solar panel properties object</param>
        /// <param name="localRafters">local roof rafters.</param>
        /// <param name="verticalAxes">vertical axes</param>
        private static void ComputeRoofRows(Poly2 mountingArea,
            BaseSolarPlantProperties plantProps,
            BaseSolarPanelProperties panelProps,
            Line3List localRafters,
            Line3List verticalAxes)
        {
            // An invalid area adds nothing to verticalAxes.
            if (mountingArea == null || !mountingArea.IsValid)
                return;

            // bboxes
            BBox2 mountingAreaBBox = mountingArea.Tag as BBox2;
            if (mountingAreaBBox == null)
            {
                mountingAreaBBox = mountingArea.GetBBox();
                mountingArea.Tag = mountingAreaBBox;
            }

            // roof area
            double roofMinX = mountingAreaBBox.min.x +
                plantProps.MountingData.MinExtensionHori;
            double roofMaxX = mountingAreaBBox.max.x -
                plantProps.MountingData.MinExtensionHori;

            // new axes positions
            double distWMax = plantProps.MountingData.MaxExtensionHori;
            // Vertical profiles lie under the horizontal ones: half a panel depth, a full
            // horizontal profile height, then half a vertical profile height.
            double profileOffsZ = -0.5 * panelProps.Depth -
                plantProps.MountingData.ProfileHeightH -
                0.5 * plantProps.MountingData.ProfileHeightV;

            Line3 minXRafter =
                FindNearestRafter(localRafters, roofMinX, 
                roofMinX + distWMax);
            Line3 maxXRafter =
                FindNearestRafter2(localRafters, roofMaxX - distWMax, 
                roofMaxX);
            // Without both end rafters no axis is added, not even the left one.
            if (minXRafter == null || maxXRafter == null)
                return;

            verticalAxes.Add(
                CreateVerticalProfileAxis(minXRafter, mountingArea, 
                plantProps.MountingData, mountingAreaBBox, profileOffsZ));

            // From here on only the rafters' x positions are used, so gaps are measured between
            // chosen rafters.
            roofMinX = minXRafter.p1.x;
            roofMaxX = maxXRafter.p1.x;
            // Intermediate rafters are added while the rest of the span still exceeds
            // MaxAnchorDistanceHori. The loop stops early if no rafter fits in the next window.
            while (roofMaxX - roofMinX > 
                plantProps.MountingData.MaxAnchorDistanceHori)
            {
                Line3 rafter = FindNextRafter(localRafters, roofMinX, 
                    roofMinX + plantProps.MountingData.MaxAnchorDistanceHori);
                if (rafter == null)
                    break;

                roofMinX = rafter.p1.x;
                verticalAxes.Add(
                    CreateVerticalProfileAxis(rafter, mountingArea, 
                    plantProps.MountingData, mountingAreaBBox, profileOffsZ));
            }

            // The right-end axis is added last, so the list is ordered by ascending x.
            verticalAxes.Add(
                CreateVerticalProfileAxis(maxXRafter, mountingArea, 
                plantProps.MountingData, mountingAreaBBox, profileOffsZ));
        }

        /// <summary>
        /// Finds the rafter that is nearest and lower than max.
        /// </summary>
        /// <param name="rafters">Rafters.</param>
        /// <param name="min">Minimum x-position.</param>
        /// <param name="max">Maximum x-position.</param>
        /// <returns>Found rafter, null otherwise.</returns>
        private static Line3 FindNearestRafter(Line3List rafters, double min,
            double max)
        {
            // The sentinel lies below the window, so any rafter in it replaces it. The rafter with
            // the largest x in [min, max] is kept, with near-equal bounds counted as inside.
            Line3 minRafter = null;
            double minX = min - 1.0;
            foreach (Line3 rafter in rafters)
            {
                if (rafter.p1.x <= min && !Util.NearEqual(rafter.p1.x, min))
                    continue;
                if (rafter.p1.x >= max && !Util.NearEqual(rafter.p1.x, max))
                    continue;
                if (rafter.p1.x <= minX)
                    continue;

                minRafter = rafter;
                minX = rafter.p1.x;
            }

            // no solutions checks...
            if (minRafter == null)
            {
                // Fallback: if none lies in the window, the rafter closest below min is taken.
                // With no rafters at all the result is null.
                minX = double.MinValue;
                foreach (Line3 rafter in rafters)
                {
                    if (rafter.p1.x >= min && !Util.NearEqual(rafter.p1.x, min))
                        continue;
                    if (rafter.p1.x <= minX)
                        continue;

                    minRafter = rafter;
                    minX = rafter.p1.x;
                }
            }

            return minRafter;
        }

        /// <summary>
        /// Finds the rafter that is nearest and higher than min.
        /// </summary>
        /// <param name="rafters">Rafters.</param>
        /// <param name="min">Minimum x-position.</param>
        /// <param name="max">Maximum x-position.</param>
        /// <returns>Found rafter, null otherwise.</returns>
        private static Line3 FindNearestRafter2(Line3List rafters, double min,
            double max)
        {
            // This mirrors FindNearestRafter. It keeps the rafter with the smallest x in [min,
            // max], so the end rafter lies as far outward as the window allows.
            Line3 minRafter = null;
            double minX = max + 1.0;
            foreach (Line3 rafter in rafters)
            {
                if (rafter.p1.x <= min && !Util.NearEqual(rafter.p1.x, min))
                    continue;
                if (rafter.p1.x >= max && !Util.NearEqual(rafter.p1.x, max))
                    continue;
                if (rafter.p1.x >= minX)
                    continue;

                minRafter = rafter;
                minX = rafter.p1.x;
            }

            // no solutions checks...
            if (minRafter == null)
            {
                // Fallback: if none lies in the window, the nearest rafter above max is taken.
                minX = double.MaxValue;
                foreach (Line3 rafter in rafters)
                {
                    if (rafter.p1.x <= max && !Util.NearEqual(rafter.p1.x, max))
                        continue;
                    if (rafter.p1.x >= minX)
                        continue;

                    minRafter = rafter;
                    minX = rafter.p1.x;
                }
            }

            return minRafter;
        }

        /// <summary>
        /// Finds the next roof rafter.
        /// </summary>
        /// <param name="rafters">Rafters.</param>
        /// <param name="start">Start x-position.</param>
        /// <param name="max">Maximum x-position.</param>
        /// <returns>Found rafter, null otherwise.</returns>
        private static Line3 FindNextRafter(Line3List rafters, double start,
            double max)
        {
            Line3 nextRafter = null;
            // Rafters in the first 20% of the window are ignored, so each step advances by a real
            // amount. Of the rest, the one with the largest x below max wins. For example, start 0
            // and max 1.2 accept only x in (0.24, 1.2).
            double min = start + 0.2 * (max - start);
            foreach (Line3 rafter in rafters)
            {
                if (rafter.p1.x <= start || Util.NearEqual(rafter.p1.x, start))
                    continue;
                if (rafter.p1.x >= max || Util.NearEqual(rafter.p1.x, max))
                    continue;
                if (rafter.p1.x <= min)
                    continue;

                nextRafter = rafter;
                min = rafter.p1.x;
            }
            return nextRafter;
        }

        /// <summary>
        /// Creates a vertical oriented profile axis on a roof rafter.
        /// </summary>
        /// <param name="rafter">Roof rafter.</param>
        /// <param name="mountingArea">Mounting area.</param>
        /// <param name="mountingData">Roof mounting data.</param>
        /// <param name="areaBBox">Bounding box of the mounting area.</param>
        /// <param name="offsZ">z-offset of the axis.</param>
        /// <returns></returns>
        private static Line3 CreateVerticalProfileAxis(Line3 rafter, 
            Poly2 mountingArea, RoofMountingData mountingData, 
            BBox2 areaBBox, double offsZ)
        {
            // A null from here is still added to the axis list by ComputeRoofRows.
            if (rafter == null || mountingArea == null ||
                mountingData == null || areaBBox == null)
                return null;

            // The rafter's x is kept, and its y is stretched over the whole bounding box before
            // clipping to the polygon.
            Line2 arLine = new Line2(rafter);
            arLine.p1.y = areaBBox.min.y;
            arLine.p2.y = areaBBox.max.y;

            // If clipping fails, the span is taken from the nearest area edge that runs in the
            // same direction. If there is none, the full bounding-box height is used.
            if (!mountingArea.ClipLine(arLine))
            {
                Line2List areaSegments =
                    mountingArea.GetEdges().GetLinesInDirection(arLine, true);

                if (areaSegments != null)
                {
                    Line2 collSeg = areaSegments.GetNearestLine(arLine.CreateCollinearPointEx(0.5));
                    if (collSeg != null)
                    {
                        arLine.p1.y = Util.Min(collSeg.p1.y, collSeg.p2.y);
                        arLine.p2.y = Util.Max(collSeg.p1.y, collSeg.p2.y);
                    }
                }
            }

            Line3 end = new Line3(arLine);
            // The profile extends ExtensionVert past both clipped ends.
            end.p1.y -= mountingData.ExtensionVert;
            end.p1.z = offsZ;
            end.p2.y += mountingData.ExtensionVert;
            end.p2.z = offsZ;

            // This tag is what ComputeHorizontalAxes matches when it collects this area's outer
            // vertical axes.
            end.Tag = mountingArea;
            return end;
        }

        /// <summary>
        /// Computes horizontal axes positions.
        /// </summary>
        /// <param name="plantProps">solar plant properties object.</param>
        /// <param name="panelProps">solar panel properties object</param>
        /// <param name="mountingArea">Mounting area.</param>
        /// <param name="row">index of row</param>
        /// <param name="startX">start x-position</param>
        /// <returns></returns>
        private static Line3List ComputeHorizontalAxesPositions(
            BaseSolarPlantProperties plantProps, 
            BaseSolarPanelProperties panelProps, 
            Poly2 mountingArea, int row, double startX)
        {
            if (plantProps == null || panelProps == null ||
                mountingArea == null)
                return null;

            // This stays null when the row has no module inside the area. The caller then skips
            // the row.
            Line3List axisPositions = null;
            Line3 currentAxis = null;
            double x = startX;
            double w = panelProps.Width;
            // A run is a group of neighbouring filled fields whose centres lie inside the area. It
            // goes from the left edge of its first module to the right edge of its last. For
            // example, width 1.0, gap 0.02, start -1.52 and three filled fields give -1.52 to
            // 1.52.
            for (int itX = 0; itX < plantProps.CountX; ++itX)
            {
                Vector2 fieldCenter =
                    plantProps.GetGridFieldCenter(panelProps, itX, row);

                // collinear & located between
                if (plantProps.GridFieldHasModule(itX, row) &&
                    mountingArea.IsPointInside(fieldCenter))
                {
                    // create a new current axis, if currentAxis does not exist
                    if (currentAxis == null)
                    {
                        currentAxis = new Line3(x, 0, 0, x, 0, 0);
                        currentAxis.Tag = mountingArea;
                    }
                }
                else if (currentAxis != null)
                {
                    // x is the left edge of the current field, one gap past the previous module,
                    // so the run ends one gap before it, at the previous module's right edge.
                    currentAxis.p2.x = x - plantProps.DistanceX;

                    if (axisPositions == null)
                        axisPositions = new Line3List();
                    axisPositions.Add(currentAxis);
                    currentAxis = null;
                }

                // update next x-position
                x += w;
                // No gap follows the last column, so a run reaching the end stops at the plant's
                // outer edge.
                if (itX < plantProps.CountX - 1)
                    x += plantProps.DistanceX;
            }
            // This closes a run that reaches the last column.
            if (currentAxis != null)
            {
                currentAxis.p2.x = x;

                if (axisPositions == null)
                    axisPositions = new Line3List();
                axisPositions.Add(currentAxis);
            }
            return axisPositions;
        }

        /// <summary>
        /// Computes real maximum profile span and overhang from a reference
        /// axis to given profile-carrying anchors.
        /// </summary>
        /// <param name="profileAxes">Reference axes.</param>
        /// <param name="anchors">Profile carrying anchors.</param>
        /// <param name="maxSpan">Maximum span from one anchor to another
        /// in meters.</param>
        /// <param name="maxOverhang">Maximum overhang from either end 
        /// support to a clamp in meters.</param>
        private static void ComputeRealDistance(Line3List profileAxes,
            Vector3List anchors, out double maxSpan, out double maxOverhang)
        {
            maxSpan = 0.0;
            maxOverhang = 0.0;

            foreach (Line3 axis in profileAxes)
            {
                Line2 axis2 = new Line2(axis);
                List<double> pos = new List<double>();

                // compute 'positions' of anchors on axis 2D
                foreach (Vector3 anchor in anchors)
                {
                    Vector2 anchor2 = new Vector2(anchor);
                    // Only anchors on the axis line itself, within 1e-5, are considered.
                    if (axis2.GetLocation(anchor2, 1e-05) != 0)
                        continue;

                    double lambda = 0.0;
                    // Anchors at the axis ends are dropped. Positions are fractions of the axis
                    // length, 0 to 1.
                    if (axis2.OnLineSegment(anchor2, 1e-05, ref lambda) &&
                        !Util.NearZero(lambda) && !Util.NearEqual(lambda, 1.0))
                    {
                        pos.Add(lambda);
                    }
                }

                // sort 'positions'
                pos.Sort();

                // compute distance
                double axisLength = axis2.Length;
                for (int i = 0; i < pos.Count; ++i)
                {
                    // The first and last anchors give the overhang to whichever end is nearer.
                    // Each anchor but the last gives the span to the next anchor. For example, length
                    // 4 with anchors at 0.1, 0.5 and 0.9 gives overhang 0.4 and span 1.6. A single
                    // anchor gives an overhang only.
                    if (i == 0 || i >= pos.Count - 1)
                    {
                        double ov;
                        if (pos[i] < 0.5)
                            ov = pos[i] * axisLength;
                        else
                            ov = (1.0 - pos[i]) * axisLength;
                        maxOverhang = Util.Max(
                            maxOverhang, ov);
                    }
                    if (i < pos.Count - 1)
                    {
                        double span = (pos[i + 1] - pos[i]) * axisLength;
                        maxSpan = Util.Max(maxSpan, span);
                    }
                }
            }
        }

        /// <summary>
        /// Computes real maximum profile span and overhang from a reference
        /// axis to other profiles.
        /// </summary>
        /// <param name="profileAxes">Reference axes.</param>
        /// <param name="axes">Profiles.</param>
        /// <param name="maxSpan">Maximum span from one anchor to another
        /// in meters.</param>
        /// <param name="maxOverhang">Maximum overhang from either end 
        /// support to a clamp in meters.</param>
        private static void ComputeRealDistance(Line3List profileAxes, 
            Line3List axes,
            out double maxSpan, out double maxOverhang)
        {
            maxSpan = 0.0;
            maxOverhang = 0.0;

            foreach (Line3 axis in profileAxes)
            {
                Line2 axis2 = new Line2(axis);
                List<Vector2> anchors = new List<Vector2>();

                // compute intersection points
                foreach (Line3 axis3 in axes)
                {
                    IntersectionResult result = 
                        axis2.Intersection(new Line2(axis3));
                    // The other layer's profiles are the supports here. Crossings count with ends
                    // included, but the lambda filter below then drops those at this axis's ends.
                    if (result.IsIntersecting &&
                        result.LambdaA >= 0.0 && result.LambdaA <= 1.0 &&
                        result.LambdaB >= 0.0 && result.LambdaB <= 1.0)
                    {
                        anchors.Add(result.Intersection2);
                    }
                }

                // compute 'positions' of anchors on axis 2D
                List<double> pos = new List<double>();
                foreach (Vector2 anchor in anchors)
                {
                    if (axis2.GetLocation(anchor, 1e-05) != 0)
                        continue;

                    double lambda = 0.0;
                    if (axis2.OnLineSegment(anchor, 1e-05, ref lambda) &&
                        !Util.NearZero(lambda) && !Util.NearEqual(lambda, 1.0))
                    {
                        pos.Add(lambda);
                    }
                }

                // sort 'positions'
                pos.Sort();

                // compute distance
                double axisLength = axis2.Length;
                for (int i = 0; i < pos.Count; ++i)
                {
                    // Overhangs and spans are measured here the same way as in the anchor-based
                    // overload above.
                    if (i == 0 || i >= pos.Count - 1)
                    {
                        double ov;
                        if (pos[i] < 0.5)
                            ov = pos[i] * axisLength;
                        else
                            ov = (1.0 - pos[i]) * axisLength;

                        maxOverhang = Util.Max(
                            maxOverhang, ov);
                    }
                    if (i < pos.Count - 1)
                    {
                        double span = (pos[i + 1] - pos[i]) * axisLength;
                        maxSpan = Util.Max(maxSpan, span);
                    }
                }
            }
        }

        #endregion
    }
}
