/*
 * Holds the parameters of a trapezoidal sheet profile, plus its line style and a name, and turns
 * them into a closed 2D cross-section outline. CreateCrossSectionPoly repeats one rib CntSegments
 * times across a width of CntSegments times SegmentWidth. It falls back to a plain rectangle when
 * the parameters give no valid shape. The data is saved and restored through ISerializable under
 * fixed key names and is copied field by field for Clone. StandingSeamData derives from this class
 * and replaces the outline.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using System;
    using System.Drawing;
    using System.Runtime.Serialization;

    [Serializable]
    public class TrapezProfileData : ISerializable, ISheetProfileData
    {
        private string _Name = "";
        private eTrapezProfileTyp _Type;
        private bool _Create = false;
        private LineProperties _LineProps = new LineProperties();
        /// <summary>
        /// Default profile: ribs 0.12 high with a 0.04 top and 0.06 slopes, each segment 0.2 wide,
        /// and four segments, so ElementWidth is 0.8.
        /// </summary>
        private double _LedgeHeight = 0.12;
        private double _LedgeWidthTop = 0.04;
        private double _LedgeWidthSlope = 0.06;
        private double _SegmentWidth = 0.2;
        private int _CntSegments = 4;

        public TrapezProfileData()
        {
            this.SetDefaultProfileProps();
        }

        public TrapezProfileData(TrapezProfileData source)
        {
            this.CopyValues(source);
        }

        /// <summary>
        /// Restores the fields from the keys that GetObjectData writes, so the key strings in both
        /// methods must stay in step. If a key is missing, reading stops there, and that field and
        /// every later field in the first block keep their initial values. A missing LineProps
        /// keeps the new LineProperties object and gets the default style.
        /// </summary>
        protected TrapezProfileData(SerializationInfo info, StreamingContext context)
        {
            try
            {
                this._CntSegments = (int) info.GetValue("PurlinDistance", typeof(int));
                this._Create = (bool) info.GetValue("CircaPurlinDistance", typeof(bool));
                this._LedgeHeight = (double) info.GetValue("RoofDistance", typeof(double));
                this._LedgeWidthSlope = (double) info.GetValue("RidgePurlinDistance", typeof(double));
                this._LedgeWidthTop = (double) info.GetValue("FirstPurlinDistance", typeof(double));
                this._Name = (string) info.GetValue("PurlinWidth", typeof(string));
                this._SegmentWidth = (double) info.GetValue("PurlinHeight", typeof(double));
                // The type is read back as an int and cast to the enum.
                this._Type = (eTrapezProfileTyp) info.GetValue("TypVarValue", typeof(int));
            }
            catch
            {
            }
            try
            {
                this._LineProps = (LineProperties) info.GetValue("LineProps", typeof(LineProperties));
            }
            catch
            {
                this.SetDefaultProfileProps();
            }
        }

        /// <summary>
        /// Resets only the line style, to blue, HDASHED and DASH_LARGE; the geometry defaults come
        /// from the field initializers.
        /// </summary>
        private void SetDefaultProfileProps()
        {
            this._LineProps.LineColor = Color.Blue;
            this._LineProps.LineStyle = LineStyle.HDASHED;
            this._LineProps.PenStyle = Torvolio.CyGUI.Drawing.PenStyle.DASH_LARGE;
        }

        /// <summary>
        /// Copies every field. The line settings are copied into this instance's own LineProperties
        /// object, so the copy never shares the source's reference.
        /// </summary>
        public void CopyValues(TrapezProfileData source)
        {
            this._CntSegments = source._CntSegments;
            this._Create = source._Create;
            this._LedgeHeight = source._LedgeHeight;
            this._LedgeWidthSlope = source._LedgeWidthSlope;
            this._LedgeWidthTop = source._LedgeWidthTop;
            this._Name = source._Name;
            this._SegmentWidth = source._SegmentWidth;
            this._Type = source._Type;
            this._LineProps.CopyValuesFrom(source._LineProps);
        }

        /// <summary>
        /// Finds the bottom-edge corners where consecutive offset lines meet, for
        /// CreateCrossSectionPoly.
        /// </summary>
        protected Vector2 Inter2Lines(Line2 l1, Line2 l2)
        {
            return l1.Intersection(l2).Intersection2;
        }

        /// <summary>
        /// Builds a closed outline of CntSegments identical ribs. The top edge runs left to right
        /// along the profile midline at y = thickness, and the bottom edge returns along the same lines
        /// offset by that thickness.
        /// </summary>
        public virtual Poly2 CreateCrossSectionPoly()
        {
            // Any exception, including the two thrown on purpose below, sends control to the
            // rectangle fallback.
            try
            {
                Poly2 poly = new Poly2();
                double thickness = 0.002;
                double profileHeight = Math.Max(2.0 * thickness, this._LedgeHeight);
                // The flat width on each side of the rib. With the defaults it is 0.5 * (0.2 - 2 *
                // 0.06 - 0.04) = 0.02, while a SegmentWidth of 0.15 would give -0.005 and lead to
                // the fallback.
                double flatWidth = 0.5 * (((this._SegmentWidth - (2.0 * this._LedgeWidthSlope)) - this._LedgeWidthTop));
                if (flatWidth < 0.001)
                {
                    throw new Exception("segmentWidth is to short");
                }
                System.Collections.Generic.List<Vector2> pointList = new System.Collections.Generic.List<Vector2>();
                // One rib along y = thickness, which with the defaults runs through (0, 0.002),
                // (0.02, 0.002), (0.08, 0.12), (0.12, 0.12), (0.18, 0.002) and (0.2, 0.002).
                pointList.Add(new Vector2(0.0, thickness));
                pointList.Add(new Vector2(flatWidth, thickness));
                pointList.Add(new Vector2(flatWidth + this._LedgeWidthSlope, profileHeight));
                // A top width of 0.001 or less drops the top point, so the rib becomes a triangle
                // with five points instead of six.
                if (this._LedgeWidthTop > 0.001)
                {
                    pointList.Add(new Vector2((flatWidth + this._LedgeWidthSlope) + this._LedgeWidthTop, profileHeight));
                }
                pointList.Add(new Vector2(((flatWidth + (this._LedgeWidthSlope * 2.0)) + this._LedgeWidthTop), thickness));
                pointList.Add(new Vector2(this._SegmentWidth, thickness));

                System.Collections.Generic.List<Line2> midLines = new System.Collections.Generic.List<Line2>();
                for (int i = 1; i < pointList.Count; i++)
                {
                    midLines.Add(new Line2((Vector2) pointList[i - 1], (Vector2) pointList[i]));
                }

                // Each rib line is moved by the thickness, and the points where consecutive moved
                // lines meet become the inner bottom corners.
                System.Collections.Generic.List<Line2> offsetLines = new System.Collections.Generic.List<Line2>();
                foreach (Line2 line2 in midLines)
                {
                    offsetLines.Add(line2.CreateParallel(thickness));
                }
                // points2 has as many points as pointList. Its two ends are set at y = 0 by hand,
                // and the corners between them come from the intersections.
                System.Collections.Generic.List<Vector2> points2 = new System.Collections.Generic.List<Vector2>();
                points2.Add(new Vector2(0.0, 0.0));
                for (int i = 1; i < offsetLines.Count; i++)
                {
                    points2.Add(Inter2Lines((Line2) offsetLines[i - 1], (Line2) offsetLines[i]));
                }
                points2.Add(new Vector2(this._SegmentWidth, 0.0));
                // Top edge: the first point, then the inner points of every rib shifted by
                // xOffset. Each rib's end points are skipped because they lie on the same flat as
                // the neighbouring rib's, so the joins add no extra vertices.
                double xOffset = 0.0;
                poly.Points.Add(new Vector2(xOffset, ((Vector2) pointList[0]).y));
                for (int j = 0; j < this._CntSegments; j++)
                {
                    for (int i = 1; i < (pointList.Count - 1); i++)
                    {
                        poly.Points.Add(new Vector2(((Vector2) pointList[i]).x + xOffset, ((Vector2) pointList[i]).y));
                    }
                    xOffset += this._SegmentWidth;
                }
                poly.Points.Add(new Vector2(xOffset, ((Vector2) pointList[pointList.Count - 1]).y));
                poly.Points.Add(new Vector2(xOffset, ((Vector2) points2[points2.Count - 1]).y));
                // The bottom edge runs back from right to left over the same segments and lists
                // each rib's inner corners in reverse.
                for (int j = 0; j < this._CntSegments; j++)
                {
                    xOffset -= this._SegmentWidth;
                    for (int i = points2.Count - 2; i > 0; i--)
                    {
                        poly.Points.Add(new Vector2(((Vector2) points2[i]).x + xOffset, ((Vector2) points2[i]).y));
                    }
                }
                // With a top width the outline has 8 * CntSegments + 4 points, which is 36 for the
                // defaults; without one it has 6 * CntSegments + 4.
                poly.Points.Add(new Vector2(xOffset, ((Vector2) points2[0]).y));
                if (!poly.IsValid)
                {
                    throw new Exception("wrong cross section polygon");
                }
                // Centres on the full width and the height, so the defaults shift by (-0.4,
                // -0.06). The fallback rectangle below is only one segment wide.
                double totalWidth = this._CntSegments * this._SegmentWidth;
                poly.Translate(0.5 * -totalWidth, 0.5 * -profileHeight);
                poly.Closed = true;
                return poly;
            }
            catch
            {
                // Rectangle of SegmentWidth by LedgeHeight, each side at least 0.001, centred on
                // the origin.
                Poly2 poly = new Poly2();
                double height = Math.Max(0.001, this._LedgeHeight);
                double width = Math.Max(0.001, this._SegmentWidth);
                poly.AddPoint(new Vector2(0.0, 0.0));
                poly.AddPoint(new Vector2(width, 0.0));
                poly.AddPoint(new Vector2(width, height));
                poly.AddPoint(new Vector2(0.0, height));
                poly.Translate(0.5 * -width, 0.5 * -height);
                poly.Closed = true;
                return poly;
            }
        }

        /// <summary>
        /// The full width of all segments, for example 4 * 0.2 = 0.8 with the defaults.
        /// StandingSeamData sets CntSegments to 1 in its constructor and in its
        /// CreateCrossSectionPoly.
        /// </summary>
        public double ElementWidth =>
            this._CntSegments * this._SegmentWidth;

        /// <summary>
        /// Derived types override this so that the copy keeps their type.
        /// </summary>
        public virtual object Clone()
        {
            return new TrapezProfileData(this);
        }

        /// <summary>
        /// The key names differ from the property names but must match the ones read in the
        /// serialization constructor. The type is stored as its enum value.
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("PurlinDistance", this._CntSegments);
            info.AddValue("CircaPurlinDistance", this._Create);
            info.AddValue("RoofDistance", this._LedgeHeight);
            info.AddValue("RidgePurlinDistance", this._LedgeWidthSlope);
            info.AddValue("FirstPurlinDistance", this._LedgeWidthTop);
            info.AddValue("PurlinWidth", this._Name);
            info.AddValue("PurlinHeight", this._SegmentWidth);
            info.AddValue("TypVarValue", this._Type);
            info.AddValue("LineProps", this._LineProps);
        }

        /// <summary>
        /// Returns false only when ConfigCategory is null and true otherwise; no profile value is
        /// changed here.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            var configCategory = eventArgs.ConfigCategory;
            bool hasConfig = true;
            if (configCategory != null)
            {
                if (configCategory.FindCategory("BattensProperties") != null)
                {
                }
            }
            else
            {
                hasConfig = false;
            }
            return hasConfig;
        }

        /// <summary>
        /// Same rule as ReadDefaults: returns false only without a ConfigCategory, and nothing is
        /// written.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool flag = true;
            if (eventArgs.ConfigCategory == null)
            {
                flag = false;
            }
            return flag;
        }

        public double LedgeHeight
        {
            get => 
                this._LedgeHeight;
            set => 
                this._LedgeHeight = value;
        }

        public double LedgeWidthTop
        {
            get => 
                this._LedgeWidthTop;
            set => 
                this._LedgeWidthTop = value;
        }

        public double LedgeWidthSlope
        {
            get => 
                this._LedgeWidthSlope;
            set => 
                this._LedgeWidthSlope = value;
        }

        /// <summary>
        /// Used both as the rib width in CreateCrossSectionPoly and in ElementWidth. A value too
        /// small for the slopes and the top sends CreateCrossSectionPoly to its fallback.
        /// </summary>
        public double SegmentWidth
        {
            get => 
                this._SegmentWidth;
            set => 
                this._SegmentWidth = value;
        }

        public int CntSegments
        {
            get => 
                this._CntSegments;
            set => 
                this._CntSegments = value;
        }

        public eTrapezProfileTyp Type
        {
            get => 
                this._Type;
            set => 
                this._Type = value;
        }

        public string Name
        {
            get => 
                this._Name;
            set => 
                this._Name = value;
        }

        public bool Create
        {
            get => 
                this._Create;
            set => 
                this._Create = value;
        }

        /// <summary>
        /// The setter stores the caller's object itself, so that object is then shared. CopyValues
        /// copies the values instead.
        /// </summary>
        public LineProperties LineProps
        {
            get => 
                this._LineProps;
            set => 
                this._LineProps = value;
        }
    }
}
