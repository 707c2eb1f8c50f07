/*
 * Models a grid element whose cells are held by row and column child elements. Rows and columns
 * are cloned from a source in the copy constructor. They are saved as lists of object GUIDs and
 * resolved back into objects in OnReconstructReferences, which also refills each column's field
 * list with the rows' own field objects. A static handler registered through SetGridEvents shows
 * or hides the markers of every grid's array children whenever the document's selection changes.
 * Geometry queries, such as hit-testing a position against field bounds or collecting anchor
 * points and measure lines, walk the rows' fields in the grid's local plane and map the results to
 * world space.
 */
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Grids;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Elements
{
    [Serializable]
    [ClassVersion(1)]
    public class BaseGridElement : BaseSurfaceArea, IAnchorPointsProvider, IMeasureIntersectionLinesProvider
    {
        private const int LineReferencePosition = 1;

        /// <summary>
        /// Anchor points and measure lines are caches that CreateAnchorPoints refills as a whole;
        /// between calls they hold its last results in world coordinates.
        /// </summary>
        private readonly Vector3List _anchorPoints = new Vector3List();
        private readonly Line3List _measureIntersectionLines = new Line3List();
        /// <summary>
        /// Row children of the grid; each row's Fields.GridFields holds one field per column index,
        /// and OnReconstructReferences and the indexers rely on that index order.
        /// </summary>
        private readonly List<BaseGridRowElement> _rows;

        /// <summary>
        /// Set only by the copy and serialization constructors, so a grid made with the document
        /// constructor keeps the enum's default value.
        /// </summary>
        private readonly GridOrientation _orientation;

        private readonly List<BaseGridColumnElement> _columns;
        /// <summary>
        /// These GUID lists bridge deserialization and OnReconstructReferences: the serialization
        /// constructor fills them and the row and column objects are resolved from them later;
        /// GetObjectData rebuilds them on every save.
        /// </summary>
        private List<Guid> _rowList;
        private List<Guid> _columnList;
        /// <summary>
        /// Set by Delete before the base deletion runs; once set, ChangeRowVisibility does nothing.
        /// </summary>
        private bool _removedElements;

        /// <summary>
        /// Each call adds the handler once more to the static event, so calling it twice would
        /// update every grid twice per selection change.
        /// </summary>
        public static void SetGridEvents()
        {
            Document.SelectedObjectsChanged += OnSelectedObjectsChanged;
        }

        /// <summary>
        /// Replaces a grid in the selection by the row whose visualization node was picked in the
        /// active 3D view.
        /// </summary>
        private static void ReplaceGridSelection(Document document, SelectionList selection)
        {
            if (selection == null)
                return;

            List<BaseGridElement> grids = document.FindBaseObjectsByType<BaseGridElement>(true);
            BaseGridElement selectedGrid = null;
            // selectedGrid ends as the first grid the selection contains; the method gives up as
            // soon as any grid of the document is missing from the selection.
            foreach (BaseGridElement grid in grids)
            {
                if (selection.Contains(grid))
                {
                    if (selectedGrid == null)
                        selectedGrid = grid;
                }
                else
                {
                    return;
                }
            }

            if (selectedGrid == null || !document.SelectedObjects.Contains(selectedGrid))
                return;

            // When the only selected object is already a child of the grid, the selection is left
            // as it is.
            if (document.SelectedObjects.Count == 1 && document.SelectedObjects[0] is IAECElement selectedElement &&
                selectedGrid.Children.Contains(selectedElement))
                return;

            var viewMap = Application.ActiveViewMap as ViewMap3D;
            // The picked node needs a parent with its own parent, because that parent's GUID is
            // compared with the grid's child nodes below.
            if (viewMap?.LastPickedObject?.Parent?.Parent == null)
                return;

            // Finds the position of the picked node's parent among the grid's child nodes;
            // reaching the last child without a match ends the method.
            int childIndex = 0;
            for (; childIndex < selectedGrid.visualizationObject.ChildCount; childIndex++)
            {
                ISceneNode child = selectedGrid.visualizationObject.GetChild(childIndex);
                if (viewMap.LastPickedObject.Parent.GUID == child.GUID)
                    break;
                if (childIndex == selectedGrid.visualizationObject.ChildCount - 1)
                    return;
            }

            BaseObject pickedRow = null;
            int visibleIndex = 0;
            // Maps that position to a row by counting visible fields across the rows in order:
            // with three visible fields per row, position 4 falls on the second field of the
            // second row, so that row is picked.
            for (int rowIndex = 0; rowIndex < selectedGrid._rows.Count; rowIndex++)
            {
                BaseGridRowElement row = selectedGrid._rows[rowIndex];
                for (int fieldIndex = 0; fieldIndex < row.Fields.GridFields.Count; fieldIndex++)
                {
                    _ = selectedGrid._columns[fieldIndex];
                    if (((GridField)row.Fields.GridFields[fieldIndex]).State == FieldState.Visible)
                    {
                        if (childIndex == visibleIndex)
                        {
                            pickedRow = row;
                            break;
                        }
                        visibleIndex++;
                    }
                }
                if (pickedRow != null)
                    break;
            }

            if (pickedRow != null)
            {
                // Only entries that point at the grid are redirected to the row; other selected
                // objects stay.
                foreach (Selection item in selection)
                {
                    if (item.SelectedObject == selectedGrid)
                        item.SelectedObject = pickedRow;
                }
            }
        }

        /// <summary>
        /// Runs for every grid in the document on each selection change, not only for the grids
        /// whose selection changed.
        /// </summary>
        private static void OnSelectedObjectsChanged(DocumentEventArgs eventArgs)
        {
            foreach (BaseGridElement grid in eventArgs.Document.FindBaseObjectsByType<BaseGridElement>(true))
            {
                grid.ChangeRowVisibility(grid.IsSelected);
            }
        }

        /// <summary>
        /// Starts with empty row and column lists.
        /// </summary>
        public BaseGridElement(Document doc, Poly3ExList contours, BasePropertiesCollList propsList,
            List<Guid> parentGuids, Plane plane)
            : base(doc, contours, propsList, parentGuids, plane)
        {
            _rows = new List<BaseGridRowElement>();
            _columns = new List<BaseGridColumnElement>();
        }

        /// <summary>
        /// Clones every row and column of the source and attaches the clones as children of the new
        /// grid.
        /// </summary>
        public BaseGridElement(BaseGridElement source)
            : base(source)
        {
            _orientation = source.Orientation;
            _rows = new List<BaseGridRowElement>();
            _columns = new List<BaseGridColumnElement>();
            source.CopyGridPartsTo(this);
        }

        /// <summary>
        /// Rows and columns cannot be resolved yet, so only their GUIDs are read here, and
        /// OnReconstructReferences turns them into objects.
        /// </summary>
        protected BaseGridElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            _orientation = (GridOrientation)info.GetInt32("orientation");
            _rowList = info.GetValue("rowsGuid", typeof(List<Guid>)) as List<Guid>;
            _columnList = info.GetValue("columnsGuid", typeof(List<Guid>)) as List<Guid>;
            _rows = new List<BaseGridRowElement>();
            _columns = new List<BaseGridColumnElement>();
        }

        /// <summary>
        /// Appends clones of this grid's rows and columns to the destination without clearing the
        /// ones it already has; a null destination throws, and copying onto itself does nothing.
        /// </summary>
        public virtual void CopyValuesTo(BaseGridElement destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException(nameof(destination));

            if (destination == this)
                return;

            CopyGridPartsTo(destination);
        }

        private void CopyGridPartsTo(BaseGridElement destination)
        {
            foreach (BaseGridRowElement row in _rows)
            {
                BaseGridRowElement newRow = (BaseGridRowElement)row.Clone();
                destination._rows.Add(newRow);
                destination.AddChildElement(newRow, false);
            }

            foreach (BaseGridColumnElement column in _columns)
            {
                BaseGridColumnElement newColumn = (BaseGridColumnElement)column.Clone();
                destination._columns.Add(newColumn);
                destination.AddChildElement(newColumn, false);
            }
        }

        /// <summary>
        /// Delegates to source.CopyValuesTo, so an override of that method on the source's type
        /// decides what is copied.
        /// </summary>
        public virtual void CopyValuesFrom(BaseGridElement source)
        {
            if (source == null)
                throw new BaseArgumentNullException(nameof(source));

            if (source == this)
                return;

            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Both undo and normal clones go through the copy constructor, which clones the rows and
        /// columns too, and both return a BaseGridElement whatever the runtime type of this object.
        /// </summary>
        public override object CloneUndo()
        {
            return new BaseGridElement(this);
        }

        public override object Clone()
        {
            return new BaseGridElement(this);
        }

        /// <summary>
        /// Reports every kind of modification as not applicable to the grid.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            return false;
        }

        /// <summary>
        /// Rows and columns are stored by ObjectGuid only; null columns are left out of the saved
        /// list.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            _rowList = new List<Guid>();
            foreach (BaseGridRowElement item in _rows)
            {
                _rowList.Add(item.ObjectGuid);
            }

            info.AddValue("rowsGuid", _rowList);
            _columnList = new List<Guid>();
            foreach (BaseGridColumnElement column in _columns)
            {
                if (column != null)
                    _columnList.Add(column.ObjectGuid);
            }

            info.AddValue("columnsGuid", _columnList);
            info.AddValue("orientation", _orientation);
        }

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            // GUIDs that no longer resolve, or that resolve to another type, are skipped, so the
            // lists can come back shorter than they were saved.
            foreach (Guid rowGuid in _rowList)
            {
                if (Document.FindBaseObjectByGuid(rowGuid) is BaseGridRowElement row)
                    _rows.Add(row);
            }

            foreach (Guid columnGuid in _columnList)
            {
                if (Document.FindBaseObjectByGuid(columnGuid) is BaseGridColumnElement column)
                    _columns.Add(column);
            }
            // Rebuilds each column's field list from the rows: column j is cleared while the first
            // row is read and then receives field j of every row in row order, so two rows of
            // three fields leave three columns with two fields each. Fields with no matching
            // column are ignored, and columns at or past the first row's field count are not
            // cleared.
            for (int i = 0; i < _rows.Count; i++)
            {
                BaseGridRowElement row = _rows[i];
                for (int j = 0; j < row.Fields.GridFields.Count; j++)
                {
                    if (i == 0 && Columns.Count > j)
                        Columns[j].Column.GridFields.Clear();
                    var field = row.Fields.GridFields[j];
                    if (Columns.Count > j)
                        Columns[j].Column.GridFields.Add(field);
                }
            }
        }

        /// <summary>
        /// With updateOnly false the grid is built anew through BuildCrossGrid, otherwise
        /// UpdateGridLayout is called; nothing happens when Props is not BaseGridProperties.
        /// </summary>
        public virtual void Rebuild(bool updateOnly)
        {
            if (Props is BaseGridProperties crossProps)
                if (!updateOnly)
                    crossProps.BuildCrossGrid(true);
                else
                    crossProps.UpdateGridLayout(true);
        }

        /// <summary>
        /// Builds a new group node on each call instead of reusing visualizationObject; every child
        /// visualization must be an IGroupNode or the cast throws.
        /// </summary>
        public ISceneNode GetVisuObject()
        {
            var tempVisu = SceneManager.CreateGroupNode();

            // Row nodes are added first, then each column node once.
            for (var i = 0; i < _rows.Count; i++)
            {
                var groupNode = (IGroupNode)_rows[i].GetVisualizationObject();
                tempVisu.AddChild(groupNode);
            }

            for (var j = 0; j < _columns.Count; j++)
            {
                var groupNode = (IGroupNode)_columns[j].GetVisualizationObject();
                tempVisu.AddChild(groupNode);
            }

            return tempVisu;
        }

        public GridField GetFieldAtPosition(Vector3 position)
        {
            // The world position is brought into the grid's local frame by the inverse
            // transformation before the 2D test.
            var vector = new Vector3(position);
            vector.Transform(transformation.Matrix.Inverse());

            Vector2 mousePosition = new Vector2(vector);
            // Tests the fields in row order against the bounding box of their main surface, not
            // its exact outline, and returns the first hit; hidden fields are tested too, and null
            // means no box contains the point.
            foreach (BaseGridRowElement row in _rows)
            {
                foreach (GridField field in row.Fields.GridFields)
                {
                    if (field.MainSurface.GetBBox().CreatePolygon().IsPointInside(mousePosition))
                        return field;
                }
            }
            return null;
        }

        /// <summary>
        /// When the grid is selected, every array child shows its marker; otherwise markers are
        /// hidden except on children that are themselves selected, so a selected row keeps its
        /// marker.
        /// </summary>
        public void ChangeRowVisibility(bool isSelected)
        {
            if (_removedElements)
                return;
            if (isSelected)
            {
                foreach (IAECElement child in Children)
                {
                    var baseGridArrayElement = child as BaseGridArrayElement;
                    if (baseGridArrayElement != null)
                        baseGridArrayElement.MarkerVisible = true;
                }
            }
            else
            {
                foreach (IAECElement child in Children)
                {
                    var baseGridArrayElement = child as BaseGridArrayElement;
                    if (baseGridArrayElement != null)
                    {
                        if (!baseGridArrayElement.IsSelected)
                            baseGridArrayElement.MarkerVisible = false;
                    }
                }
            }
        }

        public void UpdateReferences()
        {
            // Iterates a copy because the loop removes and re-adds each reference; GUIDs that no
            // longer resolve are left as they are.
            var refGuidCollList =
                new List<Guid>(ReferencedGuids);
            foreach (Guid guid1 in refGuidCollList)
            {
                if (Document.FindBaseObjectByGuid(guid1) is BaseObject mewObject)
                {
                    RemoveReferenceTo(mewObject);
                    AddReferenceTo(mewObject);
                }
            }
        }

        /// <summary>
        /// Drops the existing visualization first so that GetVisualizationObject builds a fresh
        /// one.
        /// </summary>
        public override ISceneNode CreateVisualizationObject()
        {
            DisposeVisualizationObject(false);
            return GetVisualizationObject();
        }

        public List<BaseGridRowElement> Rows
        {
            get { return _rows; }
        }

        public List<BaseGridColumnElement> Columns
        {
            get { return _columns; }
        }

        public GridOrientation Orientation
        {
            get { return _orientation; }
        }

        public int Count
        {
            get { return _rows.Count; }
        }

        /// <summary>
        /// The getter yields null when the field is not a GridField; the setter copies values into
        /// the existing field instead of replacing it.
        /// </summary>
        public GridField this[int rowIndex, int columnIndex]
        {
            get { return _rows[rowIndex].Fields.GridFields[columnIndex] as GridField;}
            set { _rows[rowIndex].Fields.GridFields[columnIndex].CopyValuesFrom(value); }
        }

        public GridRowBase this[int index]
        {
            get { return _rows[index].Fields; }
        }

        /// <summary>
        /// The row is taken out of the document and unparented while it is still at index i; the
        /// list entry is removed last, since the index no longer points to it afterwards.
        /// </summary>
        public void RemoveAt(int i)
        {
            Document.Remove(_rows[i]);
            RemoveChildElement(_rows[i], false);
            _rows.RemoveAt(i);
        }

        /// <summary>
        /// Each row and column gets its geometry and visualization built before it is inserted into
        /// the document on the grid's Foil, and both nodes start hidden; row markers are switched
        /// off after insertion.
        /// </summary>
        public override void InsertChildrenToDocument(Document.UndoMode undoMode, bool reactive)
        {
            for (var index = 0; index < Rows.Count; index++)
            {
                var row = Rows[index];
                row.ConstructSolidGeometry();
                var tempVisu = row.CreateVisualizationObject();
                tempVisu.Name = @"Row " + index;
                tempVisu.Visible = false;
                Document.Insert(row, Foil, undoMode, reactive);
                row.MarkerVisible = false;
            }
            for (var i = 0; i < Columns.Count; i++)
            {
                var column = Columns[i];
                column.ConstructSolidGeometry();
                var tempVisu = column.CreateVisualizationObject();
                tempVisu.Name = @"Column" + i;
                Document.Insert(column, Foil, undoMode, reactive);
                tempVisu.Visible = false;
            }
        }

        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);

            // Only notifications from a parent of the grid are handled, and only while the grid
            // lies on a Foil.
            if (Foil == null || !parentGuids.Contains(eventArgs.Sender.ObjectGuid))
                return;

            switch (eventArgs.Description)
            {
                case BaseObjectEventDescription.Changed:
                    // A change that carries an opening makes the grid properties recompute their
                    // field polygons.
                    if (eventArgs.Data is BaseOpening || (eventArgs.Description == BaseObjectEventDescription.Mask && eventArgs.Data == null))
                    {
                        if (Props is BaseGridProperties gridProps) 
                            gridProps.UpdateFieldPolys();
                    }

                    break;
                case BaseObjectEventDescription.Moved:
                    // Moves and rotations of the parent are applied to the grid with the same
                    // data, so the grid follows its parent.
                    Move((Vector3)eventArgs.Data, false);
                    break;
                case BaseObjectEventDescription.Rotated:
                    if (eventArgs.Data is BaseObjectEventDataRotated eventData)
                    {
                        Rotate(eventData.Center, eventData.Axis, eventData.Angle, false);
                    }
                    break;
            }
        }

        public override void Delete(bool createUndoEntry)
        {
            // Set first, so that any ChangeRowVisibility call from here on returns at once.
            _removedElements = true;
            base.Delete(createUndoEntry);
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        protected override void OnApplyingData(ApplyingDataCancelEventArgs eventArgs)
        {
            // The first BaseGridProperties among the incoming data objects receives the current
            // Props through SetUpdateState before the base applies the data; the cast of Props
            // throws if it is of another type.
            BaseGridProperties oldProps = null;
            var gridProps = (BaseGridProperties) Props;
            foreach (var dataObject in eventArgs.DataObjects)
            {
                oldProps = dataObject as BaseGridProperties;
                if (oldProps != null)
                    break;
            }
            oldProps?.SetUpdateState(gridProps);
            base.OnApplyingData(eventArgs);
        }

        public Vector3List AnchorPoints => _anchorPoints;

        /// <summary>
        /// Gathers every contour point and edge of the surfaces of visible GridFields in the grid's
        /// local plane, turns them into 3D values and transforms each whole list once into world
        /// space.
        /// </summary>
        internal void CreateAnchorPoints()
        {
            _anchorPoints.Clear();
            _measureIntersectionLines.Clear();
            foreach (var row in _rows)
            {
                foreach (var baseGridField in row.Fields.GridFields)
                {
                    if (baseGridField is GridField field && field.State == FieldState.Visible)
                    {
                        foreach (var p in field.Surfaces)
                        {
                            foreach (var contour in p.Contours)
                            {
                                foreach (var point in contour.Points)
                                {
                                    _anchorPoints.Add(new Vector3(point));
                                }

                                foreach (var line2 in contour.GetEdges())
                                {
                                    _measureIntersectionLines.Add(new Line3(line2));
                                }
                            }
                        }
                    }
                }
            }
            _anchorPoints.Transform(Transformation.Matrix);
            _measureIntersectionLines.Transform(Transformation.Matrix);
        }

        public bool IsObjectContainer => false;

        public Line3List MeasureIntersectionLines => _measureIntersectionLines;
    }
}
