using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo;
using Torvolio.CySolid.Collections;
using Torvolio.CySolid;
using System.Text;
using System;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction {
    /// <summary>
    /// Defines a parametric frame and casement construction for doors or windows.
    /// </summary>
    [Serializable]
    public class Construction : System.ICloneable, ICopyable<Construction>, System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback {
        /// <summary>
        /// The name of this construction.
        /// </summary>
        private string name;
        /// <summary>
        /// The flags defining this construction.
        /// </summary>
        private ConstructionFlags flags;
        /// <summary>
        /// The width of this construction.
        /// </summary>
        private double width;
        /// <summary>
        /// The height of this construction.
        /// </summary>
        private double height;
        /// <summary>
        /// The height of this construction since the bottom of the parapet.
        /// </summary>
        private double parapetHeight;
        /// <summary>
        /// The raster definition of this construction.
        /// </summary>
        private readonly Raster raster;
        /// <summary>
        /// The frame definition of this construction.
        /// </summary>
        private readonly Frame frame;
        /// <summary>
        /// The list of profiles of this construction.
        /// </summary>
        private readonly BaseList<Profile> profiles;
        /// <summary>
        /// The list of casements of the frame.
        /// </summary>
        private readonly BaseList<Casement> casements;
        /// <summary>
        /// The parameters governing computations of this construction.
        /// </summary>
        private readonly ParameterList parameters;
        /// <summary>
        /// Indicates whether the construction has to be recomputed.
        /// </summary>
        private bool invalidated = true;
        /// <summary>
        /// The field cells contours.
        /// </summary>
        private BBox2[,] rasterCells;
        /// <summary>
        /// The list with error messages while computing geometric shape. Null if no errors occured.
        /// </summary>
        private BaseList<string> errorMessages;
        /// <summary>
        /// The current version of the construction.
        /// </summary>
        private int version;
        /// <summary>
        /// The object file version.
        /// </summary>
        private const int CurrentVersion = 1;
        /// <summary>
        /// The object file version of CyAEC v13.0.5.x and less.
        /// </summary>
        private const int VersionV1305 = 3;
        /// <summary>
        /// The object file version of CyAEC v13.0.6.
        /// </summary>
        private const int VersionV1306 = 2;
        /// <summary>
        /// The object file version of CyAEC v13.0.7 and above.
        /// </summary>
        private const int VersionV1307 = 1;
        /// <summary>
        /// Default value for door/window construction length, width and height value. Must not be 0.
        /// </summary>
        private const double DefaultSize = 1.0;
        /// <summary>
        /// The tolerance used for polygon union clip errors.
        /// </summary>
        private const double UnionClipError = 0.01;
        /// <summary>
        /// The tolerance used for checking contour intersections.
        /// </summary>
        private const double IntersectionTolerance = 0.01;
        /// <summary>
        /// The minimal length of clipped lines between contours.
        /// </summary>
        private const double MinClippedLineLength = 0.01;
        /// <summary>
        /// The precision for removing duplicate points and colinear points from polygons.
        /// </summary>
        private const double PointPrecision = 0.001;
        /// <summary>
        /// Initializes a new instance of the Construction class.
        /// </summary>
        public Construction()
            : this(false) {
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="Construction"/> class.
        /// </summary>
        /// <param name="isDoor">Indicates whether the construction is resizable in height or not.</param>
        public Construction(bool isDoor) {
            version = CurrentVersion;
            name = ResourceHelper.GetString("strDefaultOpeningConstructionName");
            // A window has no flags set, so UseParapetHeight also starts false.
            flags = isDoor ? ConstructionFlags.Door : 0;
            width = 1.0;
            height = 1.0;
            parapetHeight = 0.0;
            //The coordinate system of this component starts at the bottom of the element to the left.
            /*
            *  |          |
            *  |          | Top Frame (Profile 0)
            *  |__________|
            *  |  |    |  | Jamb (Profile 0); Casement (Profile 1); Bars (Profile 2)
            *  |  |    |  | Jamb (Profile 0); Casement (Profile 1); Bars (Profile 2)
            *  |  |    |  | Jamb (Profile 0); Casement (Profile 1); Bars (Profile 2)
            *  |__|____|__| Sill (Profile 0)
            *  Coordinate System:
            *      
            *                    Y
            *                    |
            *                    |
            *                    |___________X
            *                   /
            *                  /
            *                Z/
            */
            profiles = new BaseList<Profile>(3);
            casements = new BaseList<Casement>(2);
            parameters = new ParameterList(1);
            // The order of the profiles is fixed. Index 0 is the frame profile, 1 the casement
            // profile and 2 the bars profile. DefaultFrameProfile, DefaultCasementProfile and
            // DefaultBarsProfile read these indices directly.
            this.profiles.Add(new Profile());//default frame profile
            this.profiles.Add(new Profile());//default casement profile
            this.profiles.Add(BarArrangement.GetDefaultProfile());//default bars profile
            // The raster and frame are created after the profile list is filled, because the frame
            // receives DefaultFrameProfile, which reads profiles[0].
            this.raster = new Raster(this);
            this.frame = new Frame(this, DefaultFrameProfile);
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="Construction"/> class.
        /// </summary>
        /// <param name="srcConstruction">The construction to copy.</param>
        public Construction(Construction srcConstruction) {
            if (srcConstruction == null) {
                throw new BaseArgumentNullException(nameof(srcConstruction));
            }
            this.version = srcConstruction.version;
            this.name = srcConstruction.name;
            this.flags = srcConstruction.flags;
            this.width = srcConstruction.width;
            this.height = srcConstruction.height;
            this.parapetHeight = srcConstruction.parapetHeight;
            this.raster = new Raster(srcConstruction.raster);
            this.frame = new Frame(srcConstruction.frame);
            this.profiles = (BaseList<Profile>)srcConstruction.profiles.Copy();
            this.casements = (BaseList<Casement>)srcConstruction.casements.Copy();
            this.parameters = (ParameterList)srcConstruction.parameters.Copy();
            // The copied raster, frame, casements and parameters still point to the source
            // construction's objects until their references are rebuilt against this instance.
            this.ReconstructReferences();
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="Construction"/> class.
        /// </summary>
        /// <param name="b">Serialized object data.</param>
        /// <param name="c">The destination for this serialization.</param>
        protected Construction(System.Runtime.Serialization.SerializationInfo b, System.Runtime.Serialization.StreamingContext c) {
            this.version = b.GetInt32("version");
            this.name = b.GetString("name");
            this.flags = (ConstructionFlags)b.GetInt32("flags");
            this.width = b.GetDouble("width");
            this.height = b.GetDouble("height");
            this.parapetHeight = b.GetDouble("parapetHeight");
            this.raster = (Raster)b.GetValue("raster", typeof(Raster));
            this.frame = (Frame)b.GetValue("frame", typeof(Frame));
            this.profiles = (BaseList<Profile>)b.GetValue("profiles", typeof(BaseList<Profile>));
            this.casements = (BaseList<Casement>)b.GetValue("casements", typeof(BaseList<Casement>));
            this.parameters = (ParameterList)b.GetValue("parameters", typeof(ParameterList));
            // Data saved with version 0 may hold only the frame and casement profiles. A bars
            // profile is appended so that DefaultBarsProfile, which reads index 2, finds an entry.
            if (this.version == 0 && this.profiles.Count == 2) {
                //Add missing bar profile
                Profile profile = new();
                profile.Name = ResourceHelper.GetString("strProfileBars");
                this.profiles.Add(profile);
            }
        }
        /// <summary>
        /// Creates a copy of the current <see cref="Construction"/> object.
        /// </summary>
        /// <returns>An <see cref="Construction"/> object that represents a copy of the current <see cref="Construction"/> object.
        ///  At this stage, bound elements will <b>NOT</b> be validated thus they may be in an invalid state, you may use <see cref="ValidateElementNames()"/> in
        /// order to validate bound elements and ensuring no empty names are being used.</returns>
        public virtual object Clone() {
            return new Construction(this);
        }
        /// <summary>
        /// Copies the values of this <see cref="Construction"/> object to the specified destination.
        /// </summary>
        /// <param name="destination">Destination of the copied values.</param>
        public virtual void CopyValuesTo(Construction destination) {
            if (destination == null) {
                throw new BaseArgumentNullException(nameof(destination));
            }
            // Copying to itself is a no-op, matching the guard in CopyValuesFrom.
            if (destination == this) {
                return;
            }
            destination.CopyValuesFrom(this);
        }
        /// <summary>
        /// Copies the values of the specified object to this construction.
        /// This method ensures valid references to the profiles within the frame and casements and copies
        /// values only. The copied references will be replaced with references to profiles of this construction.
        /// </summary>
        /// <param name="source">The object whose values are being copied.</param>
        public virtual void CopyValuesFrom(Construction source) {
            if (source == null) {
                throw new BaseArgumentNullException(nameof(source));
            }
            // Copying onto itself does nothing, so the lists are never copied from themselves.
            if (source == this) {
                return;
            }
            this.name = source.name;
            this.flags = source.flags;
            this.width = source.width;
            this.height = source.height;
            this.parapetHeight = source.parapetHeight;
            this.raster.CopyValuesFrom(source.raster);
            this.frame.CopyValuesFrom(source.frame);
            this.profiles.CopyValuesFrom((BaseList<Profile>)source.profiles);
            this.casements.CopyValuesFrom(source.casements);
            this.parameters.CopyValuesFrom((BaseList<Parameter>)source.parameters);
            // References are rebuilt only after every list is copied, so the frame and casements
            // resolve profiles in this construction's own list. Invalidate then forces the next
            // ComputeGeometry to run on the new values.
            this.ReconstructReferences();
            this.Invalidate();
        }
        /// <summary>
        /// Populates a <see cref="System.Runtime.Serialization.SerializationInfo"/> object with the data needed to serialize this object.
        /// </summary>
        /// <param name="info">A <see cref="System.Runtime.Serialization.SerializationInfo"/> object holding the required information for serialization.</param>
        /// <param name="context">Describes the source and destination of the current serialization stream.</param>
        public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) {
            // The stored version is always CurrentVersion, whatever version the object was read
            // with. A later read therefore skips the version 0 profile repair.
            this.version = CurrentVersion;
            info.AddValue("version", this.version);
            info.AddValue("name", this.name);
            info.AddValue("flags", this.flags);
            info.AddValue("width", this.width);
            info.AddValue("height", this.height);
            info.AddValue("parapetHeight", this.parapetHeight);
            info.AddValue("raster", this.raster);
            info.AddValue("frame", this.frame);
            info.AddValue("profiles", this.profiles);
            info.AddValue("casements", this.casements);
            info.AddValue("parameters", this.parameters);
        }
        /// <summary>
        /// Called when this instance of parameter list has been deserialized.
        /// </summary>
        /// <param name="sender">The object that initiated the callback.</param>
        public void OnDeserialization(object sender) {
            // Child objects are deserialized without a link back to this instance. The references
            // can be rebuilt only once the whole graph exists.
            this.ReconstructReferences();
        }
        /// <summary>
        /// Gets or sets the name of this opening construction.
        /// </summary>
        public string Name {
            get { return this.name; }
            set { this.name = value; }
        }
        /// <summary>
        /// Gets or sets the width of this door or window construction.
        /// </summary>
        public double Width {
            get { return this.width; }
            set { this.width = value; }
        }
        /// <summary>
        /// Gets or sets the height of this door or window construction.
        /// </summary>
        public double Height {
            get { return this.height; }
            set { this.height = value; }
        }
        /// <summary>
        /// Gets or sets the height of this construction.
        /// </summary>
        public double ParapetHeight {
            get { return this.parapetHeight; }
            set { this.parapetHeight = value; }
        }
        /// <summary>
        /// Gets or sets a value that determine whether this construction object represents a door or not.
        /// </summary>
        public bool IsDoor {
            get { return FlagSet.AllFlagsSet(this.flags, ConstructionFlags.Door); }
            set {
                int val = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref val, (int)ConstructionFlags.Door);
                } else {
                    FlagSet.RemoveFlag(ref val, (int)ConstructionFlags.Door);
                }
                this.flags = (ConstructionFlags)val;
            }
        }
        /// <summary>
        /// Gets or sets a value that determine whether this construction contains a parapet element
        /// or not.
        /// </summary>
        public bool UseParapetHeight {
            get { return FlagSet.AllFlagsSet(this.flags, ConstructionFlags.UseParapet); }
            set {
                int val = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref val, (int)ConstructionFlags.UseParapet);
                } else {
                    FlagSet.RemoveFlag(ref val, (int)ConstructionFlags.UseParapet);
                }
                this.flags = (ConstructionFlags)val;
            }
        }
        /// <summary>
        /// Gets the raster of this construction.
        /// </summary>
        public Raster Raster {
            get { return this.raster; }
        }
        /// <summary>
        /// Gets the frame and elements of this construction.
        /// </summary>
        public Frame Frame {
            get { return this.frame; }
        }
        /// <summary>
        /// Gets the profile list of this construction. The first {see cref="BaseList{Profile}.Item(int)"/> is
        /// de default frame profile, the second one is the default casement profile.
        /// </summary>
        public BaseList<Profile> Profiles {
            get { return this.profiles; }
        }
        /// <summary>
        /// Gets the casement list of this construction.
        /// </summary>
        public BaseList<Casement> Casements {
            get { return this.casements; }
        }
        /// <summary>
        /// Gets the parameters of this construction.
        /// </summary>
        public ParameterList Parameters {
            get { return this.parameters; }
        }
        /// <summary>
        /// Gets the default profile used for the frame.
        /// </summary>
        public Profile DefaultFrameProfile {
            get { return this.profiles[0]; }
        }
        /// <summary>
        /// Gets the default profile used for casements.
        /// </summary>
        public Profile DefaultCasementProfile {
            get { return this.profiles[1]; }
        }
        /// <summary>
        /// Gets the default profile used for bars.
        /// </summary>
        public Profile DefaultBarsProfile {
            get { return this.profiles[2]; }
        }
        /// <summary>
        /// Gets a value indicating whether the geometry of this construction has been previously been computed.
        /// </summary>
        public bool IsComputed {
            // Both conditions are needed. A construction built by Clear or by a constructor has no
            // cells yet, even when it is not invalidated.
            get { return (!invalidated && rasterCells != null); }
        }
        /// <summary>
        /// Gets a value indicating whether an error occured while computing the geometry of this construction.
        /// </summary>
        public bool HasErrors {
            get { return (errorMessages != null && errorMessages.Count > 0); }
        }
        /// <summary>
        /// Gets the current version of this class.
        /// </summary>
        internal int Version {
            get { return this.version; }
        }
        /// <summary>
        /// Computes the geometric properties of this construction,
        /// define raster nodes, frame properties and casement properties.
        /// </summary>
        public void ComputeGeometry() {
            // Messages from an earlier run are dropped, so HasErrors and GetErrorMessage reflect
            // only this computation.
            if (errorMessages != null) {
                errorMessages.Clear();
            }
            //Setup our raster
            this.raster.Width = this.width;
            this.raster.Height = this.height;
            this.raster.ApplyParameters(this.parameters);
            //Compute sash and chines
            foreach (Casement casement in this.casements) {
                // Casement shapes must exist before ComputeFrame, because the frame's outer
                // contour is the union of the casement contours.
                casement.ComputeShape();
            }
            //Compute all outer end inner polygons
            this.ComputeFrame();
            //Compute all elements of the frame
            this.frame.ApplyParameters(this.parameters);
            // Raster cells are computed after the frame elements have been given their parameters.
            // Only elements that report IsComputed contribute to the cell areas.
            this.ComputeRasterCells();
            //Compute all fittings of chashments
            foreach (Casement casement in this.casements) {
                // Casement fittings are computed last, once the frame and the raster cells are in
                // place.
                casement.ComputeGeometry();
            }
            // This is reached only when no step throws. After an exception the construction stays
            // invalidated.
            this.invalidated = false;
        }
        /// <summary>
        /// Sets the element contour of this construction.
        /// </summary>
        /// <param name="elementContour">The element contour to fill with points.</param>
        public void UpdateElementContour(BaseOpeningElementContour elementContour) {
            if (elementContour == null) {
                throw new BaseArgumentNullException(nameof(elementContour));
            }
            elementContour.Clear();
            // Reorder decides whether the contour is added as a plain polygon or as a shape.
            if (frame.Shape.Contour.Reorder()) {
                elementContour.AddPoly(frame.Shape.Contour);
            } else {
                elementContour.AddShape(frame.Shape.Contour);
            }
            // The origin is moved to the centre of the raster. For example, a width of 1.2 and a
            // height of 2.0 give an origin of (-0.6, -1.0).
            elementContour.Origin.x = -(0.5 * raster.Width);
            elementContour.Origin.y = -(0.5 * raster.Height);
            elementContour.ElementThickness = frame.Profile.Depth;
            elementContour.ElementType = BaseOpeningObject.OpeningObjectType.DoubleLeaf;
        }
        /// <summary>
        /// Creates the 3D representation of the construction's elements.
        /// </summary>
        /// <param name="solids">The solid collection.</param>
        /// <param name="inDepthTranslation">The depth offset. The amount of inDepthTranslation translation is used to move the solid by (<see cref="Frame.PosDepth"/> * <see cref="Frame.ThicknessCorrection"/> + <see cref="Raster.DepthOffset"/>) in order to place it into the construction contour (<see cref="Frame.Shape"/>).
        /// <para />This parameter is reserved for future implementation and must be set to '0' - the current implementation does not need this parameter.</param>
        /// <param name="offsetZ">The Z (vertical) offset. This value is in meters and normally set according to the free depth of a wall or
        /// slab that this construction is a child of, a negative value indicates that the construction's origin is at its top. A positive value
        /// shifts the construction to the floor. A value of 0 uses the default position.
        /// <para /> This parameter has to be translated ((<see cref="Raster.Height"/> / 2) + offsetZ) from the <b>bottom</b> of the wall/slab
        /// its being placed into and <b>NOT</b> from the top!</param>
        public void CreateSolids(SolidCollList solids, double inDepthTranslation, double offsetZ) {
            if (solids == null) {
                throw new BaseArgumentNullException(nameof(solids));
            }
            // Only solids added by this call are translated. Solids already in the collection keep
            // their position.
            int lastSolidAdded = solids.Count;
            this.frame.CreateSolids(solids);
            foreach (Casement casement in this.casements) {
                casement.CreateSolids(solids);
            }
            //Compute and apply the finalPosition to our solids since we are
            //already clipped to our contours, we to not need the orientation anymore.
            var finalPosition = new Vector3(-(0.5 * this.raster.Width), inDepthTranslation, -(0.5 * this.raster.Height) + offsetZ);
            for (int i = lastSolidAdded; i < solids.Count; i++) {
                solids[i].Translate(finalPosition);
            }
            //Apply final position to casement fittings which are stored separately.
            foreach (Casement casement in this.casements) {
                // Fittings are not part of the solid collection, so they receive the same offset
                // separately.
                foreach (FittingBase fit in casement.Fittings) {
                    fit.SetFinalPosition(finalPosition);
                }
            }
        }
        /// <summary>
        /// Gets the raster cell at the specified location.
        /// </summary>
        /// <param name="cellX">The cell X ID.</param>
        /// <param name="cellY">The cell Y ID.</param>
        /// <returns>The BBox2 of the request cell.</returns>
        public BBox2 GetRasterCell(int cellX, int cellY) {
            // rasterCells is null until ComputeRasterCells has run, so this method needs a prior
            // ComputeGeometry.
            if (cellX < 0 || cellX >= this.rasterCells.GetLength(0)) {
                throw new BaseArgumentOutOfRangeException("cellX", "Invalid raster cell index.");
            }
            if (cellY < 0 || cellY >= this.rasterCells.GetLength(1)) {
                throw new BaseArgumentOutOfRangeException("cellY", "Invalid raster cell index.");
            }
            return this.rasterCells[cellX, cellY];
        }
        /// <summary>
        /// Gets the position of the raster node. This method always returns valid values.
        /// </summary>
        /// <param name="node">The raster node.</param>
        /// <param name="returnMax">Indicates whether the position itself or the position reduced by the field width
        /// and height should be returned.</param>
        /// <returns>A vector indicating the position.</returns>
        public Vector2 GetRasterCellPoint(RasterNode node, bool returnMax) {
            if (node == null) {
                throw new BaseArgumentNullException(nameof(node));
            }
            if (returnMax) {
                // With returnMax set, the node is taken as the exclusive upper corner, and the
                // cell below and to the left of it is read. A node at 0 in either axis then fails
                // the range check.
                return GetRasterCellPoint(node.NodeX - 1, node.NodeY - 1, returnMax);
            } else {
                return GetRasterCellPoint(node.NodeX, node.NodeY, returnMax);
            }
        }
        /// <summary>
        /// Gets the position of the raster node. This method always returns valid values.
        /// </summary>
        /// <param name="cellX">The node X.</param>
        /// <param name="cellY">The node Y.</param>
        /// <param name="returnMax">Indicates whether the position itself or the position reduced by the field width
        /// and height should be returned.</param>
        /// <returns>A vector indicating the position.</returns>
        public Vector2 GetRasterCellPoint(int cellX, int cellY, bool returnMax) {
            // The range check applies to cell indices, so a node equal to the field count is
            // rejected.
            if (cellX < 0 || cellX >= this.rasterCells.GetLength(0)) {
                throw new BaseArgumentOutOfRangeException("cellX", "Invalid raster cell index.");
            }
            if (cellY < 0 || cellY >= this.rasterCells.GetLength(1)) {
                throw new BaseArgumentOutOfRangeException("cellY", "Invalid raster cell index.");
            }
            if (returnMax) {
                return new Vector2(this.rasterCells[cellX, cellY].max);
            } else {
                return new Vector2(this.rasterCells[cellX, cellY].min);
            }
        }
        /// <summary>
        /// Gets a point that defines the minimum or maximum of the area that is contained within and surrounds the specified cells
        /// of the raster field.
        /// </summary>
        /// <param name="nodeMin">The result area's minimal points lies on the range of four boundaries - the result boundary's maximum is always inclusive for that range, the minimum is exclusive.</param>
        /// <param name="nodeMax">The result area's maximum points lies outside the specified range since it does not enclose the specified boundaries.</param>
        /// <param name="returnMax">Indicates whether to return a point on the result area's maximum or minimum.</param>
        /// <returns>A point which is either located on the result area's maximum or on the result area's minimum.</returns>
        /// <exception cref="BaseArgumentOutOfRangeException">nodeMin and nodeMax define an invalid boundary.</exception>
        public Vector2 GetRasterCellAreaPoint(RasterNode nodeMin, RasterNode nodeMax, bool returnMax) {
            //Diff = Number of cells the range spans.
            int diffX = nodeMax.NodeX - nodeMin.NodeX;
            int diffY = nodeMax.NodeY - nodeMin.NodeY;
            if (diffX < 0 || diffY < 0) {
                throw new BaseArgumentOutOfRangeException("nodeMin + nodeMax", "Invalid raster cell index.");
            }
            // For exactly one cell, the lookup is delegated. nodeMax goes through the minus-one
            // shift of the RasterNode overload.
            if ((diffX == 1) && (diffY == 1)) {
                return this.GetRasterCellPoint(returnMax ? nodeMax : nodeMin, returnMax);
            } else {
                // The point is seeded with the opposite extreme so that the first cell always
                // replaces it. If diffX or diffY is zero, the loops do not run and the seed values
                // are returned unchanged.
                Vector2 p = new(returnMax ? double.MinValue : double.MaxValue,
                                returnMax ? double.MinValue : double.MaxValue);
                for (int i = nodeMin.NodeX; i < nodeMax.NodeX; i++) {
                    for (int j = nodeMin.NodeY; j < nodeMax.NodeY; j++) {
                        if (returnMax) {
                            //Update X - use greatest X
                            if (this.rasterCells[i, j].max.x > p.x) {
                                p.x = this.rasterCells[i, j].max.x;
                            }
                            //Update Y - use greatest Y
                            if (this.rasterCells[i, j].max.y > p.y) {
                                p.y = this.rasterCells[i, j].max.y;
                            }
                        } else {
                            //Update X - use lowest X
                            if (this.rasterCells[i, j].min.x < p.x) {
                                p.x = this.rasterCells[i, j].min.x;
                            }
                            //Update Y - use lowest Y
                            if (this.rasterCells[i, j].min.y < p.y) {
                                p.y = this.rasterCells[i, j].min.y;
                            }
                        }

                    }
                }
                return p;
            }
        }
        /// <summary>
        /// Sets the values of the specified profile, adds the profile if the specified values do
        /// not match apply to an existing profile.
        /// </summary>
        /// <param name="profileWidth">The width of the profile.</param>
        /// <param name="profileDepth">The depth of the profile.</param>
        /// <param name="profileID">The ID of the profile that was changed or added.</param>
        /// <returns>The matching or newly created profile using the changed values.</returns>
        public Profile SetProfile(double profileWidth, double profileDepth, ref int profileID) {
            var profile = new Profile() {
                Width = profileWidth,
                Depth = profileDepth
            };
            return this.SetProfile(profile, ref profileID);
        }
        /// <summary>
        /// Sets the values of the specified profile, adds the profile if the specified values do
        /// not match apply to an existing profile.
        /// </summary>
        /// <param name="newProfile">A profile which's values are being copied to the existing or new profile.</param>
        /// <param name="profileID">The ID of the profile that was changed or added.</param>
        /// <returns>The matching or newly created profile using the changed values.</returns>
        public Profile SetProfile(Profile newProfile, ref int profileID) {
            //Validate other objects for match
            for (int i = 1; i < this.profiles.Count; i++) {
                if (this.profiles[i].Equals(newProfile)) {
                    profileID = this.profiles.IndexOfReference(this.profiles[i]);
                    return this.profiles[i];
                }
            }
            //Create a new one on because we found no match
            this.profiles.Add(newProfile);
            profileID = this.profiles.IndexOfReference(newProfile);
            return newProfile;
        }
        /// <summary>
        /// Validates whether all bind objects have a valid name and sets the name
        /// if needed.
        /// </summary>
        /// <returns>True if names where changed, false otherwise.</returns>
        public bool ValidateElementNames() {
            bool changedNames = false;
            for (int i = 0; i < this.casements.Count; i++) {
                if (string.IsNullOrEmpty(this.casements[i].Name)) {
                    // Casement and parameter names are numbered from 1. Extra profiles from index
                    // 3 on are numbered by their 0-based index.
                    this.casements[i].Name = $"{ResourceHelper.GetString("strCasement")} {(i + 1)}";
                    changedNames = true;
                }
            }
            for (int i = 0; i < this.profiles.Count; i++) {
                if (string.IsNullOrEmpty(this.profiles[i].Name)) {
                    // Profiles 0 to 2 get the names of their fixed roles.
                    if (i == 0) {
                        this.profiles[i].Name = ResourceHelper.GetString("strProfileFrame");
                    } else if (i == 1) {
                        this.profiles[i].Name = ResourceHelper.GetString("strProfileCasement");
                    } else if (i == 2) {
                        this.profiles[i].Name = ResourceHelper.GetString("strProfileBars");
                    } else {
                        this.profiles[i].Name = $"{ResourceHelper.GetString("strProfile")} {i}";
                    }
                    changedNames = true;
                }
            }
            for (int i = 0; i < this.parameters.Count; i++) {
                if (string.IsNullOrEmpty(this.parameters[i].Name)) {
                    this.parameters[i].Name = $"{ResourceHelper.GetString("strParameter")} {(i + 1)}";
                    changedNames = true;
                }
            }
            return changedNames;
        }
        /// <summary>
        /// Invalidates the object.
        /// </summary>
        public void Invalidate() {
            this.invalidated = true;
        }
        /// <summary>
        /// Clears all items of this construction, remaining profiles.
        /// </summary>
        /// <param name="isDoor">Indicates whether the new construction is a door or a window.</param>
        public void Clear(bool isDoor) {
            // Profiles and raster fields are kept. The casements, parameters and frame elements
            // are removed, and the computed state is reset.
            this.version = CurrentVersion;
            this.name = ResourceHelper.GetString("strDefaultOpeningConstructionName");
            this.flags = isDoor ? ConstructionFlags.Door : 0;
            this.width = 1.0;
            this.height = 1.0;
            this.parapetHeight = 0.0;
            this.casements.Clear();
            this.parameters.Clear();
            this.frame.Elements.Clear();
            this.invalidated = true;
            this.rasterCells = null;
            this.errorMessages = null;
        }
        /// <summary>
        /// Reconstructs all references after a copy or cloning operation.
        /// </summary>
        public void ReconstructReferences() {
            this.raster.ReconstructReferences(this);
            this.frame.ReconstructReferences(this);
            foreach (Casement casement in this.casements) {
                casement.ReconstructReferences(this);
            }
            foreach (Parameter parameter in this.parameters) {
                parameter.ReconstructReferences(this);
            }
        }
        /// <summary>
        /// Gets the error messages that occured during the last geometry computation.
        /// An error occurs if at least one logical state is not met during the calculation.
        /// Use <see cref="HasErrors"/> to determine whether error messages exist.
        /// </summary>
        public string GetErrorMessage() {
            if (errorMessages == null || errorMessages.Count == 0) {
                return string.Empty;
            }
            if (errorMessages.Count == 1) {
                return errorMessages[0];
            }
            // The first message is followed by a blank line, and each later message is preceded by
            // one. For example, messages A and B give A, an empty line, then B and a trailing
            // newline.
            var builder = new StringBuilder(errorMessages[0]);
            _ = builder.Append(Environment.NewLine);
            for (int i = 1; i < errorMessages.Count; i++) {
                _ = builder.Append(Environment.NewLine);
                _ = builder.AppendLine(errorMessages[i]);
            }
            return builder.ToString();
        }
        /// <summary>
        /// Adds the specified error message to the list of error messages.
        /// </summary>
        /// <param name="msg">The message to add.</param>
        internal void AddErrorMessage(string msg) {
            // The list is created only when the first error occurs. HasErrors and GetErrorMessage
            // both accept null.
            if (this.errorMessages == null) {
                this.errorMessages = new BaseList<string>(2);
            }
            this.errorMessages.Add(msg);
        }
        /// <summary>
        /// Computes the outer contour and areas of all raster fields.
        /// </summary>
        private void ComputeFrame() {
            // Without casements, the frame contour is left as it is. The inner contour and the
            // frame edges are not updated either.
            if (this.casements.Count < 1) {
                return;
            }
            if (this.casements.Count == 1) {
                //Do not bother with boolean operations if there is only one element
                this.frame.Shape.Contour.CopyValuesFrom(this.casements[0].Shape.Contour);
            } else {
                //Unify all casement contours to a single casement contour, this
                //is used for the overall frame contour - we dont need holes in this one
                var isInvalid = false;
                Poly2 casementContour = null;
                try {
                    //Initial unification - Poly2Ex is not supported due requiring holes flag so we use Poly2 exclusively
                    Poly2List remaining = null;
                    // Later unions write into this clone, so the first casement's contour is never
                    // changed.
                    casementContour = (Poly2)this.casements[0].Shape.Contour.Clone();//clone because copying is slower
                    for (int i = 1; i < this.casements.Count; i++) {
                        Poly2 other = (Poly2)this.casements[i].Shape.Contour.Clone();
                        Poly2List union = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, casementContour, other);
                        // A union is accepted only if it yields a single valid polygon. A casement
                        // that does not touch the contour built so far is set aside and retried
                        // once later casements may connect it.
                        if (union != null && union.Count == 1 && union[0].IsValid) {
                            //unify
                            casementContour.CopyValuesFrom(union[0]);
                        } else {
                            if (remaining == null) {
                                remaining = new Poly2List(this.casements.Count);
                            }
                            remaining.Add(other);
                        }
                    }
                    //Try to fix our problems with remaining casemente contours
                    for (int attempts = remaining == null ? 0 : remaining.Count; attempts > 0; attempts--) {
                        foreach (Poly2 p in remaining) {
                            Poly2List union = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, casementContour, p);
                            if (union != null && union.Count == 1 && union[0].IsValid) {
                                //unify
                                casementContour.CopyValuesFrom(union[0]);
                                _ = remaining.Remove(p);
                                break;
                            }
                        }
                    }
                    //At this stage a valid result is not guranteed else we would have breaked.
                    if (remaining != null && remaining.Count > 0) {
                        foreach (Poly2 p in remaining) {
                            Poly2List union = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, casementContour, p);
                            if (union != null && union.Count == 1 && union[0].IsValid) {
                                //unify
                                casementContour.CopyValuesFrom(union[0]);
                            } else {
                                //All attempts have failed - if there is a chance to fix a polygon union error, try harder
                                Logging.Log(this, nameof(ComputeFrame), "Union failed!", LoggingType.Warning);
                                //Let us try expanding any of our polygons by a bit in both dimensions
                                casementContour.Inflate(UnionClipError);
                                p.Inflate(UnionClipError);
                                Poly2List union2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, casementContour, p);
                                if (union2 != null && union2.Count == 1 && union2[0].IsValid) {
                                    //Collapse whatever result we have by a bit and take it - external dimension changes will be minimal
                                    union2[0].Inflate(-UnionClipError);
                                    casementContour.CopyValuesFrom(union2[0]);
                                } else {
                                    //Give up and use the fallback contour
                                    isInvalid = true;
                                    break;
                                }
                            }
                        }
                    }
                } catch (Exception ex) {
                    //ignore errors here - use a fallback for the casement contour
                    Logging.Log(this, nameof(ComputeFrame), ex, LoggingType.Error);
                    isInvalid = true;
                }
                // The fallback is the rectangle spanning the whole raster, from node (0,0) to node
                // (FieldsX.Count, FieldsY.Count), and an error message is recorded.
                if (casementContour == null || isInvalid) {
                    //Use single manipulated raster field as outer contour fallback
                    var rasterMin = this.raster.GetRasterPoint(0, 0);
                    var rasterMax = this.raster.GetRasterPoint(this.raster.FieldsX.Count, this.raster.FieldsY.Count);
                    this.frame.Shape.Contour.Points.Clear();
                    this.frame.Shape.Contour.AddPoint(rasterMin);
                    this.frame.Shape.Contour.AddPoint(new Vector2(rasterMax.x, rasterMin.y));
                    this.frame.Shape.Contour.AddPoint(rasterMax);
                    this.frame.Shape.Contour.AddPoint(new Vector2(rasterMin.x, rasterMax.y));
                    this.frame.Shape.Contour.Closed = true;
                    this.AddErrorMessage(ResourceHelper.GetString("msgComputeFrameFailed"));
                } else {
                    //Manipulate by removing duplicate and colinear points
                    casementContour.Points.RemoveDuplicates(PointPrecision);
                    casementContour.Points.RemoveColinearPoints(true);
                    this.frame.Shape.Contour.CopyValuesFrom(casementContour);
                }
            }
            //Create the second contour for the element contours.
            Poly2 innerContour = this.frame.CreateInnerContour();
            //Update the frame before applying the generated inner element contour
            //else StartPos and EndPos are encoded with the values of default profile width and depth.
            //Done every time because element frames are recreated. Reassign edged using the inner
            //frame edges, but clip them since crossings have to be considered.
            foreach (ElementBase element in this.frame.Elements) {
                if (element is ElementFrame elementFrame) {
                    // Each frame element's axis runs between its two raster nodes. Its edges lie
                    // half the profile width to either side. For example, a width of 0.08 gives
                    // offsets of +0.04 and -0.04.
                    elementFrame.Axis.p1.CopyValuesFrom(this.raster.GetRasterPoint(elementFrame.Node1));
                    elementFrame.Axis.p2.CopyValuesFrom(this.raster.GetRasterPoint(elementFrame.Node2));
                    elementFrame.Axis.CreateParallel(0.5 * elementFrame.Profile.Width, elementFrame.Edge1);
                    elementFrame.Axis.CreateParallel(-0.5 * elementFrame.Profile.Width, elementFrame.Edge2);
                    var lines = new Line2List(2) { elementFrame.Edge1, elementFrame.Edge2 };//add local references is ok since we copy below
                    Line2List clipped = innerContour.CreateClippedLines(lines, true);
                    // Edges are replaced only when clipping yields exactly two lines. A clipped
                    // piece of 0.01 or shorter leaves the unclipped edge in place.
                    if (clipped.Count == 2) {
                        if (clipped[0].Length > MinClippedLineLength) {
                            elementFrame.Edge1.CopyValuesFrom(clipped[0]);
                        }
                        if (clipped[1].Length > MinClippedLineLength) {
                            elementFrame.Edge2.CopyValuesFrom(clipped[1]);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Computes geometric states of the raster field, updates the raster field contours and boundaries.
        /// </summary>
        private void ComputeRasterCells() {
            // Each cell starts as the box between raster points (i,j) and (i+1,j+1).
            this.rasterCells = new BBox2[this.raster.FieldsX.Count, this.raster.FieldsY.Count];
            for (int i = 0; i < this.raster.FieldsX.Count; i++) {
                for (int j = 0; j < this.raster.FieldsY.Count; j++) {
                    this.rasterCells[i, j] = new BBox2(this.raster.GetRasterPoint(i, j), this.raster.GetRasterPoint(i + 1, j + 1));
                }
            }
            //Check whether element contour has already been computed
            Poly2 innerContour = this.frame.CreateInnerContour();
            // Without an inner contour, the cells remain plain raster boxes.
            if (innerContour == null) {
                return;
            }

            //Prepare Clip function - excluded areas
            var excluded = new Poly2Ex(2);
            // The outer rectangle extends one unit beyond the raster on every side. With the inner
            // contour as a hole, it forms the band covered by the frame.
            var frameContour = new Poly2() { Closed = true };
            frameContour.Points.Add(new Vector2(-1, -1));
            frameContour.Points.Add(new Vector2(this.raster.Width + 1, -1));
            frameContour.Points.Add(new Vector2(this.raster.Width + 1, this.raster.Height + 1));
            frameContour.Points.Add(new Vector2(-1, this.raster.Height + 1));
            excluded.AddPoly(frameContour);
            excluded.AddHole(innerContour);
            Poly2List elements = null;
            //For some reason, using Poly2Ex in combination with union operations
            //causes holes to be turned into contours - use Poly2 instead and ignore holes!
            elements = new Poly2List(this.frame.Elements.Count);
            foreach (ElementBase element in this.frame.Elements) {
                if (element.IsComputed && element is ElementFrame) {//Do only create areas for profiles, not for panes
                    Poly2 elementContour = element.CreateOutlinePoly2(UnionClipError, true);
                    // Only frame profiles are collected; the outlines are grown by UnionClipError.
                    elementContour.Winding = WindingRule.Positive;//Required by the clipper
                    elements.Add(elementContour);
                }
            }
            if (elements.Count > 0) {
                if (elements.Count > 1) {
                    // The element outlines are merged first, then joined with the frame band.
                    elements = Poly2Clipper.UnifyPolygons(elements);
                }
                elements = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, excluded, elements);
            } else {
                // Without computed frame elements, only the band contours are used.
                elements = excluded.Contours;
            }
            //Check whether cell is an element area
            for (int i = 0; i < this.rasterCells.GetLength(0); i++) {
                for (int j = 0; j < this.rasterCells.GetLength(1); j++) {
                    // Only cells inside a casement are adjusted. A cell keeps its raster box if
                    // the intersection is not exactly one piece.
                    if (this.IsCellUsedByCasement(i, j)) {
                        var intersection = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(this.rasterCells[i, j].CreatePolygon()), elements);
                        if (intersection != null && intersection.Count == 1) {//must have exactly one intersection area
                            this.rasterCells[i, j] = intersection[0].GetBBox();
                            // The polygon is kept in the Tag, while the cell value becomes its
                            // bounding box.
                            this.rasterCells[i, j].Tag = intersection[0];//cache polygon object for speeding CreateSolids method
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Determines whether the specified raster cell is used by an element.
        /// </summary>
        /// <param name="i">The raster field in X direction/horizontal dimension.</param>
        /// <param name="j">The raster field in Y direction/vertical dimension.</param>
        /// <returns>True if the specified cell is used by a casement element.</returns>
        private bool IsCellUsedByCasement(int i, int j) {
            // Out-of-range indices and missing cells count as unused instead of throwing.
            if (this.rasterCells == null || i < 0 || j < 0 || i >= this.rasterCells.GetLength(0) || j >= this.rasterCells.GetLength(1)) {
                return false;
            }
            foreach (Casement casement in this.casements) {
                // Casement node ranges are half-open. A cell belongs to a casement from
                // NodeLeftBottom up to but not including NodeRightTop.
                if (i >= casement.NodeLeftBottom.NodeX && i < casement.NodeRightTop.NodeX && j >= casement.NodeLeftBottom.NodeY && j < casement.NodeRightTop.NodeY) {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Generates a initialized construction with a single 1 x 1 meter raster field, a casement in the middle of the cell and a handle element.
        /// </summary>
        /// <returns>The generated opening construction.</returns>
        public static Construction CreateDefaultConstruction() {
            var ret = new Construction();
            // A single 1.0 by 1.0 field gives one raster cell, which the casement covers.
            ret.Raster.FieldsX.Add(1.0);
            ret.Raster.FieldsY.Add(1.0);
            var casement = new CasementRectangle(ret);
            casement.DepthOffset = -0.02;
            casement.Overlap = 0.02;
            ret.Casements.Add(casement);
            _ = ret.ValidateElementNames();
            casement.Fittings.Add(new OpeningHandle(casement));
            return ret;
        }
    }
}
