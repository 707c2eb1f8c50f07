/*
 * Defines a standing-seam roof element on SheetBaseElement that reuses the base drawing and
 * cloning. It adds two collection steps used for roof cladding: gathering the upward-facing faces
 * of its solids, and deriving ledge construction lines from the edges of its cross section that
 * lie at half the cross-section height.
 */
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using System;


using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof.Cladding;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Dialogs;



using Torvolio.PrilaZo.Configuration;
using System.Runtime.Serialization;
using System.Windows.Forms;



namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable]
    public class StandingSeamElement : SheetBaseElement, ICloneable
    {
        #region Constructor
        public StandingSeamElement(Document doc, BaseNcBeamProperties properties) : base(doc, properties)
        {
        }

        public StandingSeamElement(Document doc, Matrix34 globalMatrix, double axisLen, StandingSeamProperties properties, Poly2 polyCrossSection) :
            base(doc, globalMatrix, axisLen, properties, polyCrossSection)
        {
        }

        public StandingSeamElement(StandingSeamElement src) : base(src)
        {
        }
        #endregion

        #region Serialization
        public StandingSeamElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
        #endregion

        #region Public functions
        /// <summary>
        /// Rebuilds topFaces from all solids and keeps faces whose plane normal has z above 1e-5.
        /// An exception ends the scan silently, and the faces found so far are kept.
        /// </summary>
        internal override void CollectTopFaces()
        {
            try
            {
                if (this.topFaces == null) this.topFaces = new Poly3ExList();
                else this.topFaces.Clear();

                foreach (var solid in this.solids)
                {
                    foreach (var poly in solid.FacesPolys())
                    {
                        var plane = poly.GetPolygonPlane();

                        if (plane != null && plane.Normal.z > 1.0E-5)
                        {
                            topFaces.Add(poly);
                        }
                    }
                }
            }
            catch { }
        }

        internal override void CollectLines(Line3List ledgeConstructionLines)
        {
            // Without StandingSeamProperties, or without a spline as the first bough solid, no
            // lines are added.
            StandingSeamProperties props = this.NcBeamProperties as StandingSeamProperties;
            if (props == null) return;

            SolidPolyAlongSpline spline = props.Bough.Solids[0] as SolidPolyAlongSpline;
            if (spline == null) return;

            // The ledge sits at half the cross-section height. Example: a height of 0.04 gives
            // 0.02.
            double ledgeHeight = this.CrossSectionHeight / 2;

            Vector3List points = new Vector3List();
            Poly3 poly = spline.CreatePolyYZ(0);

            for (int i = 0; i < poly.Points.Count; i++)
            {
                int j = (i + 1) % poly.Points.Count;
                
                // Both ends of the edge must lie at ledge height, so only level edges at that
                // height give a midpoint. The modulo joins the last point to the first.
                if (Math.Abs(poly.Points[i].z - ledgeHeight) < 1.0E-5 
                 && Math.Abs(poly.Points[j].z - ledgeHeight) < 1.0E-5)
                {
                    points.Add((poly.Points[i] + poly.Points[j]) * 0.5);
                }
            }

            Matrix34 src = null;
            Vector3 size = null;
            // If GetBoxParameter fails, no lines are added.
            if (this.GetBoxParameter(out src, out size))
            {
                // Each midpoint runs the full box length along local x and is mapped to global
                // coordinates by the box matrix.
                Vector3 localDir = new Vector3(size.x, 0, 0);

                foreach (var p in points)
                {
                    Vector3 a = src.MultPoint(p);
                    Vector3 b = src.MultPoint(p + localDir);

                    ledgeConstructionLines.Add(new Line3(a, b));
                }
            }
        }
        #endregion
    }
}
