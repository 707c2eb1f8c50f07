/*
 * Describes a standing seam sheet profile as a TrapezProfileData variant that uses a single
 * segment. The parameterless constructor replaces the trapezoid defaults with a narrow top ledge,
 * no slope, a segment width of 1.0 and one segment. Serialization and copying are left to the base
 * class, and Clone returns this derived type so that copies keep the standing seam outline.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using System;

    [Serializable]
    public class StandingSeamData : TrapezProfileData, ISheetProfileData
    {
        public StandingSeamData()
        {
            this.LedgeWidthTop = 0.01;
            this.LedgeWidthSlope = 0.0;
            this.SegmentWidth = 1.0;
            this.CntSegments = 1;
        }

        public StandingSeamData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
        }

        public StandingSeamData(StandingSeamData standingSeamData) : base(standingSeamData)
        {
        }

        public override object Clone()
        {
            return new StandingSeamData(this);
        }

        /// <summary>
        /// Builds one panel with a seam folded at each side, after forcing CntSegments to 1 so that
        /// ElementWidth then equals SegmentWidth. With SegmentWidth 1.0 and LedgeHeight 0.12, the
        /// height is 0.12, the right fold spans x 0.988 to 1.0, and the outline covers x -0.007 to
        /// 1.0 before it is moved.
        /// </summary>
        public override Poly2 CreateCrossSectionPoly()
        {
            this.CntSegments = 1;
            try
            {
                Poly2 poly = new Poly2();
                double num = 0.002;
                double num2 = 0.01;
                // The height is at least two thicknesses, that is 0.004.
                double num3 = Math.Max((double) (2.0 * num), this.LedgeHeight);
                double num4 = this.SegmentWidth - 0.01;
                // SegmentWidth must be at least about 0.011, or the throw sends control to the
                // rectangle in the catch block.
                if (num4 < 0.001)
                {
                    throw new Exception("segmentWidth is to short");
                }
                foreach (Vector2 vector in new System.Collections.Generic.List<Vector2>(new Vector2[] { 
                    new Vector2(-num2 / 2.0, num3 - num), 
                    new Vector2(-num2 / 2.0, num), 
                    new Vector2(num4 - num, num), 
                    new Vector2(num4 - num, num3), 
                    new Vector2(num4 + num2, num3), 
                    new Vector2(num4 + num2, num), 
                    new Vector2((num4 + num2) - num, num), 
                    new Vector2((num4 + num2) - num, num3 - num), 
                    new Vector2(num4 + num, num3 - num), 
                    new Vector2(num4 + num, 0.0), 
                    new Vector2(-num - (num2 / 2.0), 0.0), 
                    new Vector2(-num - (num2 / 2.0), num3 - num)
                 }))
                {
                    poly.Points.Add(vector);
                }
                if (!poly.IsValid)
                {
                    throw new Exception("wrong cross section polygon");
                }
                double num5 = this.SegmentWidth;
                // The shift uses half of SegmentWidth and half the height, not the outline's own
                // extent.
                poly.Translate((double) (0.5 * -num5), (double) (0.5 * -num3));
                poly.Closed = true;
                return poly;
            }
            catch
            {
                // Fallback for any failure: a SegmentWidth by LedgeHeight rectangle, each side at
                // least 0.001, centred on the origin.
                Poly2 poly2 = new Poly2();
                double num6 = Math.Max(0.001, this.LedgeHeight);
                double num7 = Math.Max(0.001, this.SegmentWidth);
                poly2.AddPoint(new Vector2(0.0, 0.0));
                poly2.AddPoint(new Vector2(num7, 0.0));
                poly2.AddPoint(new Vector2(num7, num6));
                poly2.AddPoint(new Vector2(0.0, num6));
                poly2.Translate((double) (0.5 * -num7), (double) (0.5 * -num6));
                poly2.Closed = true;
                return poly2;
            }
        }
    }
}
