/*
 * Tests surfaces built from closed 3D outlines, each run in the program window on a new document.
 * A helper makes a standing rectangular panel. One test checks that a surface measures its width
 * and height in the panel's own plane. The other checks that a surface listing another object's
 * guid moves when the document moves that object.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SurfaceEditor.Tests
{
    public class SurfaceEditorTests
    {
        /// <summary>
        /// Builds one closed vertical rectangle: its base runs from the origin along the direction
        /// angle in the XY plane for width, then rises by height. With width 3 and angle pi/6, the
        /// second point is (2.598, 1.5, 0).
        /// </summary>
        static Poly3ExList Panel(double width, double height, double angle)
        {
            double c = Math.Cos(angle), s = Math.Sin(angle);
            var poly = new Poly3();
            poly.Points.Add(new Vector3(0, 0, 0));
            poly.Points.Add(new Vector3(width * c, width * s, 0));
            poly.Points.Add(new Vector3(width * c, width * s, height));
            poly.Points.Add(new Vector3(0, 0, height));
            poly.Closed = true;
            return new Poly3ExList { new Poly3Ex(poly) };
        }

        /// <summary>A surface made from a standing 3 x 2 panel turned by 30 degrees takes the panel's size in its own
        /// plane as its width and height.</summary>
        [Fact]
        public void SurfaceTakesThePanelsSizeInItsPlane()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Poly3ExList contours = Panel(3, 2, Math.PI / 6);

                // The plane comes from the panel's own outline, so the expected width is the full
                // 3 along the slanted base, not its x extent of 2.598.
                var surface = new BaseSurface(Application.ActiveDocument, contours, new SurfaceProperties(), new List<Guid>(), new Plane(contours[0].Contours[0]));

                var props = (SurfaceProperties)surface.Props;
                Assert.Equal(3.0, props.Width, 6);
                Assert.Equal(2.0, props.Height, 6);
            });
        }

        /// <summary>A surface standing on another object of a plan view's foil follows it when the document moves the
        /// object.</summary>
        [Fact]
        public void SurfaceFollowsTheObjectItStandsOn()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                Document doc = Application.ActiveDocument;
                BFoil foil = Application.ActiveFoil;
                Poly3ExList baseContours = Panel(4, 3, 0);
                var parent = new BaseSurface(doc, baseContours, new SurfaceProperties(), new List<Guid>(), new Plane(baseContours[0].Contours[0]));
                // The parent goes into the foil first, so the guid given to the surface below
                // names an object already in the document.
                doc.Insert(parent, foil, Document.UndoMode.None);
                Poly3ExList contours = Panel(3, 2, 0);
                var surface = new BaseSurface(doc, contours, new SurfaceProperties(), new List<Guid> { parent.ObjectGuid }, new Plane(contours[0].Contours[0]));
                doc.Insert(surface, foil, Document.UndoMode.None);

                // Panel starts every outline at the origin, so a surface that follows this 1 m
                // shift along x has its first point at x = 1.
                doc.MoveObject(parent, new Vector3(1, 0, 0), false);

                Assert.Equal(1.0, surface.Contours[0].Contours[0].Points[0].x, 6);
            });
        }
    }
}
