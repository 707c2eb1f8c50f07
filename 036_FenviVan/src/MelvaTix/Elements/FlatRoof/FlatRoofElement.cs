    using System;
    using System.Drawing;
    using System.Runtime.Serialization;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Roof;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Hatchures;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyCore.V2D;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using static Torvolio.CyMath.Util;
    using Torvolio.CyRoof;
    using Torvolio.CySolid;
    using Torvolio.PrilaZo;
    using Torvolio.CyVisu;
    using Torvolio.CyVisu.Public;

    namespace FenviVan.MelvaTix.Elements.FlatRoof
    {
        /// <summary>
        ///   Compoment class for FlatRoofElement
        /// </summary>
        [Serializable]
        public class FlatRoofElement : AECElement, IReshapeable, ICustomTaskProvider, IAECTreeElement
        {
            /// <summary>
            ///
            /// </summary>
            /// <param name="doc"></param>
            /// <param name="props"></param>
            /// <param name="windProps"></param>
            public FlatRoofElement(Document doc, FlatRoofProperties props, FlatRoofWindZoneProperties windProps) : base(doc)
            {
                // The warning is shown at most once per session after the user ticks the box,
                // because ShowMsg is static and shared by all flat roofs; it never blocks
                // creation, only informs.
                if (ShowMsg)
                {
                    // CalcPitch returns radians; 0.0873 rad converts to about 5.0 degrees here.
                    var angle = props.CalcPitch() * 180.0 / Math.PI;
                    // The tolerance below 5 keeps a pitch that rounds to exactly 5.0 degrees from
                    // slipping past the check through floating-point error.
                    if (angle > 4.9999)
                    {
                        Console.Beep();
                        angle = Math.Round(angle, 1);
                        var strAngle = $"{angle:F1}";
                        var dlg = new FlatRoofWarning1055(string.Format(ResourceHelper.GetString("strFlatroofWindzoneWarning001"), strAngle), ResourceHelper.GetString("strFlatroofWindzoneWarning002"));
                        dlg.ShowDialog();
                        // CallAgain is false when the "don't show again" box is ticked, which
                        // silences the warning for every later roof.
                        ShowMsg = dlg.CallAgain;
                    }
                }
                // Add properties to list of configurable properties.
                objectProps.Add(props.Clone() as FlatRoofProperties);
                // Both property sets are stored as clones so later edits to the caller's objects
                // do not reach this element.
                objectProps.Add(windProps.Clone() as FlatRoofWindZoneProperties);
                var p = Props;
                // The overhang list needs one entry per contour vertex, because CreateSurface
                // moves each edge by its own value; a contour with 4 points and a default of 0.5
                // gives four entries of 0.5.
                var list = new double[p.Contour.Points.Count];
                for (var i = 0; i < list.Length; i++)
                    list[i] = p.DefaultOverhang;
                p.OverhangList = list;
                // Rebuild must run after OverhangList is set, since CreateSurface reads it to
                // build the outside polygon and the wind zone child.
                Rebuild(true);
            }

            /// <summary>
            ///   Copy constructor.
            /// </summary>
            /// <param name="source">A FlatRoofElement used as the source to initialize the clone.</param>
            public FlatRoofElement(FlatRoofElement source) : base(source)
            {
            }

            /// <summary>
            ///   Deserializing constructor
            /// </summary>
            /// <param name="info">The SerializationInfo object.</param>
            /// <param name="context">The StreamingContext object.</param>
            public FlatRoofElement(SerializationInfo info, StreamingContext context) : base(info, context)
            {
                // Elements stored with no flags get flag 1 set on load, so older files do not come
                // back with an empty flag set.
                if (ObjectFlags == 0u)
                    ObjectFlags |= BaseObjectFlags.ComplexRepresentation2D;
            }

            /// <summary>
            ///   Calculates a new body for the FlatRoofElement object.
            /// </summary>
            public override void ConstructSolidGeometry()
            {
                base.ConstructSolidGeometry();
            }

            /// <summary>
            ///   Indicates that the attributes of the base object were changed in the AttributeEditor.
            /// </summary>
            /// <param name="eventArgs">Object containing information about the changes.</param>
            protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
            {
                // A null change description is treated as a full change, so the roof is rebuilt
                // unless the tree update rebuilds it.
                base.OnAppliedData(eventArgs);
                if (eventArgs == null || eventArgs.EventArgs == null)
                {
                    if (!IsTreeElement)
                        Rebuild(true);
                }
                else
                    switch (eventArgs.EventArgs.Reason)
                    {
                        // Geometry changes rebuild the solid and replace the scene node, because
                        // the old node still holds the previous shape.
                        case DialogChangeReason.BaseProperties:
                            ConstructSolidGeometry();
                            visualizationObject = CreateVisualizationObject();
                            break;

                        // Display-only changes keep the geometry and refresh the existing
                        // visualization.
                        case DialogChangeReason.Display:
                            UpdateVisualizationObject();
                            break;
                    }
            }

            private void DrawInto2DView(ViewMan2D viewMan, FlatRoofProperties p)
            {
                try
                {
                    // The outside polygon is built lazily, so it may not exist yet on the first
                    // draw after loading.
                    if (p.OutsidePoly == null)
                        ConstructSolidGeometry();
                    // Zeichnen des Zuschnittes als flächige Hatchur (mit sichtbarer Überhöhung ).
                    var lp = new LineProperties();
                    var fp = new HatchFillProperties(FillStyle.Solid, Color.Gray);
                    // The fill is forced to alpha 25 of 255, about 10% opacity, so the filled
                    // overhang area stays see-through over items drawn below it.
                    if (fp.FillColor.A != 25)
                    {
                        var color = Color.FromArgb(25, fp.FillColor);
                        fp.FillColor = color;
                    }

                    // The cut-out fill is drawn one priority level below the dashed contour, so
                    // the contour line stays on top.
                    viewMan.InsertPoly3(this, p.OutsidePoly, lp, fp, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable, drawingPriority - 1);
                    // Zeichnen der gestrichelten Zuschneidekante.
                    fp = new HatchFillProperties(FillStyle.Transparent, Color.Gray);
                    lp = new LineProperties();
                    lp.PenStyle = PenStyle.Dashed;
                    // The dashed line is the drawn contour before overhangs, shown inside the
                    // filled outside polygon.
                    viewMan.InsertPoly3(this, p.Contour, lp, fp, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable, drawingPriority);
                }
                catch
                {
                }
            }

            /// <summary>
            ///
            /// </summary>
            /// <param name="viewMan"></param>
            public override void Insert2DRep(ViewMan2D viewMan)
            {
                var p = FlatRoofProps;
                if (p == null)
                    return;

                if (viewMan is ViewManTopView)
                    DrawInto2DView(viewMan, p);
            }

            /// <summary>
            /// Builds a zero-thickness solid from the top face and a reversed copy as the bottom
            /// face; returns null if construction fails.
            /// </summary>
            internal Solid CreateSolid(Poly3 poly, int flags)
            {
                try
                {
                    var solid = new Solid();
                    var faces = new Poly3List();
                    AECRoofElement.AddFacePoly(faces, poly);
                    //Unterseite berechnen
                    var poly_Bottom = new Poly3(poly);
                    // Reversing the point order flips the face normal, so the bottom face points
                    // away from the top face.
                    poly_Bottom.Points.Reverse();
                    AECRoofElement.AddFacePoly(faces, poly_Bottom);
                    // Anhand der Randpolygone erstellen.
                    solid.Construct(faces, flags);
                    // Clearing the texture matrix matters because the material texture is removed
                    // later anyway.
                    solid.TextureMatrixInverted = null;
                    return solid;
                }
                catch
                {
                    return null;
                }
            }

            public override ISceneNode GetVisualizationObject()
            {
                var p = FlatRoofProps;
                // The scene node is built from OutsidePoly, so it has to exist before the node is
                // created.
                if (p != null && p.OutsidePoly == null)
                    ConstructSolidGeometry();
                // The node is cached and reused until Rebuild disposes it or a property change
                // replaces it.
                if (visualizationObject == null)
                {
                    visualizationObject = SceneManager.CreateGroupNode();
                    visualizationObject.GUID = objectGuid;
                    // Der Körper des FlachDaches
                    if (p != null)
                    {
                        var fillColor = Color.Gray;
                        var body = CreateSolid(p.OutsidePoly, 0);
                        if (body != null)
                        {
                            var body_visu = body.VisualizationObject(VisualizationMaterials);
                            if (body_visu.Material != null)
                            {
                                // Color4 takes channels from 0 to 1, so the byte values are
                                // divided by 255; gray (128) gives about 0.502.
                                var red = fillColor.R / 255.0;
                                var green = fillColor.G / 255.0;
                                var blue = fillColor.B / 255.0;
                                body_visu.Material.BaseColor = new Color4(red, green, blue);
                                body_visu.Material.BaseTexture = null;
                                body_visu.Material.Transparency = 0.0;
                            }

                            visualizationObject.AddChild(body_visu);
                        }
                    }

                    visualizationObject.Selectable = true;
                    // LockDispose keeps the view from disposing the cached node that this element
                    // still holds.
                    visualizationObject.LockDispose = true;
                }

                return visualizationObject;
            }

            /// <summary>
            ///   Adds a three-dimensional visualization object of the object to the visualization engine.
            /// </summary>
            /// <param name="viewMan">Window in which to draw.</param>
            public override void Insert3DRep(ViewMan3D viewMan)
            {
                try
                {
                    var visuObject = GetVisualizationObject();
                    if (visuObject != null)
                    {
                        visuObject.Selected = objectSelected;
                        visuObject.Highlighted = objectHighlighted;
                        viewMan.InsertVisualizationObject(this, visuObject);
                    }
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
            }

            /// <summary>
            ///   Retrieves the area of this element as a 2D polygon relativ to the given ViewMan2D.
            /// </summary>
            /// <param name="viewMan">The ViewMan the polygon shall be returned for.</param>
            /// <returns>Polygon of this element.</returns>
            public override Poly2 GetPoly2D(ViewMan2D viewMan)
            {
                var existingProps = Props;
                // A contour with no edges falls back to the base polygon. Other 2D views also fall
                // back, because only the top view and the section view map the contour.
                if (existingProps != null && existingProps.Contour.EdgeCount > 0)
                    if (viewMan == null || viewMan is ViewManTopView)
                        return new Poly2(existingProps.Contour, AxisType.Y);
                    else if (viewMan is ViewManSection)
                        return new Poly2(viewMan.WCtoViewManC(existingProps.Contour), AxisType.Y);
                return base.GetPoly2D(viewMan);
            }

            /// <summary>
            ///   Translates the contour geometry.
            /// </summary>
            /// <param name="translation">Vector for translation.</param>
            /// <param name="createUndoEntry">Whether to create an undo entry or not.</param>
            public override void Move(Vector3 translation, bool createUndoEntry)
            {
                // Only the contour is moved. The outside polygon and wind zone stay stale until
                // the next rebuild.
                base.Move(translation, createUndoEntry);
                var p = Props;
                if (p != null)
                {
                    // Fußpunkt der Fläche verschieben.
                    p.Contour.Translate(translation);
                }
            }

            /// <summary>
            ///   Rotates around a provided point and axis.
            /// </summary>
            /// <param name="center">Center.</param>
            /// <param name="axis">Axis.</param>
            /// <param name="angle">Angle.</param>
            /// <param name="createUndoEntry">Whether to create an undo entry or not.</param>
            public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
            {
                base.Rotate(center, axis, angle, createUndoEntry);
                var p = Props;
                if (p != null)
                {
                    //Fußpunktpolygon rotieren
                    p.Contour.Rotate(center, axis, angle);
                }
            }

            /// <summary>
            ///   Trasforms with a provided matrix.
            /// </summary>
            /// <param name="matrix">Transformation matrix.</param>
            /// <param name="createUndoEntry">Whether to create an undo entry or not.</param>
            public override void Transform(Matrix4 matrix, bool createUndoEntry)
            {
                base.Transform(matrix, createUndoEntry);
                var p = Props;
                if (p != null)
                    p.Contour.Transform(matrix);
            }

            /// <summary>
            ///   Called by the engine if a grip point is to be moved.
            /// </summary>
            /// <param name="reshapeData">Change data.</param>
            /// <param name="createUndoEntry">true to create an undo entry for this reshaping, otherwise false.</param>
            public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
            {
                base.Reshape(reshapeData, createUndoEntry);
                var p = Props;
                if (p == null)
                    return;
                var oldGeo = reshapeData.oldGeo as Poly3;
                var newGeo = reshapeData.newGeo as Poly3;
                // A reshape needs both old and new geometry as polygons. Without them, or with an
                // empty contour, it is ignored.
                if (oldGeo != null && newGeo != null && p.Contour.EdgeCount >= 1)
                {
                    // If the number of vertices changed, rebuild the overhang list.
                    if (newGeo.Points.Count != FlatRoofProps.Contour.Points.Count)
                    {
                        // When vertices are added or removed, each new edge k inherits the
                        // overhang of the old edge it matches, so edges the user did not touch
                        // keep their values.
                        var list = new double[newGeo.Points.Count];
                        for (var k = 0; k < newGeo.Points.Count; k++)
                        {
                            // Wrapping with the modulo treats the last edge as the one closing
                            // back to vertex 0.
                            var next = (k + 1) % newGeo.Points.Count;
                            var currVertex = newGeo.Points[k];
                            var nextVertex = newGeo.Points[next];
                            // Find old position.
                            var oldVertexBefore = -1;
                            // First it tries to find the next vertex among the old points, within
                            // a 1e-5 tolerance. This matches by position only, not by edge.
                            for (var o = 0; o < oldGeo.Points.Count && oldVertexBefore < 0; o++)
                                if (nextVertex.GetDistanceTo(oldGeo.Points[o]) < 1e-05)
                                    oldVertexBefore = (o + oldGeo.Points.Count - 1) % oldGeo.Points.Count;
                            // Otherwise search backwards for the current vertex.
                            if (oldVertexBefore < 0)
                            {
                                // Failing that, it walks the old points backwards from index k-1
                                // and wraps below 0, looking for the current vertex.
                                var o = k - 1;
                                for (var l = 0; l < oldGeo.Points.Count && oldVertexBefore < 0; l++)
                                {
                                    if (o < 0)
                                        o += oldGeo.Points.Count;
                                    if (o >= oldGeo.Points.Count)
                                        o %= oldGeo.Points.Count;
                                    if (currVertex.GetDistanceTo(oldGeo.Points[o]) < 1e-05)
                                        oldVertexBefore = o;
                                    o--;
                                }
                            }

                            // Fill new list.
                            if (oldVertexBefore >= 0)
                                list[k] = FlatRoofProps.OverhangList[oldVertexBefore];
                            // Edges with no match in the old outline, such as new edges between
                            // two moved points, get no overhang.
                            if (oldVertexBefore < 0)
                                list[k] = 0.0;
                        }

                        // The list is replaced before the contour is copied, so its length matches
                        // the new vertex count when CreateSurface runs.
                        FlatRoofProps.OverhangList = list;
                        p.Contour.CopyValuesFrom(newGeo);
                        FlatRoofProps.CreateSurface();
                    }
                    else
                        p.Contour.CopyValuesFrom(newGeo);
                    // The subtree rebuild also refreshes the wind zone child from the reshaped
                    // contour.
                    BuildSubTree();
                }
            }

            private void BuildSubTree()
            {
                // Inside a session tree, updates go through the tree so parent and child stay
                // consistent. Free-standing roofs are rebuilt directly.
                if (IsTreeElement || IsPartOfTree)
                {
                    var root = GetRoot();
                    if (ReferenceEquals(this, root))
                    {
                        var updateData = GetUpdateData(TreeMutationReason.MutationInit);
                        UpdateTree(Document.UndoMode.NoUndo, updateData, false, true, false);
                    }
                    else
                        UpdateBough(this, Document.UndoMode.NoUndo);
                }
                else
                    Rebuild(true);
            }

            /// <summary>
            ///   Checks whether the object can be modified in the given way.
            /// </summary>
            /// <param name="modification">Type of modification.</param>
            /// <returns>true if modifiable, otherwise false.</returns>
            public override bool IsMutableBy(Modifications modification)
            {
                // No transformations are supported.
                if (FlagSet.AnyFlagsSet(modification, Modifications.TransformationModifications))
                    return false;
                // Move, Rotate and Transform are still overridden, but this check stops them from
                // being offered as modifications.
                return true;
            }

            /// <summary>
            ///   Constrains vertex modifications to the plane of the contour.
            /// </summary>
            /// <param name="tool">Active tool object.</param>
            /// <param name="modification">Currently performed modification.</param>
            /// <returns>ToolConstraint or null, if constraints are not supported.</returns>
            public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
            {
                var p = Props;
                if (p != null && FlagSet.AnyFlagsSet(modification, Modifications.MoveVertex))
                    return new ToolConstraintPlane(p.Contour.GetPolygonPlane());
                return base.GetMutationConstraint(tool, modification);
            }

            /// <summary>
            /// Returns a copy of the current instance.
            /// </summary>
            /// <returns>A new FlatRoofElement.</returns>
            public override object Clone()
            {
                var clone = new FlatRoofElement(this);
                // A copy gets a new identity so it never shares a GUID with its source.
                clone.objectGuid = Guid.NewGuid();
                return clone;
            }

            /// <summary>
            ///   Reacts on a BaseProperties change as session tree element.
            /// </summary>
            /// <param name="sender">Sender element.</param>
            /// <param name="data">optional data.</param>
            public virtual void RebuildTree(AECElement sender, object data)
            {
                try
                {
                    Rebuild(true);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex.StackTrace, LoggingType.Error);
                }
            }

            /// <summary>
            ///   Provides a fresh instance of this object
            ///   which is meant to be a backup for a future undo process.
            /// </summary>
            /// <returns>A fresh instance of this element and all childs.</returns>
            public override object CloneUndo()
            {
                // Undo snapshots include the children, so the wind zone is restored together with
                // the roof.
                return CloneWithChildren(null, true, null, true) as FlatRoofElement;
            }

            /// <summary>
            ///   Returns the name of the FlatRoof type.
            /// </summary>
            /// <param name="nameCase">Type of name to return.</param>
            /// <returns>The name of the FlatRoof type.</returns>
            public override string GetTypeName(TypeNameCase nameCase)
            {
                switch (nameCase)
                {
                    case TypeNameCase.Plural:
                        return ResourceHelper.GetString("strSolarAreaPlural");
                    case TypeNameCase.Genitive:
                        return ResourceHelper.GetString("strSolarAreaGenitive");
                    default:
                    case TypeNameCase.Singular:
                        return ResourceHelper.GetString("strSolarAreaSingular");
                }
            }

            /// <summary>
            /// Called by the BaseObject when a notification event is fired.
            /// </summary>
            /// <param name="eventArgs">Contents of notification.</param>
            protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
            {
                base.OnBaseObjectNotification(eventArgs);
            }

            /// <summary>
            ///   Reconstructs references after copy.
            /// </summary>
            public override void OnReconstructReferences()
            {
                base.OnReconstructReferences();
            }

            public override void OnReconstructSolidGeometry()
            {
                base.OnReconstructSolidGeometry();
                // After a load or copy the derived geometry is not stored reliably, so it is
                // rebuilt from the contour and overhangs.
                Rebuild(true);
            }

            /// <summary>
            /// Specifies whether the IReshapeable object can be reshaped in the given way.
            /// </summary>
            /// <param name="modification"></param>
            public bool IsModifiableBy(ReshapeModifications modification)
            {
                return true;
            }

            /// <summary>
            /// Specifies wheter the IReshapeable object should be reshaped at once or not.
            /// </summary>
            /// <value>true, if the object is to be reshaped at once, otherwise false.</value>
            public bool AlwaysReshape3D => false;

            /// <summary>
            /// Accesses the implementation-specific geometric data of the IReshapeable object.
            /// </summary>
            public IGeo3D GeometricData
            {
                get
                {
                    try
                    {
                        var p = Props;
                        return p == null
                          ? null
                          : new Poly3(p.Contour);
                    }
                    catch
                    {
                        return null;
                    }
                }
            }

            /// <summary>
            /// Returns the reshape plane.
            /// </summary>
            /// <value>The reshape plane.</value>
            public Plane ReshapePlane
            {
                get
                {
                    try
                    {
                        var p = Props;
                        return p == null
                          ? null
                          : p.Contour.GetPolygonPlane();
                    }
                    catch
                    {
                        return null;
                    }
                }
            }

            /// <summary>
            /// Specifies whether nnumeric reshape process of the unterlying geometry is supported by this object.
            /// </summary>
            public bool IsReshapeableNumeric => false;

            /// <summary>
            /// Specifies the views in which the object can be reshaped.
            /// </summary>
            public AllowedReshapeViews AllowedViews
            {
                // Reshaping is offered only in section views, and writes to this property are
                // ignored.
                get => AllowedReshapeViews.SectionView;
                set { }
            }

            /// <summary>
            /// Specifies whether the IReshapeable object should be reshaped at once or not.
            /// </summary>
            /// <value>true, if the object is to be reshaped at once, otherwise false.</value>
            public bool ResizeAtOnce => false;

            #region Class methods and properties

            /// <summary>
            ///   Returns FlatRoofProperties or null.
            /// </summary>
            public FlatRoofProperties Props => objectProps.GetTypedObject(typeof(FlatRoofProperties)) as FlatRoofProperties;

            /// <summary>
            ///   Property page interface.
            /// </summary>
            public FlatRoofProperties FlatRoofProps => objectProps.GetTypedObject(typeof(FlatRoofProperties)) as FlatRoofProperties;

            /// <summary>
            ///   Zone properties
            /// </summary>
            public FlatRoofWindZoneProperties WindZoneProps => objectProps.GetTypedObject(typeof(FlatRoofWindZoneProperties)) as FlatRoofWindZoneProperties;

            public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
            {
                return true;
            }

            /// <summary>
            /// Asks object, whether it supports custom tasks.
            /// </summary>
            /// <param name="customTasks">Custom tasks list.</param>
            /// <returns>true on success, otherwise false.</returns>
            public bool AddCustomTasks(CustomTaskList customTasks)
            {
                if (customTasks == null)
                    throw new BaseArgumentNullException(nameof(customTasks));
                return true;
            }

            /// <summary>
            ///   Forces the rebuild of the object taking changes after the last
            ///   settings into account.
            /// </summary>
            /// <remarks>
            ///   This call forces the rebuild of the object taking changes after the last
            ///   settings into account. The invalidate call recalculates the height and
            ///   invalid visualization objects and forces an insert at the next repaint call.
            /// </remarks>
            public void Rebuild(bool contourChanged)
            {
                try
                {
                    // The cached scene node is dropped first, so the next display builds it again
                    // from the new outside polygon.
                    DisposeVisualizationObject(false);
                    var props = FlatRoofProps;
                    props.CreateSurface();
                    var outsideee = props.OutsidePoly;
                    // Find the longest edge of the outside polygon.
                    var index = -1;
                    // Starting at MinValue guarantees that the first edge is taken. The 0.0001
                    // margin lets only a clearly longer edge replace the current longest one.
                    var biggest_distance = double.MinValue;
                    Vector3 pnt_end = null;
                    for (var i = 0; i < outsideee.Points.Count; i++)
                    {
                        var next = (i + 1) % outsideee.Points.Count;
                        var pnt_start = outsideee.Points[i];
                        pnt_end = outsideee.Points[next];
                        var dist = pnt_start.GetDistanceTo(pnt_end);
                        if (dist > biggest_distance + 0.0001)
                        {
                            biggest_distance = dist;
                            index = i;
                        }
                    }

                    // No edges found.
                    if (index < 0)
                        return;
                    // Create wind zone if missing.
                    FlatRoofWindZoneElement windZone = null;

                    var list = FindChildren(typeof(FlatRoofWindZoneElement), false);
                    if (list.Count > 0)
                    {
                        windZone = list[0] as FlatRoofWindZoneElement;
                        // When the vertex count changes, the wind zone's per-edge data is resized
                        // before the new shape is copied into it.
                        if (windZone.RoofSurface != null && windZone.RoofSurface.Points.Count != FlatRoofProps.OutsidePoly.Points.Count)
                            WindZoneProps.CreateItems(FlatRoofProps.OutsidePoly.Points.Count);
                        // Use same shape.
                        windZone.RoofSurface = FlatRoofProps.OutsidePoly;
                        // The roof owns the wind settings: its copy goes to the child here and
                        // comes back after the zones are recalculated below.
                        windZone.WindProperties.CopyValuesFrom(WindZoneProps);
                    }
                    else
                    {
                        windZone = new FlatRoofWindZoneElement(Document, WindZoneProps.Clone() as FlatRoofWindZoneProperties, FlatRoofProps.OutsidePoly);
                        AddChildElement(windZone, false);
                    }

                    // Remove surplus wind zones.
                    for (var i = 1; i < list.Count; i++)
                        RemoveChildElement(list[i] as AECElement, false);
                    if (windZone != null)
                    {
                        // Update wind zone geometry.
                        var geometry = new Poly3List();
                        geometry.Add(FlatRoofProps.OutsidePoly);
                        // Zones and factors must be recalculated before orientation factors and
                        // the solid, because these later steps use the newer zone layout.
                        windZone.UpdateSurface(geometry);
                        windZone.UpdatePolygonZones(geometry);
                        windZone.UpdatePolyGeometry();
                        windZone.ConstructSolidGeometry();
                        // Values worked out by the wind zone are copied back, so the roof's
                        // properties dialog shows them.
                        WindZoneProps.CopyValuesFrom(windZone.WindProperties);
                    }

                    ConstructSolidGeometry();
                }
                catch
                {
                }
            }

            /// <summary>
            ///   Let's an element update a bough part in the usual session tree way.
            /// </summary>
            /// <param name="undoMode">Whether to provide undo data.</param>
            /// <param name="updateData">Optional update data.</param>
            /// <param name="reactive">True to indicate update by change, otherwise false.</param>
            /// <param name="replace">true if update mutation shall be flagged "Renew"-otherwise "Update.</param>
            /// <param name="sendEvents">Whether the update shall send notifications.</param>
            public override void UpdateTree(Document.UndoMode undoMode, object updateData, bool reactive, bool replace, bool sendEvents)
            {
                // The roof rebuilds itself before the base tree update, so children see the new
                // outside polygon.
                Rebuild(true);
                base.UpdateTree(undoMode, updateData, reactive, replace, sendEvents);
            }

            /// <summary>
            /// Static, so one choice in the dialog applies to every flat roof for the rest of the
            /// process.
            /// </summary>
            private static bool ShowMsg = true;

            #endregion Class methods and properties
        }
    }
