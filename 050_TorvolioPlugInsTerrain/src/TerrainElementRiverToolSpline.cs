/*
 * Lets the user draw an open polyline and turns it into a smoothed water element in river style.
 * The constructor takes the stored water properties or a default set, forces the river style, and,
 * when no cursor is passed, creates a spline cursor drawn at the path width. OnPropertiesChanged
 * keeps that width in step after the dialog is confirmed. Finish, TransferPoint and OnKeyDown each
 * call CreateRiverFromPoly once a finishing result comes up. That method samples the drawn points
 * with a four-point interpolation, inserts the new element and clears the points for the next
 * drawing.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;

namespace Torvolio.Plugins.Terrain
{
    /// <exclude></exclude>
    public class TerrainElementRiverToolSpline : ToolPolygon
    {
        public TerrainElementRiverToolSpline(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, PolyType.NotClosed)
        {
            // Uses the first stored property set for water elements; when none exists, a new set
            // is filled from its defaults.
            _props = (TerrainElementWaterProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(TerrainElementWater), 0);
            if (_props == null)
            {
                _props = new TerrainElementWaterProperties(false);

                _props.ReadDefaults(new Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs(_props, false));
            }

            // The same water properties also serve other styles, so the river style is set before
            // anything reads them.
            _props.Style = TerrainElementWater.Style.River;

            if (cursor == null)
            {
                // Only a cursor created here is a CursorPathSpline, so the width updates in
                // OnPropertiesChanged reach only this case.
                this.cursor = new CursorPathSpline(this, _props.Width);
            }
        }

        /// <summary>
        /// Needs at least two points, because it reads Points[1] and Points[Count - 2]; Finish
        /// checks this after removing duplicates. The element goes into the tool's foil when the
        /// terrain foil's object list contains it, otherwise into the terrain foil, and the drawn
        /// points are cleared afterwards.
        /// </summary>
        void CreateRiverFromPoly()
        {
            Poly.RemoveDuplicates();

            var splinePoly = new Torvolio.CyMath.Geo3D.Poly3();
            var newPoly = new Torvolio.CyMath.Geo3D.Poly3();
            // Adds a point mirrored beyond the first drawn point, so the first segment has a
            // neighbour before it: with drawn points (0,0) and (1,0) it adds (-1,0). The point
            // added after the range does the same past the last drawn point.
            splinePoly.Points.Add((Poly.Points[0] + (Poly.Points[0]-Poly.Points[1])));
            splinePoly.Points.AddRange(Poly.Points);
            splinePoly.Points.Add((Poly.Points[Poly.Points.Count - 1] + (Poly.Points[Poly.Points.Count - 1]-Poly.Points[Poly.Points.Count-2])));

            // To increase the level of detail of the overall path, I can up this number here:
            int pointsInBetweenSegments = 8;
            double t;
            // With 8 points per segment the step is 0.125.
            double dt = 1d/pointsInBetweenSegments;

            // With n drawn points splinePoly holds n + 2, so i runs from 1 to n - 1 and gives n -
            // 1 segments, each reading points i - 1 to i + 2. Two drawn points give 1 × 8 + 1 = 9
            // output points.
            for (int i=1; i<splinePoly.PointCount -2;i++)
            {
                var p1 = splinePoly.Points[i - 1];
                var p2 = splinePoly.Points[i];
                var p3 = splinePoly.Points[i+1];
                var p4 = splinePoly.Points[i+2];

                t = 0;
                // t takes the values 0 up to 7/8 and never reaches 1, so the end of one segment is
                // not repeated as the start of the next. With 3 drawn points this gives 2 × 8 = 16
                // points; the last drawn point is added after the loop.
                for (int j = 0; j < pointsInBetweenSegments;j++)
                {
                    var p = TerrainMath.CatmullRoomInterpolate(p1, p2, p3, p4, t);
                    newPoly.Points.Add(p);
                    t += dt;
                }
            }
            // PointCount - 2 is the last drawn point, because the final entry is the mirrored one.
            newPoly.Points.Add(new Torvolio.CyMath.Vector3(splinePoly.Points[splinePoly.PointCount - 2]));

            _props.Poly = newPoly;
            // Set again because _props is handed out through Properties and may be edited before
            // the path is built.
            _props.Style = TerrainElementWater.Style.River;

            var newElement = new TerrainElementWater(this.document, _props);
            var environment = AECManager.GetEnvironment(this.document);

            // BaseFoil to use:
            document.Insert(newElement, (environment.Terrain.TerrainObject.Foil as BGroup).BaseObjectList.Contains(this.Foil) ? this.Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertWater"));

            // Reset the point collection.
            Poly.Points.Clear();
        }

        // Callbacks
        public override Torvolio.CyCore.Tools.Tool.Result Finish(bool aborted)
        {
            var result = base.Finish(aborted);

            // When the tool is finished without aborting and at least two distinct points remain,
            // the path is created and Finish is returned, whatever the base returned.
            if (!aborted)
            {
                Poly.RemoveDuplicates();
                if (Poly.Points.Count >= 2)
                {
                    CreateRiverFromPoly();
                    return Result.Finish;
                }
            }

            return result;
        }

        protected override Torvolio.CyCore.Tools.Tool.Result TransferPoint(Torvolio.CyMath.Vector3 point)
        {
            var result = base.TransferPoint(point);

            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finish))
            {
                CreateRiverFromPoly();
            }

            return result;
        }

        public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, Torvolio.CyCore.IViewMapGeo viewMap)
        {
            var result = base.OnKeyDown(sender, e, viewMap);

            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finish))
            {
                CreateRiverFromPoly();
                // Once the river is built, ConsumeEvent is returned instead of Finish, which
                // reports the key as consumed.
                return Result.ConsumeEvent;
            }

            return result;
        }

        public override void OnPropertiesChanged(int caseID, Torvolio.PrilaZo.Windows.Forms.DialogEventArgs e)
        {
            if (e.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                var visCursorSpline = cursor as CursorPathSpline;
                if (visCursorSpline != null)
                {
                    // Keeps the cursor's path width equal to the width confirmed in the dialog; a
                    // cancelled dialog changes nothing here.
                    visCursorSpline.PathWidth = _props.Width;
                }
            }
        }

        // Propertie of this tool.
        public override Torvolio.CyCore.Collections.BasePropertiesCollList Properties
        {
            get
            {
                // Builds a new list on each call, holding only the water properties.
                var propsList = new Torvolio.CyCore.Collections.BasePropertiesCollList();
                propsList.Add(_props);
                return propsList;
            }
        }

        #region Member Variables

        /// <summary>
        /// Shared by the cursor width, the built polygon and style, and the Properties list.
        /// </summary>
        TerrainElementWaterProperties _props;

        #endregion
    }
}
