/*
 * Holds the per-view drawing settings for roofs and stairs: flags that switch parts of the drawing
 * on, line and hatch-fill styles, heights, distances and stair-symbol sizes. Values start from
 * hard-coded defaults. ReadDefaults can overwrite them from a configuration category and
 * WriteDefaults stores them back. InitSetData copies them field by field between instances, and
 * versioned serialization persists them, with the reader filling in defaults for fields that older
 * data lacks. AddDialogPages contributes a dialog page, and every constructor hooks the static
 * UpdateViewObject handler to AppliedToObject; that handler removes and reinserts all stairs and
 * roofs of the target document's selectable foils in the view managers, and Dispose detaches it
 * again.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa
{
    /// <summary>
    /// View Properties for AEC objects.
    /// </summary>
    [Serializable]
    [ClassVersion(11)]
    public class ViewAECProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Constant
        
        /// <summary>
        /// Layout number of the serialized data. GetObjectData stamps it on every write, and the
        /// deserialization constructor compares the stored DataVersion against it, treating
        /// anything lower as the layout where fills were written as FillProperties.
        /// </summary>
        private const int dataVersion = 11;
        /// <summary>
        /// Stair cut defaults, used both by InitDefaultData2 and as the second argument of the
        /// GetValue calls in ReadDefaults, so both default paths start from the same numbers.
        /// </summary>
        private const double defaultStairCutDistance = 0.1;
        private const double defaultStairCutHeight = 1.5;
        /// <summary>
        /// Given in degrees but never stored as is: InitDefaultData2 and the ReadDefaults fallback
        /// both pass it through Util.DegreesToRadians first, so both default paths store the
        /// converted value.
        /// </summary>
        private const double defaultStairCutAngle = 15.0;
        /// <summary>
        /// Used in this class only as the default arrow and circle sizes; the setters of
        /// StairArrowWidth, StairArrowLength and StairCircleRadius store whatever value they
        /// receive.
        /// </summary>
        internal const double maxStairArrowWidth = 0.24;
        internal const double maxStairArrowLength = 0.12;
        internal const double maxStairCircleRadius = 0.08;

        #endregion Constants        

        #region Fields

        /// <summary>
        /// Roof settings. The bool flags switch parts of the roof drawing, the LineProperties and
        /// HatchFillProperties instances carry their styles, and the doubles hold heights and
        /// distances; InitDefaultData1 fills all of them except roofUseReplacementDraw, which
        /// InitDefaultData4 sets.
        /// </summary>
        private bool roofUseReplacementDraw;
        private LineProperties roofSurfaceLineProps;
        private HatchFillProperties roofSurfaceFillProps;
        private bool withLinesInRoofPitch;
        private LineProperties roofPitchLineProps;
        /// <summary>
        /// Default 0.2; both serialization and configuration use the key lineInRoofPitchDistance,
        /// not the field name.
        /// </summary>
        private double roofPitchLineDistance;
        private bool roofsCutDraw;
        private double roofsCutHeight;
        private bool roofEdgesAboutCutDraw;
        private LineProperties roofEdgesAboutCutLineProps;
        private bool wallsUnderRoofDraw;
        private LineProperties wallsUnderRoofLineProps;
        private HatchFillProperties wallsUnderRoofFillProps;
        private bool roofIsobaricDraw;
        /// <summary>
        /// Default heights 1.0 and 2.0, each numbered height matching the numbered line style that
        /// follows.
        /// </summary>
        private double roofIsobaricHeight1;
        private double roofIsobaricHeight2;
        private LineProperties roofIsobaricLineProps1;
        private LineProperties roofIsobaricLineProps2;

        /// <summary>
        /// Stair settings, filled by InitDefaultData2 (edges, cut plane, walking line, arrow),
        /// InitDefaultData3 (circle radius) and InitDefaultData4 (stairUseReplacementDraw); the
        /// split lets the deserialization constructor default only the groups a given data version
        /// lacks.
        /// </summary>
        private bool stairUseReplacementDraw;
        private LineProperties stairVisibleEdgesLineProps;
        private LineProperties stairInvisibleEdgesLineProps;
        private double stairCutDistance;
        private double stairCutHeight;
        /// <summary>
        /// By default holds the value Util.DegreesToRadians returns for 15.0, not the 15.0 itself.
        /// </summary>
        private double stairCutAngle;
        private LineProperties stairWalkinglineVisibleLineProps;
        private double stairArrowWidth; // at cutting plane
        private double stairArrowLength; // following the walking line
        private HatchFillProperties stairArrowFillProps;
        private double stairCircleRadius;

        /// <summary>
        /// Set by Dispose so the handler is detached only once; it is set even when Dispose runs
        /// with disposing false.
        /// </summary>
        private bool disposed;

        #endregion Fields

        #region ViewAECProperties Constructors

        /// <summary>
        /// Creates a default <see cref="ViewAECProperties"/> instance.
        /// </summary>
        public ViewAECProperties()
            : this(typeof(BView2D), 0)
        {
        }

        /// <summary>
        /// Creates a default <see cref="ViewAECProperties"/> instance.
        /// </summary>
        /// <param name="baseObjectType"> with this type of <see cref="IBaseObject"/> was used for this instance. </param>
        /// <param name= "subType"> subdivision of this type of <see cref="IBaseObject"/>. </param>
        public ViewAECProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // Stamps the current layout number on a new instance before the defaults are filled,
            // so a fresh object reports the same version GetObjectData would write.
            this.DataVersion = dataVersion;
            // Fills every field; ReadDefaults, WriteDefaults and InitSetData call methods on the
            // line and fill objects directly, so they rely on these objects existing.
            this.InitDefaultData();

            // Subscribed in each constructor, including the deserialization one; Dispose removes
            // it. The handler is static, so it works only from the event arguments and not from
            // this instance's fields.
            this.AppliedToObject += UpdateViewObject;
        }

        /// <summary>
        /// Creates a <see cref="ViewAECProperties"/> instance from another instance.
        /// </summary>
        /// <param name="source"> an instance of <see cref="ViewAECProperties"/>. </param>
        public ViewAECProperties(ViewAECProperties source)
            : base(source)
        {
            // When this instance's line and fill fields are still null, InitSetData builds new
            // LineProperties and HatchFillProperties from the source's objects, so the copy gets
            // its own objects rather than the source's.
            source.InitSetData(this);

            this.AppliedToObject += UpdateViewObject;
        }

        #endregion ViewAECProperties Constructors

        #region ViewAECProperties Serialization Constructor

        /// <summary>
        /// Deserialization constructor for <see cref="ViewAECProperties"/>
        /// <para>
        /// All other serialization constructors in derived classes must
        /// have this signature.
        /// </para>
        /// </summary>
        /// <param name= "info">
        ///a <see cref="SerializationInfo"/> instance at final destination for
        ///object variables sets while object serialization.
        ///</param>
        /// <param name="context">
        ///a streaming context information.
        ///</param>
        protected ViewAECProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            try
            {
                // Fields are read in blocks gated by DataVersion: roof settings from version 1,
                // stair settings from 2, circle radius from 3, replacement flags from 4. Example:
                // data at version 3 reads the roof and stair blocks and the radius, then
                // InitDefaultData4 sets both replacement flags to true.
                if (this.DataVersion > 0)
                {
                    // Read before the inner try, so a failure here goes to the outer catch, which
                    // resets everything.
                    this.roofSurfaceLineProps = (LineProperties)info.GetValue("roofSurfaceLineProps", typeof(LineProperties));
                    try
                    {
                        // Below version 11 the fills were stored as FillProperties and are wrapped
                        // in new HatchFillProperties; the walls fill is read first here, the roof
                        // fill first in the current layout.
                        if (this.DataVersion < dataVersion)
                        {
                            this.wallsUnderRoofFillProps = new HatchFillProperties((FillProperties)info.GetValue("wallsUnderRoofFillProps", typeof(FillProperties)));
                            this.roofSurfaceFillProps = new HatchFillProperties((FillProperties)info.GetValue("roofSurfaceFillProps", typeof(FillProperties)));
                        }
                        else
                        {
                            this.roofSurfaceFillProps = (HatchFillProperties)info.GetValue("roofSurfaceFillProps", typeof(HatchFillProperties));
                            this.wallsUnderRoofFillProps = (HatchFillProperties)info.GetValue("wallsUnderRoofFillProps", typeof(HatchFillProperties));
                        }
                    }
                    catch (Exception ex)
                    {
                        Logging.Log(this, ex);
                        // If either fill cannot be read, the error is logged, the roof surface fill
                        // is replaced with a fresh default, and so is the walls fill if it was not
                        // read. Reading then goes on with the remaining fields.
                        this.roofSurfaceFillProps = new HatchFillProperties();
                        if (this.wallsUnderRoofFillProps == null)
                        {
                            this.wallsUnderRoofFillProps = new HatchFillProperties();
                        }
                    }
                    // The remaining roof keys are read without a guard, so a missing or mistyped
                    // one throws to the outer catch. The pitch line keys are lineInRoofPitchProps
                    // and lineInRoofPitchDistance, and GetObjectData writes them under the same
                    // names.
                    this.withLinesInRoofPitch = info.GetBoolean("withLinesInRoofPitch");
                    this.roofPitchLineProps = (LineProperties)info.GetValue("lineInRoofPitchProps", typeof(LineProperties));
                    this.roofPitchLineDistance = info.GetDouble("lineInRoofPitchDistance");
                    this.roofsCutDraw = info.GetBoolean("roofsCutDraw");
                    this.roofsCutHeight = info.GetDouble("roofsCutHeight");
                    this.roofEdgesAboutCutDraw = info.GetBoolean("roofEdgesAboutCutDraw");
                    this.roofEdgesAboutCutLineProps = (LineProperties)info.GetValue("roofEdgesAboutCutLineProps", typeof(LineProperties));
                    this.wallsUnderRoofDraw = info.GetBoolean("wallsUnderRoofDraw");
                    this.wallsUnderRoofLineProps = (LineProperties)info.GetValue("wallsUnderRoofLineProps", typeof(LineProperties));
                    this.roofIsobaricDraw = info.GetBoolean("roofIsobaricDraw");
                    this.roofIsobaricHeight1 = info.GetDouble("roofIsobaricHeight1");
                    this.roofIsobaricHeight2 = info.GetDouble("roofIsobaricHeight2");
                    this.roofIsobaricLineProps1 = (LineProperties)info.GetValue("roofIsobaricLineProps1", typeof(LineProperties));
                    this.roofIsobaricLineProps2 = (LineProperties)info.GetValue("roofIsobaricLineProps2", typeof(LineProperties));
                    // Stair settings exist from version 2 on; for version 1 data InitDefaultData2
                    // and InitDefaultData3 supply them instead.
                    if (this.DataVersion > 1)
                    {
                        this.stairVisibleEdgesLineProps = (LineProperties)info.GetValue("stairVisibleEdgesLineProps", typeof(LineProperties));
                        this.stairInvisibleEdgesLineProps = (LineProperties)info.GetValue("stairInvisibleEdgesLineProps", typeof(LineProperties));
                        this.stairCutDistance = info.GetDouble("stairCutDistance");
                        this.stairCutHeight = info.GetDouble("stairCutHeight");
                        this.stairCutAngle = info.GetDouble("stairCutAngle");
                        this.stairWalkinglineVisibleLineProps = (LineProperties)info.GetValue("stairWalkinglineVisibleLineProps", typeof(LineProperties));
                        this.stairArrowWidth = info.GetDouble("stairArrowWidth");
                        this.stairArrowLength = info.GetDouble("stairArrowLength");
                        // Same two-layout handling as the roof fills: a FillProperties below
                        // version 11 is wrapped, otherwise the HatchFillProperties is read
                        // directly; on failure only the arrow fill falls back to a default and
                        // reading continues.
                        try
                        {
                            if (this.DataVersion < dataVersion)
                            {
                                this.stairArrowFillProps = new HatchFillProperties((FillProperties)info.GetValue("stairArrowFillProps", typeof(FillProperties)));
                            }
                            else
                            {
                                this.stairArrowFillProps = (HatchFillProperties)info.GetValue("stairArrowFillProps", typeof(HatchFillProperties));
                            }
                        }
                        catch (Exception e)
                        {
                            Logging.Log(this, e);
                            this.stairArrowFillProps = new HatchFillProperties();
                        }
                    }
                    else
                    {
                        // Version 1 data: every stair group comes from defaults, including
                        // stairCutAngle as the converted 15.0 value.
                        this.InitDefaultData2();
                        this.InitDefaultData3();
                    }
                    // The circle radius is stored from version 3 on; for versions 1 and 2 it takes
                    // maxStairCircleRadius, which for version 1 is assigned a second time here
                    // with the same value.
                    if (this.DataVersion > 2)
                    {
                        this.stairCircleRadius = info.GetDouble("stairCircleRadius");
                    }
                    else
                    {
                        this.InitDefaultData3();
                    }
                    // The two replacement flags are stored from version 4 on; older data gets true
                    // for both from InitDefaultData4.
                    if (this.DataVersion > 3)
                    {
                        this.roofUseReplacementDraw = info.GetBoolean("roofUseReplacementDraw");
                        this.stairUseReplacementDraw = info.GetBoolean("stairUseReplacementDraw");
                    }
                    else
                    {
                        this.InitDefaultData4();
                    }
                }
                else
                {
                    // A DataVersion of zero or below means nothing of this class is read and all
                    // fields get defaults.
                    this.InitDefaultData();
                }
            }
            catch (Exception e)
            {
                // Reached on a missing or mistyped key or any other failure outside the inner
                // handlers; it is logged as fatal, then InitDefaultData overwrites every field,
                // discarding values already read and leaving the object with default settings.
                Logging.Log(this, "ViewAECProperties(SerialzationInfo, StreamingContext)", e, LoggingType.Fatal);
                this.InitDefaultData();
            }

            // Subscribed after the reads, so the handler is attached whether reading succeeded or
            // fell back to defaults.
            this.AppliedToObject += UpdateViewObject;
        }

        #endregion Serialization Constructor

        #region IDisposable

        /// <summary>
        /// Deterministically releases all resources used by this object.
        /// </summary>
        /// <param name="disposing">
        /// Specify <see langword="true" /> to release both unmanaged and managed resources; <see langword="false" /> to release only unmanaged resources.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Unsubscribes only on the first call with disposing true; a later Dispose, or a
                // call with disposing false, skips it.
                if (!this.disposed)
                {
                    if (disposing)
                    {
                        this.AppliedToObject -= UpdateViewObject;
                    }
                }
                this.disposed = true;
            }
            finally
            {
                // Runs even if unsubscribing throws, so the base class gets its Dispose call in
                // every case.
                base.Dispose(disposing);
            }
        }

        #endregion IDisposable

        #region ViewAECProperties Properties

        /// <summary>
        /// Gets or sets whether really draw roofs or draw a replacement for.
        /// </summary>
        public bool RoofUseReplacementDraw
        {
            get
            {
                // Default true, set by InitDefaultData4 and also given to data older than version
                // 4.
                return this.roofUseReplacementDraw;
            }
            set
            {
                this.roofUseReplacementDraw = value;
            }
        }

        /// <summary>
        /// Gets a reference to the roof surface line properties.
        /// </summary>
        public LineProperties RoofSurfaceLineProps
        {
            get
            {
                // Returns the live object, not a copy. Callers change the style by editing it, and
                // InitSetData updates an existing object in place, so a reference a caller holds
                // stays attached to this instance.
                return this.roofSurfaceLineProps;
            }
        }

        /// <summary>
        /// Gets a referenz to the roof surface fill properties.
        /// </summary>
        public HatchFillProperties RoofSurfaceFillProps
        {
            get
            {
                // Same live-object rule as the line properties; there is no setter, so the
                // instance is replaced only inside this class.
                return this.roofSurfaceFillProps;
            }
        }

        /// <summary>
        /// Gets or sets whether lines in roof pitch.
        /// </summary>
        public bool WithLinesInRoofPitch
        {
            get
            {
                return this.withLinesInRoofPitch;
            }
            set
            {
                this.withLinesInRoofPitch = value;
            }
        }

        /// <summary>
        /// Gets a referenz to the roof pitch line properties.
        /// </summary>
        public LineProperties RoofPitchLineProps
        {
            get
            {
                // Serialized under the key lineInRoofPitchProps, not under the property or field
                // name.
                return this.roofPitchLineProps;
            }
        }

        /// <summary>
        /// Gets or sets the roof pitch line distance.
        /// </summary>
        public double RoofPitchLineDistance
        {
            get
            {
                return this.roofPitchLineDistance;
            }
            set
            {
                this.roofPitchLineDistance = value;
            }
        }

        /// <summary>
        /// Gets or sets whether roofs cut.
        /// </summary>
        public bool RoofsCutDraw
        {
            get
            {
                return this.roofsCutDraw;
            }
            set
            {
                this.roofsCutDraw = value;
            }
        }

        /// <summary>
        /// Gets or sets the roofs cut height.
        /// </summary>
        public double RoofsCutHeight
        {
            get
            {
                // Default 1.5 from InitDefaultData1; it has the same number as
                // defaultStairCutHeight but is a separate setting.
                return this.roofsCutHeight;
            }
            set
            {
                this.roofsCutHeight = value;
            }
        }

        /// <summary>
        /// Gets or sets whether roof edges markups above cutting draw.
        /// </summary>
        public bool RoofEdgesAboutCutDraw
        {
            get
            {
                return this.roofEdgesAboutCutDraw;
            }
            set
            {
                this.roofEdgesAboutCutDraw = value;
            }
        }

        /// <summary>
        /// Gets a referenz to the roof edges about cut line properties.
        /// </summary>
        public LineProperties RoofEdgesAboutCutLineProps
        {
            get
            {
                return this.roofEdgesAboutCutLineProps;
            }
        }

        /// <summary>
        /// Gets or sets whether walls under roof draw.
        /// </summary>
        public bool WallsUnderRoofDraw
        {
            get
            {
                return this.wallsUnderRoofDraw;
            }
            set
            {
                this.wallsUnderRoofDraw = value;
            }
        }

        /// <summary>
        /// Gets a referenz to the walls under roof line properties.
        /// </summary>
        public LineProperties WallsUnderRoofLineProps
        {
            get
            {
                return this.wallsUnderRoofLineProps;
            }
        }

        /// <summary>
        /// Gets a referenz to the walls fill properties.
        /// </summary>
        public HatchFillProperties WallsUnderRoofFillProps
        {
            get
            {
                // Serialized by reading the field directly, while the other entries in
                // GetObjectData go through the properties; both return the same object.
                return this.wallsUnderRoofFillProps;
            }
        }

        /// <summary>
        /// Gets or sets whether roof isobaric calculation draw.
        /// </summary>
        public bool RoofIsobaricDraw
        {
            get
            {
                return this.roofIsobaricDraw;
            }
            set
            {
                this.roofIsobaricDraw = value;
            }
        }

        /// <summary>
        /// Gets or sets the roof isobaric calculation height one.
        /// </summary>
        public double RoofIsobaricHeight1
        {
            get
            {
                return this.roofIsobaricHeight1;
            }
            set
            {
                this.roofIsobaricHeight1 = value;
            }
        }

        /// <summary>
        /// Gets or sets the roof isobaric calculation height two.
        /// </summary>
        public double RoofIsobaricHeight2
        {
            get
            {
                return this.roofIsobaricHeight2;
            }
            set
            {
                this.roofIsobaricHeight2 = value;
            }
        }

        /// <summary>
        /// Gets a referenz to the roof isobaric line properties one.
        /// </summary>
        public LineProperties RoofIsobaricLineProps1
        {
            get
            {
                return this.roofIsobaricLineProps1;
            }
        }

        /// <summary>
        /// Gets a referenz to the roof isobaric line properties two.
        /// </summary>
        public LineProperties RoofIsobaricLineProps2
        {
            get
            {
                return this.roofIsobaricLineProps2;
            }
        }

        /// <summary>
        /// Gets or sets whether really draw stairs or draw a replacement for.
        /// </summary>
        public bool StairUseReplacementDraw
        {
            get
            {
                // Default true, like RoofUseReplacementDraw, and true for data older than version
                // 4.
                return this.stairUseReplacementDraw;
            }
            set
            {
                this.stairUseReplacementDraw = value;
            }
        }

        /// <summary>
        /// Gets a referenz to the stair visible edges line properties.
        /// </summary>
        public LineProperties StairVisibleEdgesLineProps
        {
            get
            {
                return this.stairVisibleEdgesLineProps;
            }
        }

        /// <summary>
        /// Gets a referenz to the stair invisible edges line properties.
        /// </summary>
        public LineProperties StairInvisibleEdgesLineProps
        {
            get
            {
                return this.stairInvisibleEdgesLineProps;
            }
        }

        /// <summary>
        /// Gets or sets the stair cutting plane distance.
        /// </summary>
        public double StairCutDistance
        {
            get
            {
                // Default defaultStairCutDistance, 0.1.
                return this.stairCutDistance;
            }
            set
            {
                this.stairCutDistance = value;
            }
        }

        /// <summary>
        /// Gets or sets the stair cutting plane height.
        /// </summary>
        public double StairCutHeight
        {
            get
            {
                return this.stairCutHeight;
            }
            set
            {
                this.stairCutHeight = value;
            }
        }

        /// <summary>
        /// Gets or sets the stair cutting plane angle.
        /// </summary>
        public double StairCutAngle
        {
            get
            {
                // Default is Util.DegreesToRadians(15.0), not 15.0. WriteDefaults and
                // GetObjectData store the field unchanged, so a value set here must be in the same
                // unit as that default.
                return this.stairCutAngle;
            }
            set
            {
                this.stairCutAngle = value;
            }
        }

        /// <summary>
        /// Gets a referenz to the stair walking line visible line properties.
        /// </summary>
        public LineProperties StairWalkinglineVisibleLineProps
        {
            get
            {
                return this.stairWalkinglineVisibleLineProps;
            }
        }

        /// <summary>
        /// Gets or sets the stair following arrow width at cutting plane.
        /// </summary>
        public double StairArrowWidth
        {
            get
            {
                return this.stairArrowWidth;
            }
            set
            {
                // Stored as given; maxStairArrowWidth (0.24) is only the default.
                this.stairArrowWidth = value;
            }
        }

        /// <summary>
        /// Gets or sets the stair following arrow length at stair base manufacture height.
        /// </summary>
        public double StairArrowLength
        {
            get
            {
                return this.stairArrowLength;
            }
            set
            {
                // Stored as given; maxStairArrowLength (0.12) is only the default.
                this.stairArrowLength = value;
            }
        }

        /// <summary>
        /// Gets a referenz to the stair walking line arrow fill properties.
        /// </summary>
        public HatchFillProperties StairArrowFillProps
        {
            get
            {
                // Live object like the other fill properties; it is serialized as
                // HatchFillProperties, which the reader accepts directly only at version 11 and
                // above.
                return this.stairArrowFillProps;
            }
        }

        /// <summary>
        /// Gets or sets the stair following circle radius at stair base manufacture (intersection) height.
        /// </summary>
        public double StairCircleRadius
        {
            get
            {
                return this.stairCircleRadius;
            }
            set
            {
                // Stored as given; default maxStairCircleRadius (0.08), also used when older data
                // lacks the radius.
                this.stairCircleRadius = value;
            }
        }

        #endregion ViewAECProperties Properties

        #region ViewAECProperties Methods

        /// <summary>
        /// Copies the values from this instance to a destination instance.
        /// </summary>
        /// <param name="destination"> the targed instance. </param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null destination throws, the instance itself is a no-op, and a destination that is
            // not a ViewAECProperties throws an argument exception; otherwise InitSetData copies
            // every field into it.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Copying onto itself changes nothing, so it returns before the type check.
            if (destination == this)
            {
                return;
            }

            ViewAECProperties view = destination as ViewAECProperties;

            if (view == null)
            {
                throw new BaseArgumentException("Parameter has not type 'ViewAECProperties'.", "destination");
            }

            // The destination's existing line and fill objects are updated in place, so references
            // already handed out by its getters keep following the new values.
            this.InitSetData(view);
        }

        /// <summary>
        /// Add the 'ViewAECPropertiesPage' to the dialog.
        /// </summary>
        /// <param name="args">
        /// Instance of <see cref = "CyDialogPageArgs" /> contains some important data.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if added pages; <see langword="false" /> otherwise.
        /// </returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // Null args adds no page; with non-null args one page is added and true is returned.
            if (args == null)
            {
                return false;
            }

            ViewAECPropertiesPage page = new ViewAECPropertiesPage();
            // The page receives this instance itself, not a copy.
            page.SetDataReference(this);
            // A large image for list display and a small one for the tree, loaded by resource
            // name.
            page.ListImage = ResourceHelper.LoadBitmap("imgViewAEC32");
            page.TreeImage = ResourceHelper.LoadBitmap("imgViewAEC16");

            // Nested under the parent node when the caller supplies one, otherwise added at the
            // top level of the page container.
            if (args.ParentPageNode != null)
            {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else
            {
                args.PageContainer.PageNodes.Add(page);
            }

            return true;
        }

        /// <summary>
        /// Read the defaults for <see cref = "ViewAECProperties" /> from the configuration.
        /// </summary>
        /// <param name="eventArgs">
        ///	is a <see cref = "CyDialogDefaultsEventArgs" />.
        ///	<para>
        ///	The property <see cref = "CyDialogDefaultsEventArgs.ConfigCategory"/> is the config category
        ///	in that was read (and is written) the default data values.
        ///	</para>
        /// </param>
        /// <returns>
        /// <see langword="true" /> if has reading the defautls is success;
        /// <see langword="false" /> oterherwise.
        /// </returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // eventArgs itself must not be null; a missing config category returns false before
            // any field is changed.
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory == null)
            {
                return false;
            }

            // Passes true, the same value InitDefaultData4 sets for this flag.
            this.roofUseReplacementDraw = configCategory.GetValue<bool>("roofUseReplacementDraw", true);

            // PrefixIndex is set before each nested ReadDefaults call. The line properties use 0
            // through 8 in order of appearance, and the three fill properties have their own
            // sequence 0, 1, 2. WriteDefaults sets the same index before each matching call, which
            // keeps reading and writing aligned.
            eventArgs.PrefixIndex = 0;
            roofSurfaceLineProps.ReadDefaults(eventArgs);
            roofSurfaceFillProps.ReadDefaults(eventArgs);

            // A missing option, or one with a null value, leaves the current field untouched;
            // otherwise the stored object is unboxed, so it must hold a bool here and a double for
            // the distance and height options below.
            CyConfigOption option = configCategory.Options["withLinesInRoofPitch"];
            if (option != null
                && option.Value != null)
            {
                this.withLinesInRoofPitch = (bool)option.Value;
            }

            eventArgs.PrefixIndex = 1;
            roofPitchLineProps.ReadDefaults(eventArgs);

            // Same key name as used by serialization, lineInRoofPitchDistance, rather than the
            // field name.
            option = configCategory.Options["lineInRoofPitchDistance"];
            if (option != null
                && option.Value != null)
            {
                this.roofPitchLineDistance = (double)option.Value;
            }

            option = configCategory.Options["roofsCutDraw"];
            if (option != null
                && option.Value != null)
            {
                this.roofsCutDraw = (bool)option.Value;
            }

            option = configCategory.Options["roofsCutHeight"];
            if (option != null
                && option.Value != null)
            {
                this.roofsCutHeight = (double)option.Value;
            }

            option = configCategory.Options["roofEdgesAboutCutDraw"];
            if (option != null
                && option.Value != null)
            {
                this.roofEdgesAboutCutDraw = (bool)option.Value;
            }

            eventArgs.PrefixIndex = 2;
            roofEdgesAboutCutLineProps.ReadDefaults(eventArgs);

            option = configCategory.Options["wallsUnderRoofDraw"];
            if (option != null
                && option.Value != null)
            {
                this.wallsUnderRoofDraw = (bool)option.Value;
            }

            eventArgs.PrefixIndex = 3;
            wallsUnderRoofLineProps.ReadDefaults(eventArgs);

            // The walls fill takes index 1 as the second entry of the fill sequence, after the
            // roof surface fill at 0.
            eventArgs.PrefixIndex = 1;
            wallsUnderRoofFillProps.ReadDefaults(eventArgs);

            option = configCategory.Options["roofIsobaricDraw"];
            if (option != null
                && option.Value != null)
            {
                this.roofIsobaricDraw = (bool)option.Value;
            }

            option = configCategory.Options["roofIsobaricHeight1"];
            if (option != null
                && option.Value != null)
            {
                this.roofIsobaricHeight1 = (double)option.Value;
            }

            option = configCategory.Options["roofIsobaricHeight2"];
            if (option != null
                && option.Value != null)
            {
                this.roofIsobaricHeight2 = (double)option.Value;
            }

            eventArgs.PrefixIndex = 4;
            roofIsobaricLineProps1.ReadDefaults(eventArgs);

            eventArgs.PrefixIndex = 5;
            roofIsobaricLineProps2.ReadDefaults(eventArgs);

            // From here the stair values use GetValue, passing as the second argument the
            // constants the InitDefault methods use.
            this.stairUseReplacementDraw = configCategory.GetValue<bool>("stairUseReplacementDraw", true);

            eventArgs.PrefixIndex = 6;
            stairVisibleEdgesLineProps.ReadDefaults(eventArgs);

            eventArgs.PrefixIndex = 7;
            stairInvisibleEdgesLineProps.ReadDefaults(eventArgs);

            this.stairCutDistance = configCategory.GetValue<double>("stairCutDistance", defaultStairCutDistance);
            this.stairCutHeight = configCategory.GetValue<double>("stairCutHeight", defaultStairCutHeight);
            // The angle fallback is converted just as in InitDefaultData2, so both default paths
            // give the same stored value.
            this.stairCutAngle = configCategory.GetValue<double>("stairCutAngle", Util.DegreesToRadians(defaultStairCutAngle));

            eventArgs.PrefixIndex = 8;
            stairWalkinglineVisibleLineProps.ReadDefaults(eventArgs);

            this.stairArrowWidth = configCategory.GetValue<double>("stairArrowWidth", maxStairArrowWidth);
            this.stairArrowLength = configCategory.GetValue<double>("stairArrowLength", maxStairArrowLength);

            // The arrow fill is third in the fill sequence, index 2.
            eventArgs.PrefixIndex = 2;
            stairArrowFillProps.ReadDefaults(eventArgs);

            this.stairCircleRadius = configCategory.GetValue<double>("stairCircleRadius", maxStairCircleRadius);

            // Reset so the shared event args carry no leftover index after this call;
            // WriteDefaults does the same.
            eventArgs.PrefixIndex = -1;
            return true;
        }

        /// <summary>
        /// Write the defaults to the configuration.
        /// </summary>
        /// <param name="eventArgs">
        /// Instance of <see cref = "CyDialogDefaultsEventArgs" /> contains some important data.
        /// </param>
        /// <returns>
        ///<see langword="true" /> if has success,
        /// <see langword="false" /> otherwise.
        /// </returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Mirrors ReadDefaults key for key and index for index; a change to a key or a
            // PrefixIndex in one method needs the same change in the other, or written defaults
            // are read back into the wrong place or not at all.
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory == null)
            {
                return false;
            }

            // The two replacement flags and the stair numbers are written with SetValue; the other
            // plain values use the Options indexer.
            configCategory.SetValue("roofUseReplacementDraw", this.roofUseReplacementDraw);

            eventArgs.PrefixIndex = 0;
            roofSurfaceLineProps.WriteDefaults(eventArgs);
            roofSurfaceFillProps.WriteDefaults(eventArgs);

            // The indexer is called with a second argument of true; the value is assigned only
            // when an option object comes back.
            CyConfigOption option = configCategory.Options["withLinesInRoofPitch", true];
            if (option != null)
            {
                option.Value = this.withLinesInRoofPitch;
            }

            eventArgs.PrefixIndex = 1;
            roofPitchLineProps.WriteDefaults(eventArgs);

            option = configCategory.Options["lineInRoofPitchDistance", true];
            if (option != null)
            {
                option.Value = this.roofPitchLineDistance;
            }

            option = configCategory.Options["roofsCutDraw", true];
            if (option != null)
            {
                option.Value = this.roofsCutDraw;
            }

            option = configCategory.Options["roofsCutHeight", true];
            if (option != null)
            {
                option.Value = this.roofsCutHeight;
            }

            option = configCategory.Options["roofEdgesAboutCutDraw", true];
            if (option != null)
            {
                option.Value = this.roofEdgesAboutCutDraw;
            }

            eventArgs.PrefixIndex = 2;
            roofEdgesAboutCutLineProps.WriteDefaults(eventArgs);

            option = configCategory.Options["wallsUnderRoofDraw", true];
            if (option != null)
            {
                option.Value = this.wallsUnderRoofDraw;
            }

            eventArgs.PrefixIndex = 3;
            wallsUnderRoofLineProps.WriteDefaults(eventArgs);

            eventArgs.PrefixIndex = 1;
            wallsUnderRoofFillProps.WriteDefaults(eventArgs);

            option = configCategory.Options["roofIsobaricDraw", true];
            if (option != null)
            {
                option.Value = this.roofIsobaricDraw;
            }

            option = configCategory.Options["roofIsobaricHeight1", true];
            if (option != null)
            {
                option.Value = this.roofIsobaricHeight1;
            }

            option = configCategory.Options["roofIsobaricHeight2", true];
            if (option != null)
            {
                option.Value = this.roofIsobaricHeight2;
            }

            eventArgs.PrefixIndex = 4;
            roofIsobaricLineProps1.WriteDefaults(eventArgs);

            eventArgs.PrefixIndex = 5;
            roofIsobaricLineProps2.WriteDefaults(eventArgs);

            configCategory.SetValue("stairUseReplacementDraw", this.stairUseReplacementDraw);

            eventArgs.PrefixIndex = 6;
            stairVisibleEdgesLineProps.WriteDefaults(eventArgs);

            eventArgs.PrefixIndex = 7;
            stairInvisibleEdgesLineProps.WriteDefaults(eventArgs);

            configCategory.SetValue("stairCutDistance", this.stairCutDistance);
            configCategory.SetValue("stairCutHeight", this.stairCutHeight);
            configCategory.SetValue("stairCutAngle", this.stairCutAngle);

            eventArgs.PrefixIndex = 8;
            stairWalkinglineVisibleLineProps.WriteDefaults(eventArgs);

            configCategory.SetValue("stairArrowWidth", this.stairArrowWidth);
            configCategory.SetValue("stairArrowLength", this.stairArrowLength);

            eventArgs.PrefixIndex = 2;
            stairArrowFillProps.WriteDefaults(eventArgs);

            configCategory.SetValue("stairCircleRadius", this.stairCircleRadius);

            eventArgs.PrefixIndex = -1;
            // Returns the result of persisting the whole configuration, so false here comes from
            // that step after every value was already set in memory.
            return configCategory.Configuration.PersistChanges();
        }

        /// <summary>
        /// Clones this <see cref="ViewAECProperties"/> object.
        /// Returns an exact copy of this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="ViewAECProperties"/> object: this exact copy of this instance.
        /// </returns>
        public override object Clone()
        {
            // Goes through the copy constructor, so the clone gets its own line and fill objects
            // and its own AppliedToObject subscription.
            return new ViewAECProperties(this);
        }

        /// <summary>
        /// Sets the <see cref="SerializationInfo"/> with information about this instance.
        /// </summary>
        /// <param name="info">
        /// A <see cref="SerializationInfo"/> instance.
        /// </param>
        /// <param name="context">
        /// A <see cref="StreamingContext"/> instance.
        /// </param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Set before the base call so the instance, and whatever the base records, carry the
            // layout number that matches the keys written below.
            this.DataVersion = dataVersion;
            base.GetObjectData(info, context);

            // Each key written here is read by the same name in the deserialization constructor.
            // SerializationInfo looks values up by name, so the order of the AddValue calls does
            // not matter.
            info.AddValue("roofUseReplacementDraw", this.RoofUseReplacementDraw);
            info.AddValue("roofSurfaceLineProps", this.RoofSurfaceLineProps);
            // Written as HatchFillProperties; the reader expects that type only at version 11 and
            // above and wraps a FillProperties below it. The walls and arrow fills follow the same
            // rule.
            info.AddValue("roofSurfaceFillProps", this.RoofSurfaceFillProps);
            info.AddValue("withLinesInRoofPitch", this.WithLinesInRoofPitch);
            info.AddValue("lineInRoofPitchProps", this.RoofPitchLineProps);
            info.AddValue("lineInRoofPitchDistance", this.RoofPitchLineDistance);
            info.AddValue("roofsCutDraw", this.RoofsCutDraw);
            info.AddValue("roofsCutHeight", this.RoofsCutHeight);
            info.AddValue("roofEdgesAboutCutDraw", this.RoofEdgesAboutCutDraw);
            info.AddValue("roofEdgesAboutCutLineProps", this.RoofEdgesAboutCutLineProps);
            info.AddValue("wallsUnderRoofDraw", this.WallsUnderRoofDraw);
            info.AddValue("wallsUnderRoofLineProps", this.WallsUnderRoofLineProps);
            info.AddValue("wallsUnderRoofFillProps", this.wallsUnderRoofFillProps);
            info.AddValue("roofIsobaricDraw", this.RoofIsobaricDraw);
            info.AddValue("roofIsobaricHeight1", this.RoofIsobaricHeight1);
            info.AddValue("roofIsobaricHeight2", this.RoofIsobaricHeight2);
            info.AddValue("roofIsobaricLineProps1", this.RoofIsobaricLineProps1);
            info.AddValue("roofIsobaricLineProps2", this.RoofIsobaricLineProps2);

            // Stair keys; the reader takes them only when DataVersion is above 1, and
            // stairCircleRadius only above 2.
            info.AddValue("stairUseReplacementDraw", this.StairUseReplacementDraw);
            info.AddValue("stairVisibleEdgesLineProps", this.StairVisibleEdgesLineProps);
            info.AddValue("stairInvisibleEdgesLineProps", this.StairInvisibleEdgesLineProps);
            info.AddValue("stairCutDistance", this.StairCutDistance);
            info.AddValue("stairCutHeight", this.StairCutHeight);
            info.AddValue("stairCutAngle", this.StairCutAngle);
            info.AddValue("stairWalkinglineVisibleLineProps", this.StairWalkinglineVisibleLineProps);
            info.AddValue("stairArrowWidth", this.StairArrowWidth);
            info.AddValue("stairArrowLength", this.StairArrowLength);
            info.AddValue("stairArrowFillProps", this.StairArrowFillProps);
            info.AddValue("stairCircleRadius", this.StairCircleRadius);
        }

        /// <summary>
        /// Updates view object. Refreshes AEC objects.
        /// </summary>
        /// <param name="sender"> is the <see cref="ViewAECProperties"/> instance.  </param>
        /// <param name="e"> UpdateEventArgs contains the target object. </param>
        private static void UpdateViewObject(object sender, CyUpdateDialogEventArgs e)
        {
            // Resolves the view from a BView target or, failing that, from an IViewFoilProvider's
            // view foil; any other target, or a null foil, ends the handler without doing
            // anything.
            BView baseView = e.Target as BView;
            if (baseView == null)
            {
                IViewFoilProvider viewFoilProvider = e.Target as IViewFoilProvider;
                if (viewFoilProvider == null)
                {
                    return;
                }

                baseView = viewFoilProvider.GetViewFoil();
                if (baseView == null)
                {
                    return;
                }
            }

            // Without the full View, ViewMap and ViewMan chain the handler returns before touching
            // the document.
            if (baseView.View == null
                || baseView.View.ViewMap == null
                || baseView.View.ViewMap.ViewMan == null)
            {
                return;
            }

            // Disables every view manager for the batch and records whether they were enabled. The
            // finally block re-enables them only in that case, so view managers that were already
            // disabled stay disabled, even if an insert throws.
            bool viewManWasEnabled = baseView.Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
            try
            {
                // Walks every top-level object of the document group and keeps only selectable
                // BFoil instances; objects in other foils are left alone.
                foreach (IBaseObject foilObj in baseView.Document.DocumentGroup.BaseObjectList)
                {
                    BFoil foil = foilObj as BFoil;
                    if (foil == null || !foil.IsSelectable)
                    {
                        continue;
                    }

                    foreach (IBaseObject bobj in foil.BaseObjectList)
                    {
                        // Hard cast: each object in a foil must be a BaseObject, otherwise an
                        // InvalidCastException leaves the loops and only the finally block runs.
                        BaseObject obj = (BaseObject)bobj;

                        // refresh stairs
                        Elements.BaseStair stair = obj as Elements.BaseStair;
                        if (stair != null)
                        {
                            // The stair is removed from the view managers and inserted again,
                            // which is the refresh this handler performs; roofs are handled the
                            // same way below, and any other object type is skipped.
                            baseView.Document.ViewManRemove(stair, false);
                            baseView.Document.ViewManInsert(stair, false);
                        }

                        // refresh roofs
                        Elements.BaseRoof roof = obj as Elements.BaseRoof;
                        if (roof != null)
                        {
                            baseView.Document.ViewManRemove(roof, false);
                            baseView.Document.ViewManInsert(roof, false);
                        }
                    }
                }
            }
            finally
            {
                // EnableAllViewMans is called only when DisableAllViewMans reported the managers
                // as enabled.
                if (viewManWasEnabled)
                {
                    baseView.Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Sets the data values to the target.
        /// </summary>
        /// <param name="target"> the target object sets with this object data values if not null. </param>
        private void InitSetData(ViewAECProperties target)
        {
            // Copies every field of this instance into target. Plain values are assigned. A line
            // or fill object is created from this instance's object when the target's is null, as
            // in the copy constructor; otherwise it is updated through CopyValuesFrom, which keeps
            // the target's existing object so that references to it see the new values.
            target.roofUseReplacementDraw = this.roofUseReplacementDraw;

            if (target.roofSurfaceLineProps == null)
            {
                // This instance's own object is the source for the new one, so the two end up as
                // separate objects with equal values.
                target.roofSurfaceLineProps = new LineProperties(this.roofSurfaceLineProps);
            }
            else
            {
                target.roofSurfaceLineProps.CopyValuesFrom(this.roofSurfaceLineProps);
            }

            if (target.roofSurfaceFillProps == null)
            {
                target.roofSurfaceFillProps = new HatchFillProperties(this.roofSurfaceFillProps);
            }
            else
            {
                target.roofSurfaceFillProps.CopyValuesFrom(this.roofSurfaceFillProps);
            }

            target.withLinesInRoofPitch = this.withLinesInRoofPitch;

            if (target.roofPitchLineProps == null)
            {
                target.roofPitchLineProps = new LineProperties(this.roofPitchLineProps);
            }
            else
            {
                target.roofPitchLineProps.CopyValuesFrom(this.roofPitchLineProps);
            }

            target.roofPitchLineDistance = this.roofPitchLineDistance;
            target.roofsCutDraw = this.roofsCutDraw;
            target.roofsCutHeight = this.roofsCutHeight;
            target.roofEdgesAboutCutDraw = this.roofEdgesAboutCutDraw;

            if (target.roofEdgesAboutCutLineProps == null)
            {
                target.roofEdgesAboutCutLineProps = new LineProperties(this.roofEdgesAboutCutLineProps);
            }
            else
            {
                target.roofEdgesAboutCutLineProps.CopyValuesFrom(this.roofEdgesAboutCutLineProps);
            }

            target.wallsUnderRoofDraw = this.wallsUnderRoofDraw;

            if (target.wallsUnderRoofLineProps == null)
            {
                target.wallsUnderRoofLineProps = new LineProperties(this.wallsUnderRoofLineProps);
            }
            else
            {
                target.wallsUnderRoofLineProps.CopyValuesFrom(this.wallsUnderRoofLineProps);
            }

            if (target.wallsUnderRoofFillProps == null)
            {
                target.wallsUnderRoofFillProps = new HatchFillProperties(this.wallsUnderRoofFillProps);
            }
            else
            {
                target.wallsUnderRoofFillProps.CopyValuesFrom(this.wallsUnderRoofFillProps);
            }

            target.roofIsobaricDraw = this.roofIsobaricDraw;
            target.roofIsobaricHeight1 = this.roofIsobaricHeight1;
            target.roofIsobaricHeight2 = this.roofIsobaricHeight2;

            if (target.roofIsobaricLineProps1 == null)
            {
                target.roofIsobaricLineProps1 = new LineProperties(this.roofIsobaricLineProps1);
            }
            else
            {
                target.roofIsobaricLineProps1.CopyValuesFrom(this.roofIsobaricLineProps1);
            }

            if (target.roofIsobaricLineProps2 == null)
            {
                target.roofIsobaricLineProps2 = new LineProperties(this.roofIsobaricLineProps2);
            }
            else
            {
                target.roofIsobaricLineProps2.CopyValuesFrom(this.roofIsobaricLineProps2);
            }

            target.stairUseReplacementDraw = this.stairUseReplacementDraw;

            if (target.stairVisibleEdgesLineProps == null)
            {
                target.stairVisibleEdgesLineProps = new LineProperties(this.stairVisibleEdgesLineProps);
            }
            else
            {
                target.stairVisibleEdgesLineProps.CopyValuesFrom(this.stairVisibleEdgesLineProps);
            }

            if (target.stairInvisibleEdgesLineProps == null)
            {
                target.stairInvisibleEdgesLineProps = new LineProperties(this.stairInvisibleEdgesLineProps);
            }
            else
            {
                target.stairInvisibleEdgesLineProps.CopyValuesFrom(this.stairInvisibleEdgesLineProps);
            }

            target.stairCutDistance = this.stairCutDistance;
            target.stairCutHeight = this.stairCutHeight;
            target.stairCutAngle = this.stairCutAngle;

            if (target.stairWalkinglineVisibleLineProps == null)
            {
                target.stairWalkinglineVisibleLineProps = new LineProperties(this.stairWalkinglineVisibleLineProps);
            }
            else
            {
                target.stairWalkinglineVisibleLineProps.CopyValuesFrom(this.stairWalkinglineVisibleLineProps);
            }

            target.stairArrowWidth = this.stairArrowWidth;
            target.stairArrowLength = this.stairArrowLength;

            if (target.stairArrowFillProps == null)
            {
                target.stairArrowFillProps = new HatchFillProperties(this.stairArrowFillProps);
            }
            else
            {
                target.stairArrowFillProps.CopyValuesFrom(this.stairArrowFillProps);
            }

            // Only the fields declared in this class are copied here.
            target.stairCircleRadius = this.stairCircleRadius;
        }

        /// <summary>
        /// Initializes data based on default values.
        /// </summary>
        private void InitDefaultData()
        {
            // Runs the four groups in order; the deserialization constructor calls the later
            // groups alone for data versions that lack them.
            this.InitDefaultData1();
            this.InitDefaultData2();
            this.InitDefaultData3();
            this.InitDefaultData4();
        }

        /// <summary>
        /// Initializes data based on default values.
        /// </summary>
        private void InitDefaultData1()
        {
            // Each setting gets a new object; if a step throws, the error is logged and the
            // remaining assignments of this group are skipped.
            try
            {
                this.roofSurfaceLineProps = new LineProperties();
                this.roofSurfaceLineProps.Width = 0.18f;
                this.roofSurfaceLineProps.LineColor = Color.Black;
                this.roofSurfaceLineProps.LineStyle = LineStyle.Solid;
                this.roofSurfaceLineProps.PenStyle = PenStyle.ByLayer;

                // The roof surface fill uses WhiteSmoke and the walls fill uses Gray, each in both
                // colors and with FillStyle.WHHS.
                this.roofSurfaceFillProps = new HatchFillProperties();
                this.roofSurfaceFillProps.FillStyle = FillStyle.WHHS;
                this.roofSurfaceFillProps.BackColor = Color.WhiteSmoke;
                this.roofSurfaceFillProps.FillColor = Color.WhiteSmoke;

                this.withLinesInRoofPitch = false;

                this.roofPitchLineProps = new LineProperties();
                this.roofPitchLineProps.Width = 0.13f;
                this.roofPitchLineProps.LineColor = Color.Black;
                this.roofPitchLineProps.LineStyle = LineStyle.Solid;
                this.roofPitchLineProps.PenStyle = PenStyle.ByLayer;

                // Numeric defaults: pitch distance 0.2, roof cut height 1.5, isobaric heights 1.0
                // and 2.0; every draw flag of this group starts false.
                this.roofPitchLineDistance = 0.2;

                this.roofsCutDraw = false;

                this.roofsCutHeight = 1.5;

                this.roofEdgesAboutCutDraw = false;

                this.roofEdgesAboutCutLineProps = new LineProperties();
                this.roofEdgesAboutCutLineProps.Width = 0.18f;
                this.roofEdgesAboutCutLineProps.LineColor = Color.Black;
                this.roofEdgesAboutCutLineProps.LineStyle = LineStyle.Solid;
                this.roofEdgesAboutCutLineProps.PenStyle = PenStyle.ByBlock;

                this.wallsUnderRoofDraw = false;

                this.wallsUnderRoofLineProps = new LineProperties();
                this.wallsUnderRoofLineProps.Width = 0.18f;
                this.wallsUnderRoofLineProps.LineColor = Color.Black;
                this.wallsUnderRoofLineProps.LineStyle = LineStyle.Solid;
                this.wallsUnderRoofLineProps.PenStyle = PenStyle.ByBlock;
                this.wallsUnderRoofFillProps = new HatchFillProperties();
                this.wallsUnderRoofFillProps.BackColor = Color.Gray;
                this.wallsUnderRoofFillProps.FillColor = Color.Gray;
                this.wallsUnderRoofFillProps.FillStyle = FillStyle.WHHS;

                this.roofIsobaricDraw = false;

                this.roofIsobaricHeight1 = 1.0;

                this.roofIsobaricHeight2 = 2.0;

                this.roofIsobaricLineProps1 = new LineProperties();
                this.roofIsobaricLineProps1.Width = 0.25f;
                this.roofIsobaricLineProps1.LineColor = Color.Black;
                this.roofIsobaricLineProps1.LineStyle = LineStyle.Solid;
                this.roofIsobaricLineProps1.PenStyle = PenStyle.ByBlock;

                this.roofIsobaricLineProps2 = new LineProperties();
                this.roofIsobaricLineProps2.Width = 0.25f;
                this.roofIsobaricLineProps2.LineColor = Color.Black;
                this.roofIsobaricLineProps2.LineStyle = LineStyle.Solid;
                this.roofIsobaricLineProps2.PenStyle = PenStyle.ByBlock;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
            }
        }

        /// <summary>
        /// Initializes data based on default values.
        /// </summary>
        private void InitDefaultData2()
        {
            try
            {
                // The visible edges and the walking line use PenStyle.ByLayer and the invisible
                // edges ByBlock; all three are black, solid and 0.18 wide.
                this.stairVisibleEdgesLineProps = new LineProperties();
                this.stairVisibleEdgesLineProps.Width = 0.18f;
                this.stairVisibleEdgesLineProps.LineColor = Color.Black;
                this.stairVisibleEdgesLineProps.LineStyle = LineStyle.Solid;
                this.stairVisibleEdgesLineProps.PenStyle = PenStyle.ByLayer;

                this.stairInvisibleEdgesLineProps = new LineProperties();
                this.stairInvisibleEdgesLineProps.Width = 0.18f;
                this.stairInvisibleEdgesLineProps.LineColor = Color.Black;
                this.stairInvisibleEdgesLineProps.LineStyle = LineStyle.Solid;
                this.stairInvisibleEdgesLineProps.PenStyle = PenStyle.ByBlock;

                // Cut distance 0.1, cut height 1.5, and the angle as Util.DegreesToRadians(15.0);
                // the arrow is then 0.24 wide and 0.12 long.
                this.stairCutDistance = defaultStairCutDistance;
                this.stairCutHeight = defaultStairCutHeight;
                this.stairCutAngle = Util.DegreesToRadians(defaultStairCutAngle);

                this.stairWalkinglineVisibleLineProps = new LineProperties();
                this.stairWalkinglineVisibleLineProps.Width = 0.18f;
                this.stairWalkinglineVisibleLineProps.LineColor = Color.Black;
                this.stairWalkinglineVisibleLineProps.LineStyle = LineStyle.Solid;
                this.stairWalkinglineVisibleLineProps.PenStyle = PenStyle.ByLayer;

                this.stairArrowWidth = maxStairArrowWidth;
                this.stairArrowLength = maxStairArrowLength;

                // The arrow fill is solid white in both colors, unlike the hatched roof fills.
                this.stairArrowFillProps = new HatchFillProperties();
                this.stairArrowFillProps.FillStyle = FillStyle.Solid;
                this.stairArrowFillProps.FillColor = Color.White;
                this.stairArrowFillProps.BackColor = Color.White;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
            }
        }

        /// <summary>
        /// Initializes data based on default values.
        /// </summary>
        private void InitDefaultData3()
        {
            // Kept separate so the deserialization constructor can default the radius alone when
            // DataVersion is 2 or less.
            this.stairCircleRadius = maxStairCircleRadius;
        }

        /// <summary>
        /// Initializes data based on default values.
        /// </summary>
        private void InitDefaultData4()
        {
            // Both flags default to true, the same value ReadDefaults passes for these keys; kept
            // separate so data below version 4 gets only these two defaulted.
            this.roofUseReplacementDraw = true;
            this.stairUseReplacementDraw = true;
        }

        #endregion ViewAECProperties Methods
    }
}
