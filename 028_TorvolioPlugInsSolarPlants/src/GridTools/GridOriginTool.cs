/*
 * Tool that moves or rotates the grid of a solar area, depending on the cursor type given at
 * construction. Once a BaseSolarArea arrives through OnDataReceived, input is constrained to the
 * area's plane and the grid axes are read from its local-to-world matrix. In origin mode, one
 * click sets the grid origin at the cursor. In rotate mode, the first click fixes a pivot and
 * cursor moves aim the X axis; the second click shows the resulting angle in a dialog and then
 * rotates the grid about its existing origin. Both paths rebuild the area through ApplyGrid under
 * an undo entry.
 */
using System;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath;

using Torvolio.PlugIns.SolarPlants;
using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.PlugIns.SolarPlants.Flat.Tools;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace GridTools
{
    /// <summary>
    /// Das Werkzeug zum Einstellen des Gitter-Nullpunktes.
    /// </summary>
    internal class GridOriginTool : ToolOnePoint
    {
        private readonly eCursorGridOriginType cursorType;

        /// <summary>
        /// 0 while waiting for the first click, 1 after the pivot in rotate mode; UpdateFromCursor
        /// uses it to decide whether the cursor moves the pivot or aims the axes.
        /// </summary>
        private int step = 0;

        public int Step =>
            step;

        protected Plane referencePlane;
        protected BaseSolarArea referenceArea;

        /// <summary>
        /// A readonly reference whose values UpdateFromCursor overwrites in place, so anything
        /// holding Pos sees the latest pivot.
        /// </summary>
        private readonly Vector3 position = new Vector3();
        private Vector3 dirX = new Vector3(Vector3.unitX);
        private Vector3 dirY = new Vector3(Vector3.unitY);
        /// <summary>
        /// Snapshot of the grid axes taken when the area was received; RotateGrid measures the new
        /// angle relative to them.
        /// </summary>
        private Vector3 dirXOld = new Vector3(Vector3.unitX);
        private Vector3 dirYOld = new Vector3(Vector3.unitY);

        public GridOriginTool(Document doc, BFoil foil, eCursorGridOriginType type) :
            base(doc, foil, Strings.strToolSetOrigin, null, Tool.ExclusiveMode.None)
        {
            restrictToWorkingPlane = false;
            cursorType = type;
        }

        public GridOriginTool(Document doc, BFoil foil, eCursorGridOriginType type, string undoText) :
            base(doc, foil, undoText, null, Tool.ExclusiveMode.None)
        {
            restrictToWorkingPlane = false;
            cursorType = type;
        }

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);

            // Only cursor changes in the document's FirstUpdatViewMap update the position and
            // axes.
            if (viewMap != document.FirstUpdatViewMap)
                return;

            UpdateFromCursor();
        }

        public override void OnDataReceived(Result result)
        {
            if (resultingObject is BaseSolarArea)
            {
                referenceArea = resultingObject as BaseSolarArea;

                referencePlane = referenceArea.Props.Contour.GetPolygonPlane();

                // Unit X and Y are mapped through the grid's local-to-world matrix to get the
                // current axes, and copies are kept as the Old axes.
                dirX = new Vector3(1, 0, 0);
                dirX.TransformDirection(referenceArea.Props.Grid.MatLocal2World);
                dirXOld = new Vector3(dirX);

                dirY = new Vector3(0, 1, 0);
                dirY.TransformDirection(referenceArea.Props.Grid.MatLocal2World);
                dirYOld = new Vector3(dirY);

                // Existing constraints are dropped and replaced by the area's plane, so picked
                // points lie on that plane.
                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));

                cursor = new CursorOreintedOrigin(this, true);
            }

            base.OnDataReceived(result);
        }

        private void ApplyGrid(Vector3 a, Vector3 b, Vector3 c)
        {
            bool running = false;
            bool removed = false;
            try
            {
                // running records whether the views were actually disabled, so the finally block
                // re-enables them only in that case.
                running = document.DisableAllViewMans(ViewManEnableToggleFlags.All);

                document.DocUndoManager.AddOneEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.GeometryModification,
                                                    referenceArea, undoText);

                // The area is out of the document while its grid is re-initialised and rebuilt;
                // removed tracks this so the catch block can re-insert the area if a step in
                // between throws.
                referenceArea.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                removed = true;
                referenceArea.Props.Grid.Initialize(referencePlane, a, b, c);
                referenceArea.Rebuild(true);
                referenceArea.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
                removed = false;

                referenceArea.AreaRebuilded?.Invoke(referenceArea, new EventArgs());
            }
            catch (Exception ex)
            {
                if (removed)
                    referenceArea.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
                Torvolio.PrilaZo.Logging.Log(this, ex);
            }
            finally
            {
                if (running)
                    document.EnableAllViewMans(true);
            }
        }

        private Result SetOrigin()
        {
            try
            {
                ApplyGrid(position, dirX, dirY);
                SolarPlants.UpdateSolarWidget(Application.ActiveDocument);
                return Result.JobOverNoAbort;
            }
            catch { return Result.JobOverNoAbort; }
        }

        private Result RotateGrid()
        {
            try
            {
                Result result = Result.JobOverNoAbort;
                switch (step)
                {
                    // First click: the pivot is already in position, so the tool switches to
                    // aiming and returns Result.None to keep running.
                    case 0:
                        step = 1;
                        UpdateFromCursor();
                        result = Result.None;
                        break;

                    case 1:
                        // DirX is expressed in the old grid frame: a frame at Pos with axes
                        // DirXOld, DirYOld and their cross product is inverted and applied to
                        // DirX. For example, DirX equal to DirYOld gives (0,1,0) and an angle of
                        // pi/2, while DirX equal to DirXOld gives 0.
                        Vector3 xyZ = Vector3.CrossProduct(DirXOld, DirYOld);
                        Matrix4 matrix4 = new Matrix4();
                        matrix4.SetCoordinateSystem(Pos, DirXOld, DirYOld, xyZ);

                        Matrix34 matrix34 = matrix4.GetMatrix34();
                        Vector3 value = Matrix34.Invert(matrix34).MultNormalNotNormalize(DirX);

                        double num = Math.Atan2(value.y, value.x);
                        GridRotationDialog setPlaneDlg = new GridRotationDialog();

                        setPlaneDlg.Angle = num;

                        if (setPlaneDlg.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                        {
                            setPlaneDlg.Dispose();
                            step = 0;
                            return Result.JobOverNoAbort;
                        }

                        // The dialog value replaces the measured angle only when the two differ by
                        // more than 0.001.
                        if (Math.Abs(setPlaneDlg.Angle - num) > 0.001)
                        {
                            num = setPlaneDlg.Angle;
                        }
                        setPlaneDlg.Dispose();

                        // The angle is turned back into a world direction through the old frame;
                        // dirY uses the angle plus pi/2, so it is a quarter turn from dirX within
                        // that frame.
                        value = new Vector3(Math.Cos(num), Math.Sin(num), 0);

                        dirX = matrix34.MultNormalNotNormalize(value);

                        double v2 = num + Math.PI/2.0;

                        Vector3 value2 = new Vector3(Math.Cos(v2), Math.Sin(v2), 0);

                        dirY = matrix34.MultNormalNotNormalize(value2);

                        // Rotation keeps the grid's current origin, not the pivot clicked in step
                        // 0.
                        Vector3 a = new Vector3(referenceArea.Props.Grid.Pos);

                        ApplyGrid(a, dirX, dirY);

                        step = 0;
                        break;

                    default:
                        step = 0;
                        break;
                }

                SolarPlants.UpdateSolarWidget(Application.ActiveDocument);
                return result;
            }
            catch { return Result.JobOverNoAbort; }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            return (cursorType == eCursorGridOriginType.rotateOrigin) ?
                RotateGrid() : SetOrigin();
        }

        /// <summary>
        /// Der eingestellte Cursortyp.
        /// </summary>
        public eCursorGridOriginType Type =>
            cursorType;

        public Plane ReferencePlane =>
            referencePlane;

        public Vector3 Pos =>
            position;

        public Vector3 DirX =>
            dirX;

        public Vector3 DirXOld =>
            dirXOld;

        public Vector3 DirY =>
            dirY;

        public Vector3 DirYOld =>
            dirYOld;

        private void UpdateFromCursor()
        {
            if (referenceArea == null || referencePlane == null)
                return;

            try
            {
                if (step == 0)
                {
                    position.CopyValuesFrom(currentPoint);
                }
                else
                {
                    Vector3 value = (currentPoint.Clone() as Vector3) - position;
                    double num = value.Length;
                    // The axes are updated only when the cursor is more than 1E-05 from the pivot,
                    // so the division never uses a near-zero length.
                    if (num > 1E-05)
                    {
                        value *= 1.0 / num;
                        // dirY is the negated cross product of dirX with the plane normal: for
                        // dirX (1,0,0) and normal (0,0,1) the cross product is (0,-1,0), so dirY
                        // becomes (0,1,0).
                        Vector3 value2 = value.CrossProduct(referencePlane.Normal);
                        dirX = value;
                        dirY = value2 * -1;
                    }
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
            }
        }
    }
}
