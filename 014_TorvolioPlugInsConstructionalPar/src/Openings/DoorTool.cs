/*
 * Places door elements into walls as a click-driven tool. One of the two Initialize overloads has
 * to run first: it stores a BaseDoor in cursoringObject and builds a DoorCursor whose 3D shape is
 * that door's visualization, with the optional arrow object attached. UpdateCursor and
 * UpdateCursor3D keep the cursor in step with the door and with the wall under the mouse. On each
 * click, TransferPoint clones the cursor door, places the clone at the clicked point and inserts
 * it into the document and the wall. The cursor door stays in the tool, so the next click can
 * insert another door.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    /// <summary>
    /// Werkzeug zum Einfügen von Türen.
    /// </summary>
    /// <remarks>
    /// Optimiert!
    /// </remarks>
    public class DoorTool : WallElementTool, IFileBasedTool, ISnapableTool
    {
        /// <summary>Konstruktor</summary>
        /// <param name="doc">Aktuelles aktives Dokument</param>
        /// <param name="foil">Aktuelle aktive Ebene im aktuellen Dokument</param>
        public DoorTool(Document doc, BFoil foil)
            : base(doc, foil, ResourceHelper.GetString("strDoor"), null, ExclusiveMode.UserActionExclusiveMoves, 1, InsertionDirection.Nearest)
        {
            adjustAtObjectFlags = SnapOnObjectFlags.Measure;
            // Only a selection of exactly one measure-line provider is cleared when the tool
            // starts. A selection of two or more objects, or of any other kind of object, is kept.
            if (document.SelectedObjects.Count == 1 && document.SelectedObjects[0] is IShowMeasureLinesProvider)
            {
                document.SelectObjects(null, true);
            }
        }

        /// <summary>
        /// Dateibasiert das Tool initialisieren.
        /// </summary>
        /// <param name="fileName"></param>
        public void Initialize(string fileName)
        {
            BasePropertiesCollList propList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseDoor), 0);

            // An empty property list gets a default BaseDoorProperties here, so the door built
            // below always has properties to read.
            if (propList.Count == 0)
            {
                propList.Add(new BaseDoorProperties());
            }
            // With no file name, the door keeps the properties already in the list and no model is
            // loaded.
            if (!String.IsNullOrEmpty(fileName))
            {
                BaseDoorProperties dp2d = propList.GetTypedObject(typeof(BaseDoorProperties)) as BaseDoorProperties;

                if (dp2d != null)
                {
                    dp2d.ObjectFile = fileName;

                    ISceneNode node = SceneManager.LoadSceneNode(fileName);
                    
                    if (node != null)
                    {
                        Vector3 extends = node.GetWorldExtends();

                        // The model's x extent becomes the door width and its z extent the height.
                        // If either extent is near zero, the properties keep both of their
                        // previous sizes, so a flat model cannot produce a zero-sized door.
                        if (extends != null && !Util.NearZero(extends.x) && !Util.NearZero(extends.z))
                        {
                            dp2d.Width  = Util.Round(extends.x, 4);
                            dp2d.Height = Util.Round(extends.z, 4);
                        }
                    }
                }
            }

            // The door is built at the origin. Clicks later move clones of it, and the door itself
            // is never moved.
            BaseDoor door = new BaseDoor(document, null, null, Vector3.zeroVector, propList, true);
            
            cursoringObject = door;

            UpdateToggleOffsets();

            DoorCursor doorCursor = new DoorCursor(this);
                
            doorCursor.Cursor3D = door.GetVisualizationObject();
                
            // The arrow becomes a child of the door's visualization, so it is drawn and moved
            // together with the door.
            if (arrowObject != null)
            {
                doorCursor.Cursor3D.AddChild(arrowObject);
            }

            cursor = doorCursor;
        }

        #region Properties

        public override double ElementWidth
        {
            get
            {
                BaseDoor door = cursoringObject as BaseDoor;

                return door != null ? door.Width : base.ElementWidth;
            }
            // Without a door, a value given to the setter is dropped, while the getter falls back
            // to the base width.
            set
            {
                BaseDoor door = cursoringObject as BaseDoor;

                if (door != null)
                {
                    door.Width = value;
                }
            }
        }

        #endregion

        public override double GetInsertionLevel()
        {
            BaseDoor door = cursoringObject as BaseDoor;

            if (door != null)
            {
                // Returns the door's mid-height in world z. For example, a plane at z 0, a door
                // level of 0.1 and a height of 2.0 give 0 + 0.1 + 1.0 = 1.1.
                return foil.WorkingPlane.PlanePoint.z + door.Level + 0.5 * door.Height;
            }

            return base.GetInsertionLevel();
        }

        protected override void UpdateCursor()
        {
            DoorCursor myCursor = cursor as DoorCursor;
            
            if (myCursor == null)
            {
                return;
            }

            if (InsertionWall == null || !ValidPosition)
            {
                myCursor.Lines3DClear();
                myCursor.TypeOfCursor = CursorStandard.CursorType.Plus;
                // No wall under the mouse gives the default form cursor, and a wall with an
                // invalid position gives the "No" cursor. In both cases the outline lines are
                // cleared.
                FormCursor = InsertionWall == null ? System.Windows.Forms.Cursors.Default : System.Windows.Forms.Cursors.No;
                return;
            }

            BaseDoor door = cursoringObject as BaseDoor;

            if (door == null)
            {
                return;
            }

            FormCursor = System.Windows.Forms.Cursors.Default;

            // Aktuelle Türposition abfragen
            Poly3ExList polys = door.GetOpeningPolys();

            if (arrowEdges != null && polys != null)
            {
                // The arrow edges join the opening outline so that the rotation below turns both
                // of them together.
                polys.AddRange(arrowEdges.Copy());
            }
	
            // Bestimmte Zeichnungsdrehung für Türrahmen
            if (polys != null)
            {
                // The outline is turned about the z axis through the origin by the door's
                // reference-normal angle, so it matches the wall direction.
                polys.Rotate(Vector3.zeroVector, Vector3.unitZ, door.RefNormalRotationZ);
            }

            myCursor.TypeOfCursor = CursorStandard.CursorType.Cross;
            myCursor.Lines3DClear();
            if (polys != null)
            {
                myCursor.Lines3DAddPolys(polys);
            }
        }

        protected override void UpdateCursor3D()
        {
            // cursoringObject kann doch gesetzt sein, oder pos ist außerhalb einer Wand (infos dann an Cursor anzeigen)
            cursor.Cursor3D = cursoringObject.GetVisualizationObject();

            if (arrowObject != null)
            {
                cursor.Cursor3D.AddChild(arrowObject);
            }
        }

        /// <summary>
        /// A click does not finish the tool: each click inserts a clone and the tool goes on, as the window tool
        /// (WindowTool.cs) answers ok where this tool answers Success.
        /// </summary>
        public override Tool.Result MouseDownResult()
        {
            return Result.GoOn;
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);

            // With no wall, or with an invalid position, nothing is inserted, yet Success is still
            // returned.
            if (InsertionWall == null || !ValidPosition)
            {
                return Result.Success;
            }

            // View managers are switched back on in the finally block only if this call switched
            // them off, and that also covers the early ErrorState return.
            bool viewManagersDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Interface);

            try          
            {
                BaseDoor door = cursoringObject.Clone() as BaseDoor;

                if (door == null)
                {
                    return Result.ErrorState;
                }

                door.SetInsertionParent(null);

                // The wall is taken out of the view managers before the door is added to it. It is
                // put back in after AddChildElement, so it is shown again with its new child.
                document.ViewManRemove(InsertionWall, false);
                // [TORVOLIO-1864][10.06.2014]
                door.Transformation.Reset();

                // Rotating about the origin has to come before the move. Done in the other order,
                // the door would swing around the origin away from the clicked point.
                door.Transformation.RotateZ(door.RefNormalRotationZ);
                // The door goes to the current point plus the toggle offset, the same offset the
                // cursor is drawn with.
                door.Transformation.Move(currentPoint + ToggleOffset);
                // The clone's opening solid is the cursor's, built at the origin: it is built again at the
                // door's place before the wall cuts it.
                door.ConstructSolidGeometry();
                door.ValidateMeasureText(false);

                document.Insert(door, foil, undoText);
                
                // [TORVOLIO-1502][06.11.2013]
                BOpeningMeasureText[] measureTexts = door.FindOpeningMeasureText();
                // Both measure texts, at indices 0 and 1, are removed and inserted again so that
                // their views match the placed door.
                if (measureTexts != null)
                {
                    document.ViewManRemove(measureTexts[0], false);
                    document.ViewManInsert(measureTexts[0], false);
                    document.ViewManRemove(measureTexts[1], false);
                    document.ViewManInsert(measureTexts[1], false);
                }

                InsertionWall.AddChildElement(door, false);
                document.ViewManInsert(InsertionWall, false);
                document.ViewManRemove(door, false);
                document.ViewManInsert(door, false);
            }
            catch (Exception x)
            {
                // An exception is logged and not passed on, so the click still returns Success.
                Logging.Log(this, x);
            }
            finally 
            { 
                if (viewManagersDisabled)
                {
                    document.EnableAllViewMans(true);
                }
            }

            return Result.Success;
        }

        #region ISnapableTool Members

        public ISnapable SnapSource
        {
            get { return cursoringObject as ISnapable; }
        }

        public Vector3 RestrictedDir
        {
            get { return null; }
        }

        public ToolSnapOptions SnapSnapOptions
        {
            get { return ToolSnapOptions.None; }
        }

        #endregion

        public void Initialize(BaseDoor door)
        {
            // The given door is used itself as the cursor object, not a copy, after it is attached
            // to this tool's document. The cursor is then set up the same way as in the file-based
            // Initialize.
            door.Document = document;
            cursoringObject = door;

            UpdateToggleOffsets();

            DoorCursor doorCursor = new DoorCursor(this);
                
            doorCursor.Cursor3D = door.GetVisualizationObject();
                
            if (arrowObject != null)
            {
                doorCursor.Cursor3D.AddChild(arrowObject);
            }

            cursor = doorCursor;
        }
    }
}
