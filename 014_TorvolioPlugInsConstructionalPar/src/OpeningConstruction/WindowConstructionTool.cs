/*
 * Interactive tool that places a window construction into a wall. A BaseWindowConstruction acts as
 * the cursoring object. It is built either from the shared base property list, optionally loaded
 * from a construction file, or handed in together with a sill-text template. While the pointer
 * moves, the cursor is drawn as a wire form when there is no wall or the position is invalid. At a
 * valid spot it shows the opening's polygons, turned by the window's reference rotations. A click
 * clones the cursoring window, places it at the point plus the toggle offset, and adds it to the
 * wall, with an optional sill text. All of this is one undo entry, with the view managers switched
 * off during the work.
 */
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu;
using Torvolio.CyCore.Collections;
using Torvolio.CyPlugIn;

namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
    public class WindowConstructionTool : WallElementTool, IFileBasedTool, ISnapableTool
    {
        /// <summary>
        /// Stays null unless InitializationData receives a sill text. When set, each new sill text
        /// copies its text properties, text and AutoText; otherwise text properties come from the
        /// BSillText defaults.
        /// </summary>
        private BSillText sillTextTemplate;

        #region Properties

        /// <summary>
        /// Gets or sets the width of the cursoring objects palette
        /// </summary>
        public override double ElementWidth
        {
            // Without a window as cursoring object the value is ignored.
            set
            {
                BaseWindowConstruction windowConstruction = cursoringObject as BaseWindowConstruction;
                if (windowConstruction != null)
                {
                    windowConstruction.Width = value;
                }
            }
            get
            {
                BaseWindowConstruction windowConstruction = cursoringObject as BaseWindowConstruction;
                if (windowConstruction != null)
                    return windowConstruction.Width;
                return base.ElementWidth;
            }
        }

        /// <summary>
        /// Returns the height of the window's middle: plane height + window level + half the window
        /// height. For example, a plane at 0, level 0.9 and height 1.2 gives 0 + 0.9 + 0.6 = 1.5.
        /// </summary>
        public override double GetInsertionLevel()
        {
            BaseWindowConstruction windowConstruction = cursoringObject as BaseWindowConstruction;
            if (windowConstruction != null)
            {
                double z = foil.WorkingPlane.PlanePoint.z;
                double zObject = windowConstruction.Level;
                return z + zObject + 0.5 * windowConstruction.Height;
            }
            return base.GetInsertionLevel();
        }

        public ISnapable SnapSource
        {
            get { return cursoringObject as ISnapable; }
        }

        public Vector3 RestrictedDir
        {
            // No restricted direction is offered for snapping.
            get { return null; }
        }

        public ToolSnapOptions SnapSnapOptions
        {
            get { return ToolSnapOptions.None; }
        }

        #endregion


        #region Constructors

        public WindowConstructionTool(Document doc, BFoil foil)
            : this(doc, foil, InsertionDirection.Outside)
        {
        }

        /// <summary>
        /// The integer is cast to InsertionDirection without a range check.
        /// </summary>
        public WindowConstructionTool(Document doc, BFoil foil, int insertionDir)
            : this(doc, foil, (InsertionDirection)insertionDir)
        {
        }

        public WindowConstructionTool(Document doc, BFoil foil, InsertionDirection insertionDir)
            : base(doc, foil, ResourceHelper.GetString("strWindowConstruction"), 
            null, ExclusiveMode.Active,
                1, insertionDir)
        {
            // Snapping on objects uses their representative point.
            adjustAtObjectFlags = SnapOnObjectFlags.RepresentantPoint;
        }

        #endregion


        /// <summary>
        /// The property list gets a WindowConstructionProperties entry if it has none. A file name
        /// is loaded only into a WindowConstructionProperties entry found in the list; with no such
        /// entry the file is ignored. The window is then created at the zero vector with those
        /// properties.
        /// </summary>
        public void Initialize(string fileName)
        {
            BasePropertiesCollList props = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseWindowConstruction));
            if (props.Count == 0)
            {
                props.Add(new WindowConstructionProperties());
            }
            // load the construction file into the props
            if (!string.IsNullOrEmpty(fileName))
            {
                WindowConstructionProperties wcProps = props.GetTypedObject(typeof(WindowConstructionProperties)) as WindowConstructionProperties;
                if (wcProps != null)
                {
                    wcProps.ConstructionFile = fileName;
                    wcProps.LoadConstructionFile(true);
                }
            }

            BaseWindowConstruction windowConstruction =
                new BaseWindowConstruction(document, null, null, Vector3.zeroVector, props, true);

            InitializeConstructionTool(windowConstruction);
        }

        private void InitializeConstructionTool(BaseWindowConstruction windowConstruction)
        {
            // A single selected object that provides measure lines is deselected before the tool
            // starts.
            if (Document.SelectedObjects.Count == 1 &&
                Document.SelectedObjects[0] is IShowMeasureLinesProvider)
            {
                Document.SelectObjects(null, true);
            }
            // The window becomes the cursoring object before UpdateToggleOffsets runs and before
            // the 3D cursor is taken from its visualization.
            cursoringObject = windowConstruction;
            UpdateToggleOffsets();
            WindowConstructionCursor wcc = new WindowConstructionCursor(this);
            wcc.Cursor3D = windowConstruction.GetVisualizationObject();
            // The insertion arrow, if any, is hung under the window's visualization so it moves
            // with the cursor.
            if (arrowObject != null)
                wcc.Cursor3D.AddChild(arrowObject);
            cursor = wcc;
        }

        internal void InitializationData(BaseWindowConstruction window, BSillText sillText)
        {
            // A null sill text keeps the template already held.
            if (sillText != null)
            {
                this.sillTextTemplate = sillText;
            }
            // The window is bound to this tool's document before it becomes the cursor.
            window.Document = Document;

            // Update cursor
            InitializeConstructionTool(window);
        }

        #region Private Methods

        protected override void UpdateCursor()
        {
            WindowConstructionCursor windowCursor = cursor as WindowConstructionCursor;
            if (windowCursor == null) 
                return;

            // Three states: no wall gives a wire form with the default pointer; a wall but an
            // invalid position gives a wire form with the No pointer; otherwise the opening
            // outline is drawn.
            if (this.InsertionWall == null || !ValidPosition)
            {
                windowCursor.Lines3DClear();
                windowCursor.TypeOfCursor = CursorStandard.CursorType.Wire;
                if (this.InsertionWall != null)
                {
                    FormCursor = System.Windows.Forms.Cursors.No;    
                }
                else
                {
                    FormCursor = System.Windows.Forms.Cursors.Default;
                }
                return;
            }

            BaseWindowConstruction wc = cursoringObject as BaseWindowConstruction;
            if (wc == null) 
                return;


            FormCursor = System.Windows.Forms.Cursors.Default;
            Poly3ExList windowPolys = wc.GetOpeningPolys();

            if (arrowEdges != null && windowPolys != null)
            {
                // The arrow edges are copied before they join the list that is rotated below.
                windowPolys.AddRange(arrowEdges.Copy());
            }

            if (windowPolys != null)
            {
                // Turned about X first and Z second, both through the origin; the order matters
                // because the two rotations do not commute.
                windowPolys.Rotate(Vector3.zeroVector, Vector3.unitX, wc.RefNormalRotationXY);
                windowPolys.Rotate(Vector3.zeroVector, Vector3.unitZ, wc.RefNormalRotationZ);
            }

            windowCursor.TypeOfCursor = CursorStandard.CursorType.Standard;
            windowCursor.Lines3DClear();
            if (windowPolys != null)
            {
                windowCursor.Lines3DAddPolys(windowPolys);
            }
        }

        protected override void UpdateCursor3D()
        {
            // Replaces the whole 3D cursor, so the arrow has to be attached again.
            cursor.Cursor3D = cursoringObject.GetVisualizationObject();

            // Add the arrow
            if (arrowObject != null) cursor.Cursor3D.AddChild(arrowObject);
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // The base handler runs first. Without a wall or at an invalid position the click is
            // then accepted as Successful but nothing is placed.
            base.TransferPoint(point);

            if (InsertionWall == null || !ValidPosition)
            {
                return Result.Successful;
            }
            // A clone is inserted, so the cursoring window stays available for the next click.
            BaseWindowConstruction window = cursoringObject.Clone() as BaseWindowConstruction;
            if (window == null)
            {
                return Result.Fail;
            }

            // Only the views disabled by this call are re-enabled in the finally block, even when
            // an exception occurs.
            bool changed = document.DisableAllViewMans(ViewManEnableToggleFlags.SkipWriteLocked);
            try
            {
                document.DocUndoManager.OpenEntry(UndoManager.UndoType.Undo, undoText);
                window.SetInsertionParent(null);
                // The wall is taken out of the views while it gets a child and goes back in once
                // the window is attached.
                document.ViewManRemove(InsertionWall, false);

                // Reset, then rotate about Z, then move: rotating before the move turns the window
                // about its own origin rather than about the document origin.
                window.Transformation.Reset();
                window.Transformation.RotateZ(window.RefNormalRotationZ);

                window.Transformation.Move(currentPoint + ToggleOffset);
                // The clone's opening solid is the cursor's, built at the origin: it is built again at the
                // window's place before the wall cuts it.
                window.ConstructSolidGeometry();

                window.ValidateMeasureText(false);
                // True only when InitializationData supplied a sill-text template.
                bool isValid = sillTextTemplate != null;
                TextProperties tp;
                if (isValid)
                {
                    tp = new TextProperties(sillTextTemplate.TextProps);
                }
                else
                {
                    tp = new TextProperties(typeof(BSillText));
                    tp.ReadDefaults(new CyDialogDefaultsEventArgs(tp, false));
                }
                WindowRepresentationProperties wprp = window.WindowRepresentationProps;
                BSillText sillText = null;

                // A sill text is created only when the window's representation asks for one.
                if (wprp != null && wprp.ShowSillText)
                {
                    sillText = new BSillText(document, window, currentViewMap.View, tp);

                    if (isValid)
                    {
                        sillText.TextProps.Text = sillTextTemplate.TextProps.Text;
                        sillText.ChildTextProps.AutoText = sillTextTemplate.ChildTextProps.AutoText;
                    }
                }

                // The whole placement is recorded as one undo entry: the insert itself uses NoUndo,
                // which records nothing, so the window is added to the open entry here, as the window
                // tool's insert into its open entry records its window.
                document.Insert(window, foil, Document.UndoMode.NoUndo);
                document.DocUndoManager.AddElement(window);
                // The window becomes the wall's child only after it is inserted into the document
                // and recorded in the undo entry.
                InsertionWall.AddChildElement(window, false);
                if (sillText != null)
                {
                    // Taken out of the views, rebuilt and put back so the views show the rebuilt
                    // text.
                    document.ViewManRemove(sillText, false);
                    sillText.RebuildText();
                    document.ViewManInsert(sillText, false);
                }

                BOpeningMeasureText[] lwDimensionsText = window.FindOpeningMeasureText();
                if (lwDimensionsText != null)
                {
                    // The first two measure texts are refreshed in the views the same way.
                    document.ViewManRemove(lwDimensionsText[0], false);
                    document.ViewManInsert(lwDimensionsText[0], false);
                    document.ViewManRemove(lwDimensionsText[1], false);
                    document.ViewManInsert(lwDimensionsText[1], false);
                }
                document.ViewManInsert(InsertionWall, false);
                // Removed and inserted again after the wall, so the views show the window in its
                // final state.
                document.ViewManRemove(window, false);
                document.ViewManInsert(window, false);
                document.DocUndoManager.CloseEntry();
            }
            finally
            {
                if (changed)
                    document.EnableAllViewMans(true);
            }
            return Result.Successful;
        }

        #endregion

    }
}
