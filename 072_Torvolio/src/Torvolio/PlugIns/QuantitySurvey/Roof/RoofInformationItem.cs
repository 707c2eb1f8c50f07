using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.PlugIns.QuantitySurvey;
using Torvolio.PlugIns.QuantitySurvey.Roof;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.PlugIns.QuantitySurvey.Roof
{
    /// <summary>
    ///     RoofInformation class. Holds all the information of QuantitySurvey the current roof.
    /// </summary>
    public class RoofInformationItem
    {
        /// <summary>
        /// ctor with AECRoofElement (BaseRoof or DormerShape).
        /// get area and bitmap.
        /// </summary>
        /// <param name="element"></param>
        public RoofInformationItem(AECRoofElement element)
        {
            // Any other element type returns at once, so the lengths and area stay 0 and
            // RoofBitmap stays null; callers must allow for a null bitmap.
            if (!(element is BaseRoof || element is BaseDormerShape)) return;

            // Area comes from the element's own area result. The lengths and the picture below are
            // worked out separately and do not use it.
            var res = element.GetAreaResult();
            RoofArea = res.Area;
            LengthTraufe = GetLength(element, RoofLengthType.Traufe);
            LengthFirst = GetLength(element, RoofLengthType.First);
            LengthOrtgang = GetLength(element, RoofLengthType.Ortgang);
            LengthGrat = GetLength(element, RoofLengthType.Grat);
            LengthKehle = GetLength(element, RoofLengthType.Kehle);
            RoofBitmap = CreateRoofSurfaceBitamp(element);
        }

        /// <summary>
        /// gets traufe length.
        /// </summary>
        public double LengthTraufe { get; private set; }

        /// <summary>
        /// gets first length.
        /// </summary>
        public double LengthFirst { get; private set; }

        /// <summary>
        /// gets ortgang length.
        /// </summary>
        public double LengthOrtgang { get; private set; }

        /// <summary>
        /// gets grat length.
        /// </summary>
        public double LengthGrat { get; private set; }

        /// <summary>
        /// gets kehle length.
        /// </summary>
        public double LengthKehle { get; private set; }

        /// <summary>
        /// gets the area of the roof.
        /// </summary>
        public double RoofArea { get; set; }

        /// <summary>
        /// gets the bitmap of the roof.
        /// always 480x480 nothing special.
        /// </summary>
        public Bitmap RoofBitmap { get; set; }

        /// <summary>
        /// gets the required length.
        /// </summary>
        /// <param name="e">aec roof element.</param>
        /// <param name="type">lenght type (like first , traufe, etc.).</param>
        /// <returns>double length.</returns>
        private static double GetLength(AECRoofElement e, RoofLengthType type)
        {
            // Stays 0 when the element is not an ILengthProvider or has no result for this length
            // type, so a missing edge kind reads as length 0.
            double len = 0.0;
            var lengthProvider = e as ILengthProvider;
            if (lengthProvider != null)
            {
                var result = lengthProvider.GetLengthResult(type);

                if (result == null)
                {
                    return len;
                }

                 // All polygons of one length type are summed. For example, two eave lines of 8.0
                 // and 6.5 give 14.5. Cast throws if a polygon is not a Poly3.
                 len += result.Polygons.Cast<Poly3>().Sum(x => x.Length);
            }

            return len;
        }

        /// <summary>
        /// Creates the surface.
        /// </summary>
        /// <param name="e">The aec roof element.</param>
        /// <returns></returns>
        private static Bitmap CreateRoofSurfaceBitamp(AECRoofElement e)
        {
            // create the bitmap and approptirate forms.
            var viewForm = new FrontViewForm();
            // The front view object is built without a document; only its display list is set.
            var frontViewObject = new DefaultFrontViewObject((Document)null);
            frontViewObject.DisplayList = GetDisplayList(e);

            // The bitmap and the form share the 480x480 size. Changing one without the other crops
            // or pads the picture.
            var bitmap = new Bitmap(480, 480);
            viewForm.Size = new Size(480, 480);
            viewForm.Insert(new BaseList<IFrontViewRepresentable> {frontViewObject}, true);
            // Renders off screen. The form is never shown.
            viewForm.DrawToBitmap(bitmap, viewForm.ClientRectangle);
            viewForm.Dispose();

            return bitmap;
        }

        /// <summary>
        /// gets the display list. 
        /// </summary>
        /// <param name="e">The aec roof element.</param>
        /// <returns>display list for the surface (FrontViewDisplayItem).</returns>
        private static List<FrontViewDisplayItem> GetDisplayList(AECRoofElement e)
        {
            var pc = new Poly3ExList();

            foreach (var p3 in e.GetRoofPolygons(e.RoofCladdingBottom))
            {
                // The cast throws if GetRoofPolygons yields anything other than a CyRoofSurface.
                var cyRoofSurface = (CyRoofSurface)p3;
                // Surfaces that have Rungs are left out of the picture entirely.
                if (cyRoofSurface.Rungs == null)
                {
                    var pex = new Poly3Ex(new Poly3(cyRoofSurface));

                    if (cyRoofSurface.Holes != null)
                    {
                        foreach (var item in cyRoofSurface.Holes)
                        {
                            var poly3HoleData = (CyRoofSurface)item;
                            pex.AddHole(new Poly3(poly3HoleData));
                        }
                    }

                    // Windows are taken from the surface's crease. A surface with no crease or no
                    // windows gets only its own holes.
                    var crease = cyRoofSurface.Crease?.CreaseDataReference as RoofCrease;

                    if (crease != null && crease.RoofWindowList != null && crease.RoofWindowList.Count > 0)
                    {
                        Plane pl = cyRoofSurface.GetPolygonPlane();

                        foreach (var baseOpening in crease.RoofWindowList)
                        {
                            var win = (BaseRoofWindow)baseOpening;
                            Poly3 opPol = win.GetTopViewPoly();
                            // The window outline is moved into place before heights are set, so
                            // the Z values below are taken at its final XY position.
                            opPol.Transform(win.Transformation.Matrix);

                            // We must calculate the appropriate height for the points (Z Coordinate) of the polygon:
                            foreach (Vector3 p in opPol.Points)
                                p.z = pl.GetZHeightAt(p.x, p.y);
                            // Each roof window is cut out of the surface like a hole.
                            pex.AddHole(opPol);
                        }
                    }
                    // Added only after all holes and windows, so the contour list is complete when
                    // the display items are built.
                    pc.Add(pex);
                }
            }

            var items = new List<FrontViewDisplayItem>();
            for (int i = 0; i < pc.Count; i++)
            {
                for (int j = 0; j < pc[i].Contours.Count; j++)
                {
                    V2DPolygon p;
                    // Contour 0 is the outer outline and gets the report fill colour. Later
                    // contours are holes drawn in white. They must come after contour 0 so they
                    // paint over its fill.
                    if (j == 0)
                    {
                        p = new V2DPolygon(new Poly2(pc[i].Contours[j], Util.AxisType.XY),
                            new HatchFillProperties(FillStyle.SolidFill, QuantitySurvey.PrintSelection.FillColor),
                            new LineProperties(), V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.IsSelectable);
                    }
                    else
                    {
                        p = new V2DPolygon(new Poly2(pc[i].Contours[j], Util.AxisType.XY),
                            new HatchFillProperties(FillStyle.SolidFill, Color.White),
                            new LineProperties(), V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.IsSelectable);
                    }

                    // Every contour, outline and hole alike, becomes its own display item in
                    // contour order.
                    var item = new FrontViewDisplayItem(p, false);
                    items.Add(item);
                }
            }

            return items;
        }
    }
}
