namespace Torvolio.CaltaRa.Elements;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Groups;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Windows.Forms;
using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;
using Util = Torvolio.CyMath.Util;

/// <summary>
/// Baseclass for interior, exterior and party walls
/// </summary>
public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider,
                                IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable
{
    private static readonly LineProperties baseWallLineProps = new(LineStyle.Solid, 0.0f, Color.Black);
    private static readonly HatchFillProperties baseWallFillProps = new (FillStyle.Solid, Color.OrangeRed);

    /// <summary>
    /// Sets the intersectionmode of wall, if it contains a moveable element only the move is possible
    /// </summary>
    public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
    {
        // A pasted wall gets full intersection by default. A moveable wall is limited to adjusting
        // itself only, so pasting it leaves the walls around it unchanged.
        Props.IntersectionMode = IntersectionMode.Always;
        if (Props.WallType == WallType.Moveable)
        {
            Props.IntersectionMode = IntersectionMode.AdjustItselfOnly;
        }

        // Base handling runs after the mode is set, so it already sees the final intersection
        // mode.
        base.OnPastedObject(eventArgs);
    }

    #region Methods

    /// <summary>
    /// Reshape
    /// </summary>
    /// <param name="reshapeData">Reshape data</param>
    /// <param name="createUndoEntry">Undo support</param>
    public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
    {
        // Base reshaping runs first. Only a new Line3 geometry rebuilds the wall; other geometry
        // types only get the base handling.
        base.Reshape(reshapeData, createUndoEntry);
        switch (reshapeData)
        {
            case { newGeo: Line3 newLine }:
            {
                // The center line is copied in place so that other holders of the same instance
                // see the new end points.
                centerLine.CopyValuesFrom(newLine);
                Length = centerLine.Length;
                // Reset and both rebuilds must follow the length update, because the primal and
                // solid geometry are derived from the center line and the length.
                Reset();
                BuildPrimalGeometry(false);
                ConstructSolidGeometry();
                break;
            }
        }
    }

    /// <summary>
    /// Move wall by specified translation vector
    /// </summary>
    /// <param name="translation">Translation vector</param>
    /// <param name="createUndoEntry">Undo support</param>
    public override void Move(Vector3 translation, bool createUndoEntry)
    {
        // Every plan-level cache is shifted along with the wall, so no geometry rebuild is needed.
        // The levels take only the z part, and the 2D polygons take only x and y.
        base.Move(translation, createUndoEntry);
        centerLine.Translate(translation);
        lowerLevel += translation.z;
        upperLevel += translation.z;
        topViewEdges.Translate(translation.x, translation.y);
        topViewEdgesIntersected.Translate(translation.x, translation.y);
        innerPoly.Translate(translation.x, translation.y);
        // All four wall sides carry segments, and each segment holds its own plan coordinates that
        // must move with the wall.
        for (int i = 0; i < 4; i++)
        {
            foreach (Wall.WallSegment segment in wallSides[i].Segments)
            {
                segment.Translate(translation.x, translation.y);
            }
        }
    }

    /// <summary>
    /// Rotates the wall.
    /// </summary>
    /// <param name="center">Point of rotation.</param>
    /// <param name="axis">Axis of rotation (normally unit z).</param>
    /// <param name="angle">Angle.</param>
    /// <param name="createUndoEntry">Undo support</param>
    /// <remarks>
    /// Attention: Direction (0|0|1) stays unchanged!
    /// </remarks>
    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
        if (axis.z != 1.0d)
        {
            return;
        }

        base.Rotate(center, axis, angle, createUndoEntry);
        centerLine.Rotate(center, axis, angle);
        // The direction is recomputed from the rotated center line rather than rotated itself, so
        // it stays a unit vector in the plan and its z stays as the center line gives it.
        direction = centerLine.p2 - centerLine.p1;
        direction.Normalize();
    }

    /// <summary>
    /// Mirror the wall via the specified plane
    /// </summary>
    /// <param name="center">Center</param>
    /// <param name="axis">Axis</param>
    /// <param name="createUndoEntry">Undo support</param>
    public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
    {
        base.Mirror(center, axis, createUndoEntry);
        // The center line is mirrored with the wall's placement (axis is the mirror plane's normal).
        centerLine.Transform(Matrix4.Mirror(new Plane(axis, center)));
        direction = centerLine.p2 - centerLine.p1;
        direction.Normalize();
        WallSide wallSide;
        Line2 l2D = new(centerLine);
        // For each opening, the side is chosen by testing its insertion point against the center
        // line projected to the plan. The result of GetNormal is not kept.
        foreach (BaseOpening opening in Openings)
        {
            Vector3 pos = opening.Transformation.ExtractTranslate();
            if (l2D.OnLeftSide(new Vector2(pos)))
            {
                wallSide = WallSides[WallSideType.Left];
            }
            else
            {
                wallSide = WallSides[WallSideType.Right];
            }

            wallSide.GetNormal();
        }

        // The four wall sides are indexed 0 to 3, and mirroring swaps each side with the one two
        // positions further on. Example: side 1 becomes 3, and side 3 becomes 5, which wraps to 1.
        selectedBearingSide += 2;
        // A value of 4 or more is wrapped modulo 4. So 2 becomes 4 and then 0, and 3 becomes 5
        // and then 1.
        if (selectedBearingSide >= 4)
        {
            selectedBearingSide -= 4;
        }
    }

    /// <summary>
    /// Mirror the wall via the specified plane
    /// </summary>
    /// <param name="plane">The mirror plane</param>
    /// <param name="createUndoEntry">Undo support</param>
    public override void Mirror(Plane plane, bool createUndoEntry)
    {
        base.Mirror(plane, createUndoEntry);
        // This gives the same swap of bearing side, with the same wrap modulo 4, as the other
        // Mirror overload.
        selectedBearingSide += 2;
        if (selectedBearingSide >= 4)
        {
            selectedBearingSide -= 4;
        }
    }

    /// <summary>
    /// Transform BaseWall with Matrix
    /// </summary>
    /// <param name="matrix">Transform matrix.</param>
    /// <param name="createUndoEntry">Undo support</param>
    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
        base.Transform(matrix, createUndoEntry);
        centerLine.Transform(matrix);

        // The levels are taken from the transformed origin instead of being shifted. The upper
        // level is always the lower level plus Height, so a transform cannot change the wall
        // height.
        lowerLevel = transformation.Matrix.Origin.z;
        upperLevel = transformation.Matrix.Origin.z + Height;
        direction = centerLine.p2 - centerLine.p1;
        direction.Normalize();
    }

    /// <summary>
    /// Clone a wall object
    /// </summary>
    /// <returns>The cloned wall object</returns>
    public override object Clone()
    {
        // The copy constructor keeps the GUID, so a fresh one is assigned here. Otherwise the
        // clone would be found in place of the original by GUID lookups such as the fixed
        // intersected wall references.
        BaseWall retval = new (this);
        retval.objectGuid = Guid.NewGuid();

        // clone Props.Material and get visualisation materials from it;
        // keep layout material with it's shared visu material
        retval.Props.Materials.CloneOrInstantiateVisuMaterials();
        // The clone's own visualization material list must be filled from its freshly cloned
        // materials. Otherwise it would share the source wall's list.
        retval.Props.Materials.UpdateVisuMaterials(retval.visualizationMaterials);
        return retval;
    }

    /// <summary>
    /// Clone a wall object for undo
    /// </summary>
    /// <returns>The cloned wall object</returns>
    public override object CloneUndo()
    {
        // Unlike Clone, the GUID and materials are kept, so undo restores the same object
        // identity. The materials keep their places in the visualization material list, so the
        // copy's own list is filled from them as Clone fills it.
        BaseWall retval = new (this);
        retval.Props.Materials.UpdateVisuMaterials(retval.visualizationMaterials);
        return retval;
    }

    /// <summary>
    /// React the re-construction of references
    /// </summary>
    public override void OnReconstructReferences()
    {
        base.OnReconstructReferences();
        var props = Props;
        if (props == null)
        {
            return;
        }

        // Texture transforms beyond the number of materials are dropped from the end. Surplus
        // entries are removed, while missing ones are not added.
        while (props.TextureTransformList.Count > props.Materials.Count)
        {
            props.TextureTransformList.RemoveAt(props.TextureTransformList.Count - 1);
        }

        bool visuMatsFilled = false;
        for (int i = 0; i < props.Materials.Count; i++)
        {
            var aecMaterial = (AECMaterial)props.Materials[i];
            if (aecMaterial == null)
            {
                continue;
            }

            // There may be cases where the materialcatalog contains
            // an older version of a layout/material and there may be
            // references reaching out of visualization material list.
            if (props.Materials[i].VisuMaterialIndex >= visualizationMaterials.Count &&
                visualizationMaterials.Count > i)
            {
                aecMaterial.VisuMaterial = visualizationMaterials[i];
                visuMatsFilled = true;
            }

            // A material without an index or a visualization material gets the one at its own
            // position, but only when the list is long enough.
            if (aecMaterial.VisuMaterialIndex < 0 &&
                aecMaterial.VisuMaterial == null &&
                visualizationMaterials.Count > i)
            {
                aecMaterial.VisuMaterial = visualizationMaterials[i];
                visuMatsFilled = true;
            }

            // The index is reset for every non-null material. From here on, the directly assigned
            // visualization material is what counts.
            aecMaterial.ResetVisuMaterialIndex();
        }

        // A cloning pass is needed only when a material was filled from the shared list above.
        if (visuMatsFilled)
        {
            props.Materials.CloneOrInstantiateVisuMaterials();
        }

        foreach (IAECMaterial mat in props.Materials)
        {
            ((AECMaterial)mat).UpdateVisuMaterials(visualizationMaterials);
        }

        if (beginningWallGuid != Guid.Empty)
        {
            // The GUIDs saved in GetObjectData are turned back into wall references. A GUID that
            // cannot be found, or that is not a wall, gives null.
            beginningWall = Document.FindBaseObjectByGuid(beginningWallGuid) as BaseWall;
        }

        if (endingWallGuid != Guid.Empty)
        {
            endingWall = Document.FindBaseObjectByGuid(endingWallGuid) as BaseWall;
        }
    }

    /// <summary>
    /// React on having constructed the solid geometry.
    /// </summary>
    public override void OnReconstructSolidGeometry()
    {
        base.OnReconstructSolidGeometry();
        // After the solid is rebuilt, the primal plan geometry is rebuilt to match it.
        BuildPrimalGeometry(true);
    }

    /// <summary>
    /// Will be called after deserialization to allow object specific actions
    /// </summary>
    public override void OnDeserializationFinished()
    {
        base.OnDeserializationFinished();
        BaseWallProperties props = Props;
        if (props == null)
        {
            return;
        }

        bool clear = false;
        // A single out-of-range visualization index among the materials discards the whole
        // visualization list, not just that entry.
        foreach (IAECMaterial mat in props.Materials)
        {
            if (((AECMaterial)mat).VisuMaterialIndex >= props.Materials.Count)
            {
                clear = true;
            }
        }

        if (clear)
        {
            // Might be the case for walls from a catalog...
            visualizationMaterials.Clear();
            foreach (IAECMaterial mat in props.Materials)
            {
                ((AECMaterial)mat).ResetVisuMaterialIndex();
            }

            props.Materials.CloneOrInstantiateVisuMaterials();
            foreach (IAECMaterial mat in props.Materials)
            {
                ((AECMaterial)mat).UpdateVisuMaterials(visualizationMaterials);
            }
        }

        // Additional wall properties registered for this wall type are added as clones. A property
        // type the wall already has is kept, so repeated calls never add duplicates.
        foreach (IAdditionalWallProperty wallProps in Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseWall),
                                                                                                               (int)Props.WallType).OfType<IAdditionalWallProperty>())
        {
            if (Properties.GetTypedObject(wallProps.GetType()) != null)
            {
                continue;
            }

            if (wallProps is not BaseProperties prop)
            {
                continue;
            }

            Properties.Add(prop.Clone() as BaseProperties);
        }
    }

    /// <summary>
    /// Adds wall points relative to the first point as toggle offsets.
    /// </summary>
    /// <param name="toggleOffsets">list to fill up with offsets to the first point</param>
    /// <param name="modification">modification</param>
    /// <returns>True for success.</returns>
    public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
    {
        // The order of the offsets is edge 0, edge 1, center end, edge 2, edge 3. Each offset
        // points from a wall point back to the start of the center line.
        toggleOffsets.Add(centerLine.p1 - new Vector3(topViewEdges[0]));
        toggleOffsets.Add(centerLine.p1 - new Vector3(topViewEdges[1]));
        toggleOffsets.Add(centerLine.p1 - centerLine.p2);
        toggleOffsets.Add(centerLine.p1 - new Vector3(topViewEdges[2]));
        toggleOffsets.Add(centerLine.p1 - new Vector3(topViewEdges[3]));

        return true;
    }

    /// <summary>
    /// Gets the localized type name of the wall
    /// </summary>
    /// <param name="nameCase">The grammatical case</param>
    /// <returns>The type name</returns>
    public override string GetTypeName(TypeNameCase nameCase)
    {
        switch (nameCase)
        {
            case TypeNameCase.Singular:
                return ResourceHelper.GetString("strWallSingular");
            case TypeNameCase.Plural:
                return ResourceHelper.GetString("strWallPlural");
            case TypeNameCase.Genitive:
                return ResourceHelper.GetString("strWallGenitive");
            default:
                return base.GetTypeName(nameCase);
        }
    }

    /// <summary>
    /// Prepares the property page dialog of the wall
    /// </summary>
    /// <param name="args">Page dialog arguments</param>
    /// <returns>The list of dialog data</returns>
    public override IList PreparePageDialog(CyDialogPageArgs args)
    {
        if (args == null)
        {
            return null;
        }

        args.PageDialog.Text = ResourceHelper.GetString("strWall");
        IList dialogData = AddDialogPages(args);
        args.PageDialog.DataEventHandling = PageEventHandlingType.AllPages;
        args.PageDialog.DefaultsEventHandling = PageEventHandlingType.CurrentPage;
        args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;
        return dialogData;
    }

    /// <summary>
    /// Walls are intersected by the AEC manager
    /// </summary>
    /// <returns>Always true</returns>
    public override bool IsHandledByAECManagerIntersection()
    {
        return true;
    }

    /// <summary>
    /// Adds a child element; openings are cut out of the wall
    /// </summary>
    /// <param name="childElement">The child element</param>
    /// <param name="undoRedo">Undo support</param>
    /// <returns>Index of the added child</returns>
    public override int AddChildElement(IAECElement childElement, bool undoRedo)
    {
        // The opening is adjusted before it is added, so the base class stores it already aligned
        // to the wall.
        if (childElement is BaseOpening opening)
        {
            ManageOpeningHolding(opening);
        }

        int index = base.AddChildElement(childElement, undoRedo);
        // Cutting, the event and the room update run only when the base class accepted the child,
        // which a negative index rules out.
        if (index >= 0 && childElement is BaseOpening addedOpening)
        {
            CutOutOpening(addedOpening);
            FireBaseObjectModifiedEvent(BaseObjectEventDescription.None, childElement, true);
            AECManager.UpdateRooms(this);
        }

        return index;
    }

    /// <summary>
    /// Removes a child element; openings are closed again
    /// </summary>
    /// <param name="childElement">The child element</param>
    /// <param name="undoRedo">Undo support</param>
    public override void RemoveChildElement(IAECElement childElement, bool undoRedo)
    {
        base.RemoveChildElement(childElement, undoRedo);
        if (childElement is BaseOpening)
        {
            // The cut-out is removed after the base removal, and this wall is intersected again so
            // that its joins close over the gap.
            RealignOpenings(childElement, true, true);
            AECManager.UpdateOneWall(this, true);
            FireBaseObjectModifiedEvent(BaseObjectEventDescription.None, childElement, true);
        }
    }

    /// <summary>
    /// Cuts the opening out of this wall and out of the walls of the adjacent story it overlaps
    /// </summary>
    /// <param name="opening">The opening</param>
    public override void CutOutOpening(BaseOpening opening)
    {
        base.CutOutOpening(opening);
        // Adjacent-story walls are cut only when the opening reaches beyond this wall's story.
        if (!AECManager.OpeningOverlapsStory(opening, Foil))
        {
            return;
        }

        BaseWallList adjacentWalls = GetWallsFromAdjacentStory(opening, true, true);
        if (adjacentWalls == null || adjacentWalls.Count == 0)
        {
            return;
        }

        // Views are disabled while each wall is taken out and put back into the view managers.
        // They are re-enabled only if this call disabled them, even when a cut throws.
        bool res = Document.DisableAllViewMans(ViewManUpdateFlags);
        try
        {
            foreach (BaseWall wall in adjacentWalls)
            {
                Document.ViewManRemove(wall, false);
                // This recurses into the adjacent wall's CutOutOpening, which can cut further
                // stories the opening also overlaps.
                wall.CutOutOpening(opening);
                Document.ViewManInsert(wall, false);
            }
        }
        finally
        {
            if (res)
            {
                Document.EnableAllViewMans();
            }
        }
    }
    #endregion

    /// <summary>
    /// Geometric data to build snap lines
    /// </summary>
    public Vector3List AnchorPoints
    {
        get
        {
            return anchorPoints;
        }
    }

    /// <inheritdoc cref="Reshape (Geo*.Geo3Type)"/>
    public bool IsModifiableBy(ReshapeModifications modification)
    {
        // Copy, move, rotate, scale and mirror are rejected here, because walls provide those
        // through their own overrides. Only shape edits of the center line pass.
        return !FlagSet.AnyFlagsSet(modification, ReshapeModifications.Copy | ReshapeModifications.Move |
            ReshapeModifications.Rotate | ReshapeModifications.Scale | ReshapeModifications.Mirror);
    }

    /// <summary>
    /// When True, the resize must be performed in 3D even when editing on a 2D plane.
    /// </summary>
    public bool AlwaysReshape3D
    {
        get
        {
            return false;
        }
    }

    /// <summary>
    /// Geometry to edit with Input
    /// </summary>
    public IGeo3D GeometricData
    {
        get
        {
            // A copy is returned, so editing the returned line does not change the wall until
            // Reshape applies it.
            return new Line3(centerLine);
        }
    }

    /// <summary>
    /// The plane to perform the reshape in.
    /// </summary>
    public Plane ReshapePlane
    {
        get
        {
            // Reshaping happens in the horizontal plane through the start of the center line, so
            // the z of the wall is fixed during the edit.
            return new (Vector3.unitZ, centerLine.p1);
        }
    }

    /// <summary>
    /// Check if reshape will be done numerically
    /// </summary>
    public bool IsReshapeableNumeric
    {
        get
        {
            return false;
        }
    }

    /// <summary>
    /// Editable in views
    /// </summary>
    public AllowedReshapeViews AllowedViews
    {
        get
        {
            return AllowedReshapeViews.Plan;
        }
        set
        {
        }
    }

    /// <summary>
    /// Resize in one Step
    /// </summary>
    public bool ResizeAtOnce
    {
        get
        {
            return false;
        }
    }

    /// <summary>
    /// Implements ISurfaceProvider.IsObjectContainer
    /// </summary>
    public bool IsObjectContainer
    {
        get
        {
            return true;
        }
    }

    /// <summary>
    /// Implements IMeasureIntersectionLinesProvider.MeasureIntersectionLines
    /// </summary>
    public Line3List MeasureIntersectionLines
    {
        get
        {
            return measureIntersectionLines;
        }
    }

    #region IVolumeProvider Members
    /// <inheritdoc cref="IVolumeProvider.GetVolume(object[])"/>
    public virtual double GetVolume(params object[] options)
    {
        double volume = 0;
        // The plain sum counts overlapping solids twice. GetVolumeResult unions them instead.
        if (Solids != null)
        {
            foreach (Solid solid in Solids)
            {
                volume += solid.Volume();
            }
        }

        return volume;
    }

    /// <summary>
    /// Gets result object for the volume
    /// </summary>
    /// <param name="options">Additional options</param>
    /// <returns>The volume</returns>
    public virtual VolumeResult GetVolumeResult(params object[] options)
    {
        if (solids == null || solids.Count == 0)
        {
            return null;
        }

        // The union starts from a copy of the first solid, so the wall's own solids are left
        // unchanged.
        Solid solidVolume = new (solids[0]);
        for (int index = 1; index < solids.Count; ++index)
        {
            Solid solid = Solids[index];
            solidVolume.Union(solid);
        }

        return FormulaCreator.CreateVolumeResult(solidVolume);
    }
    #endregion

    #region IAreaProvider Members

    /// <summary>
    ///  Gets area value for area of given areatype
    /// </summary>
    /// <param name="options">Additional options [0]{WallAreaType}: Areatype</param>
    /// <returns>Returns area value</returns>
    public virtual double GetArea(params object[] options)
    {
        WallAreaType typedAreaType = WallAreaType.SurfaceArea;
        // A missing or non-WallAreaType option falls back to the surface area.
        if (options != null && options.Length != 0 && options[0] != null && options[0] is WallAreaType)
        {
            typedAreaType = (WallAreaType)options[0];
        }

        double area = 0.0d;
        switch (typedAreaType)
        {
            // The quantities panel asks for the contact area it draws in plan views under ContactAreaWithRoom
            // (021 Visibilities/WallVisibility.cs).
            case WallAreaType.ContactAreaWithRoom:
            case WallAreaType.ContactArea:
                // The contact area is the plan footprint of the intersected outline.
                area = topViewEdgesIntersected.Area;
                break;
            case WallAreaType.SurfaceArea:
                // The surface area sums the four vertical faces over the full height, edge by
                // edge, wrapping from edge 3 back to edge 0. Openings are not subtracted here.
                // Example: edges 5 and 0.3 long at a height of 2.5 give 2·(5+0.3)·2.5 = 26.5.
                for (int index = 0; index < 4; index++)
                {
                    int nextIndex = index + 1;
                    if (nextIndex >= 4)
                    {
                        nextIndex = 0;
                    }

                    Poly3 wallFacePoly = new();
                    wallFacePoly.Points.Add(new Vector3(topViewEdgesIntersected[index], lowerLevel));
                    wallFacePoly.Points.Add(new Vector3(topViewEdgesIntersected[nextIndex], lowerLevel));
                    wallFacePoly.Points.Add(new Vector3(topViewEdgesIntersected[nextIndex], upperLevel));
                    wallFacePoly.Points.Add(new Vector3(topViewEdgesIntersected[index], upperLevel));
                    area += wallFacePoly.Area;
                }

                break;
        }

        return area;
    }

    /// <summary>
    /// Gets result object for given areatype area
    /// </summary>
    /// <param name="options">Additional options [0] {WallAreaType}: Areatype</param>
    /// <returns>Returns area result object</returns>
    public virtual AreaResult GetAreaResult(params object[] options)
    {
        WallAreaType typedAreaType = WallAreaType.SurfaceArea;
        double minimumArea = 0.0d;
        bool substractOpenings = false;
        bool allowGaps = false;
        // The options are read by position: 0 is the area type, 1 is the minimum area, 2 means
        // subtract openings, 3 means allow gaps. Any missing or mistyped option keeps its default.
        if (options != null && options.Length != 0 && options[0] != null && options[0] is WallAreaType)
        {
            typedAreaType = (WallAreaType)options[0];
        }

        if (options != null && options.Length > 1 && options[1] != null && options[1] is double)
        {
            minimumArea = (double)options[1];
        }

        if (options != null && options.Length > 2 && options[2] != null && options[2] is bool)
        {
            substractOpenings = (bool)options[2];
        }

        if (options != null && options.Length > 3 && options[3] != null && options[3] is bool)
        {
            allowGaps = (bool)options[3];
        }

        switch (typedAreaType)
        {
            case WallAreaType.ContactAreaWithRoom:
            case WallAreaType.ContactArea:
                Poly3Ex contactPoly = new (new Poly3(topViewEdgesIntersected, lowerLevel));
                return FormulaCreator.CreateAreaResult(contactPoly);
            case WallAreaType.SurfaceArea:
                Poly3ExList segmentPolyList = new ();
                for (int index = 0; index < 4; index++)
                {
                    foreach (Wall.WallSegment segment in wallSides[index].Segments)
                    {
                        Poly3Ex? segmentPoly = GetWallSegmentFacePoly(segment, substractOpenings, allowGaps);
                        if (segmentPoly == null)
                        {
                            continue;
                        }

                        // Inner contours, counted from 1, that are no larger than the minimum area
                        // are dropped, so small openings count as wall surface. Contour 0, the
                        // outer face, is always kept.
                        if (minimumArea > 0.0d)
                        {
                            // The contours are collected first and removed afterwards, so the
                            // contour collection is not changed while it is being indexed.
                            Poly3List contours = new ();
                            for (int contourInd = 1; contourInd < segmentPoly.ContourCount; ++contourInd)
                            {
                                if (segmentPoly.Contours[contourInd].Area <= minimumArea)
                                {
                                    contours.Add(segmentPoly.Contours[contourInd]);
                                }
                            }

                            foreach (Poly3 contour in contours)
                            {
                                segmentPoly.Contours.Remove(contour);
                            }
                        }
                        segmentPolyList.Add(segmentPoly);
                    }
                }

                return FormulaCreator.CreateAreaResult(segmentPolyList);
            default:
                return null;
        }
    }

    #endregion

    #region ISerializable Members

    /// <summary>
    /// Overrides the standard Serialization.
    /// Adds IntersectWithInserted to cover the save-routine for wallCollisionAV .
    /// </summary>
    /// <param name="info">The SerializationInfo to populate with data.</param>
    /// <param name="context">The destination (see System.Runtime.Serialization.StreamingContext)
    /// for this serialization.</param>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
        // The version is stamped before the base class writes, so the base data carries version 3.
        ObjectVersion = 3;
        base.GetObjectData(info, context);

        info.AddValue("IntersectWithInserted", intersectWithInserted);
        info.AddValue("LayoutLocation", layoutLocation);
        info.AddValue("LowerLevel", lowerLevel);
        info.AddValue("UpperLevel", upperLevel);
        info.AddValue("CenterLine", centerLine);
        info.AddValue("Direction", direction);

        info.AddValue("TopMatID", topMatID);
        info.AddValue("BottomMatID", bottomMatID);
        info.AddValue("LateralMatID", lateralMatID);
        // The inner material IDs are refreshed right before they are written, so they match the
        // current materials.
        CollectStackMaterialIDs();
        info.AddValue("InnerMatIDs", bpe);

        // The plan outlines are written only when saving as a group. Otherwise they are rebuilt
        // from the center line after loading.
        if (SaveAsGroup)
        {
            info.AddValue("Innerpoly", innerPoly);
            info.AddValue("TopViewEdgesIntersected", topViewEdgesIntersected);
            info.AddValue("TopViewEdges", topViewEdges);
        }

        bool compatible = false;
        // The compatibility option is read only when a DocumentWriter writes the object. Otherwise
        // segment material IDs are always written.
        if (context.Context is SerializationContext context2) // only change on serialization
        {
            if (context2.CurrentWriter is DocumentWriter writer)
            {
                object options = writer.WriterOptions["Compatible_1x"];
                if (options != null)
                {
                    compatible = (bool)options;
                }
            }
        }

        if (compatible == false)
        {
            // Previous versions were not able to serialize the materials
            // accordingly so references were just made through id's.
            CollectMaterialIDs();
            info.AddValue("SegmentMatIDs", segmentMatIDs);
        }

        // Manual referencing should be avoided because ids are not robust when a object is deleted
        // For now this is done for compatibility
        info.AddValue("FixedIntersectedWallBeginning", beginningWall != null ? beginningWall.ObjectGuid : Guid.Empty);
        info.AddValue("FixedIntersectedWallEnd", endingWall != null ? endingWall.ObjectGuid : Guid.Empty);
    }

    #endregion
    #region IChooseTargetOptionsProvider Members

    /// <inheritdoc cref="IChooseTargetOptionsProvider.CreateOptionsControl"/>
    public UserControl CreateOptionsControl(CyDialogData optionsData)
    {
        return new TargetWallOptionsControl
        {
            WallOptionsData = optionsData as TargetWallOptionsData
        };
    }

    /// <inheritdoc cref="IChooseTargetOptionsProvider.CreateOptionsData"/>
    public CyDialogData CreateOptionsData()
    {
        return new TargetWallOptionsData
        {
            Parent = this
        };
    }

    /// <inheritdoc cref="IChooseTargetOptionsProvider.FilterTargetObjects"/>
    public void FilterTargetObjects(BaseObjectCollList targetObjects, CyDialogData optionsData)
    {
        // With no wall options, or with every category allowed, nothing is filtered.
        if (optionsData is not TargetWallOptionsData wallOptions ||
            wallOptions.AssignInnerWalls && wallOptions.AssignOuterWalls && wallOptions.AssignPartialOuter &&
            wallOptions.AssignCompleteInnerWalls)
        {
            return;
        }

        BaseObjectCollList objectsToRemove = new ();

        // Every target is assumed to be a wall. Removals are collected first, so the list is not
        // modified during the loop.
        foreach (BaseWall wall in targetObjects)
        {
            // The categories are tested in order: completely outside, then inner (split into
            // room-limiting and other), and anything else counts as partially outer.
            if (wall.IsCompletelyOutside())
            {
                if (!wallOptions.AssignOuterWalls)
                {
                    objectsToRemove.Add(wall);
                }

                continue;
            }

            if (wall.IsInnerWall())
            {
                // Possible performance Problem
                if (wall.IsLimitingRoom())
                {
                    if (!wallOptions.AssignInnerWalls)
                    {
                        objectsToRemove.Add(wall);
                    }
                }
                else if (!wallOptions.AssignCompleteInnerWalls)
                {
                    objectsToRemove.Add(wall);
                }

                continue;
            }

            if (!wallOptions.AssignPartialOuter)
            {
                objectsToRemove.Add(wall);
            }
        }

        foreach (BaseWall wall in objectsToRemove)
        {
            targetObjects.Remove(wall);
        }
    }
    #endregion

    #region ICustomTaskProvider Members

    /// <summary>
    /// Adds wall specific right click menu entries
    /// </summary>
    /// <param name="customTasks">The custom task list to add to</param>
    /// <returns>True on success.</returns>
    public bool AddCustomTasks(CustomTaskList customTasks)
    {
        if (customTasks == null)
        {
            throw new BaseArgumentNullException("customTasks");
        }

        // The section tasks need a section line. Without selection or a section line, no task is
        // offered.
        if (!IsSelected || wallSectionLine == null)
        {
            return false;
        }

        customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuCreateWallSection"),
                                       CreateWallSection_Click, Shortcut.None));
        customTasks.Add(new CustomTask(Strings.mnuChangeWallDir, ChangeWallDir_Click, Shortcut.None));
        customTasks.Add(new CustomTask(Strings.mnuEdit2DRep, Edit2DRepresentation_Click, Shortcut.None));
        customTasks.Add(new CustomTask(Strings.mnuChangeLayout, TransferWall_Click, Shortcut.None));
        return true;
    }

    /// <summary>
    /// Creates a new straight section (<see cref="Torvolio.CyCore.Sections.BSection"/>) for the wall.
    /// </summary>
    /// <param name="sender">Sender</param>
    /// <param name="e">Event args</param>
    private void CreateWallSection_Click(object sender, EventArgs e)
    {
        // The active view is preferred. Otherwise the first plan view of the document is used, and
        // without any plan view nothing is created.
        ViewManTopView topView = Torvolio.CyCore.Application.ActiveViewMan as ViewManTopView;
        if (topView == null)
        {
            foreach (Torvolio.CyCore.ViewMan view in objectDocument.ViewManContainer)
            {
                topView = view as ViewManTopView;
                if (topView != null)
                {
                    break;
                }
            }
            if (topView == null)
            {
                return;
            }
        }

        // The section uses the section line end points and the center line midpoint as its three
        // input points.
        Vector3List pt = new (3);
        if (wallSectionLine != null)
        {
            pt.Add(new Vector3(wallSectionLine.p1));
            pt.Add(new Vector3(wallSectionLine.p2));
            pt.Add(centerLine.CreateCollinearPointEx(0.5));
        }
        else
        {
            return;
        }

        objectDocument.Insert(new Torvolio.CyCore.Sections.BSection(objectDocument, pt[0], pt[1], null), topView.View.ActiveFoil,
                                                   ResourceHelper.GetString("mnuCreateWallSection"));
    }

    /// <summary>
    /// Shows the DialogEdit2DTopView
    /// </summary>
    /// <param name="sender">Sender</param>
    /// <param name="e">Events args</param>
    private void Edit2DRepresentation_Click(object sender, EventArgs e)
    {
        LayoutProps.StartEdit2DWizard();
    }

    /// <summary>
    /// Shows the DialogTransferWall
    /// </summary>
    /// <param name="sender">Sender</param>
    /// <param name="e">Events args</param>
    private void TransferWall_Click(object sender, EventArgs e)
    {
        // Transferring needs another wall to take the layout from, so a lone wall in the document
        // does nothing.
        if (Document.FindBaseObjectsByType<BaseWall>(false).Count == 1)
        {
            return;
        }

        LayoutProps.StartTransferWizard();
    }

    /// <summary>
    /// Changes the direction of the wall
    /// </summary>
    /// <param name="sender">Sender</param>
    /// <param name="e">Events args</param>
    private void ChangeWallDir_Click(object sender, EventArgs e)
    {
        bool res = Document.DisableAllViewMans(ViewManEnableToggleFlags.Visu);
        try
        {
            // The wall is mirrored about its own midpoint along its direction, which swaps start
            // and end. This is how the wall direction is reversed.
            Document.MirrorObject(this, centerLine.p1.MidPoint(centerLine.p2), direction, true);
        }
        finally
        {
            if (res)
            {
                Document.EnableAllViewMans();
            }
        }
    }

    /// <summary>
    /// Checks if wall must be rebuilt due to a change in properties
    /// </summary>
    /// <param name="b">List of properties</param>
    /// <returns>True if changed otherwise false.</returns>
    /// <remarks>
    /// The list is iterated twice because we need to know if a property has been
    /// changed
    /// </remarks>
    private bool HasPropertiesChanged(IList b)
    {
        // The flag is cleared on every call, so a call with an empty list also cancels a pending
        // forced join update.
        forceJoinUpdate = false;
        bool changed = false;
        if (b != null && b.Count > 0)
        {
            for (int index = 0; index < b.Count; index++)
            {
                if ((b[index] as CyDialogData)!.Changed)
                {
                    changed = true;
                    break;
                }
            }

            // Joins are checked independently of the Changed flags, because a change to geometry
            // can require a join update.
            forceJoinUpdate = IsPropertyChangeAffectingJoins(b);
        }

        return changed;
    }


    private bool IsPropertyChangeAffectingJoins(IList b)
    {
        if (b == null || b.Count == 0)
        {
            return false;
        }

        // Check baseprops
        BaseWallProperties? props = b[0] as BaseWallProperties;
        if (props != null)
        {
            if (!Util.NearEqual(props.Thickness, Props.Thickness))
            {
                return true;
            }

            if (props.AutoHeight != Props.AutoHeight)
            {
                return true;
            }

            if (!Util.NearEqual(props.BearingDepth, Props.BearingDepth))
            {
                return true;
            }

            if (!Util.NearEqual(props.Height, Props.Height))
            {
                return true;
            }

            if (!Util.NearEqual(props.Length, Props.Length))
            {
                return true;
            }

            if (props.UseLayoutBearing != Props.UseLayoutBearing)
            {
                return true;
            }
        }

        // Check layoutprops
        if (b.Count > 1)
        {
            var layoutProps = b[1] as BaseLayoutProperties;
            if (layoutProps != null)
            {
                if (layoutProps.Layers.Count != LayoutProps.Layers.Count)
                {
                    return true;
                }

                if (!Util.NearEqual(layoutProps.Thickness, LayoutProps.Thickness))
                {
                    return true;
                }
            }
        }

        return false;
    }

    #endregion
    #region ISnapable Implementation

    /// <summary>
    /// Checks if object is valid as snapobject for another snapobject
    /// </summary>
    /// <param name="otherSnabObject">Other snapobject</param>
    /// <returns>Returns true if object is valid as snapobject</returns>
    public bool CheckValid(ISnapable otherSnabObject)
    {
        return true;
    }

    /// <summary>
    /// Whether this snapable represents a reference plane
    /// </summary>
    public SnapOptions SnapOptions
    {
        get
        {
            return SnapOptions.IsReference;
        }
    }

    /// <summary>
    /// The directions which snapline directions are not allowed
    /// </summary>
    public Vector3List? RestrictedDirs
    {
        get
        {
            return null;
        }
    }

    /// <summary>
    /// Returns a geometric Class which is used to create snaplines
    /// </summary>
    /// <param name="viewMan"></param>
    /// <returns>Geometric Class to Snap to</returns>
    public IGeo3D? GetSnapGeo(ViewMan? viewMan = null)
    {
        if (viewMan is not ViewMan2D view2D)
        {
            return null;
        }

        Poly2 poly = GetPoly2D(view2D);
        BBox2 bbox = poly.GetBBox();
        // The first CreatePolygon result is discarded. The snap geometry is the plan bounding box
        // of the wall outline, not the outline itself.
        bbox.CreatePolygon();
        return new Poly3(bbox.CreatePolygon());
    }

    /// <summary>
    /// Extended geometry which is used to snap to when there is already a snapline inside a polygon
    /// </summary>
    public List<Type> IncludeSnapTypes
    {
        get
        {
            return null;
        }
    }
    #endregion // ISnapable

    #region IGroupingChild Members

    /// <summary>
    /// Will be called after the object was de-serializated in a wrapper object
    /// </summary>
    /// <param name="parentGroup">The wrapper object</param>
    public override void AfterGroupSerialization(BBaseObjectGroup parentGroup)
    {
        // The wall sides must exist before the base group handling runs, and the solid is built
        // last from them.
        BuildWallSides();
        base.AfterGroupSerialization(parentGroup);
        ConstructSolidGeometry();
    }

    /// <summary>
    /// Will be called after the group was dissolved
    /// </summary>
    public override void AfterGroupDissolved()
    {
        base.AfterGroupDissolved();
    }

    /// <summary>
    /// Finalize group dissolving. at the moment just the wall-version.
    /// </summary>
    /// <param name="move"></param>
    public override void FinalizeGroupDissolving(bool move)
    {
        // The primal geometry is rebuilt before the base finalization, and every opening is cut
        // again afterwards, so the openings stay cut out of the rebuilt wall.
        BuildPrimalGeometry(false);
        base.FinalizeGroupDissolving(move);

        foreach (BaseOpening opening in Openings)
        {
            CutOutOpening(opening);
        }
    }
    #endregion

    #region IPositionText Members

    /// <summary>
    /// Gets the position where the text object is drawn.
    /// </summary>
    /// <returns>The center of <see cref="centerLine" />.</returns>
    public override Vector3 GetTextPosition()
    {
        // A center line of near-zero length has no direction to offset along, so the text is
        // placed at its start.
        if (centerLine.Length > 1e-05)
        {
            // The text sits at mid-length on a line offset sideways by half the thickness plus
            // 0.5. Example: a thickness of 0.3 gives an offset of 0.65.
            return centerLine.CreateParallel(0.5 + Thickness / 2d).CreateCollinearPoint(centerLine.Length / 2d);
        }

        return centerLine.p1;
    }

    /// <inheritdoc cref="IPositionText.SupportsPositionText"/>
    public override bool SupportPosText
    {
        get
        {
            return Props.ShowAutoPositionText;
        }
    }

    /// <inheritdoc cref="IPositionText.PositionTextAngle"/>
    public override double PositionTextAngle
    {
        get
        {
            return new Line2(centerLine).Angle;
        }
    }
    /// <inheritdoc cref="IPositionText.PositionTextVisible"/>
    public override bool PositionTextVisible
    {
        get
        {
            VisibilitySubType excludedSubType = Torvolio.CyCore.Application.ActiveView.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Find(theSubType =>
                   theSubType.BaseObjectType == typeof(BChildTextPosition));
            // The text is hidden only when the text subtype is excluded and its first flag is set.
            return excludedSubType == null || !excludedSubType.Flags[0];
        }
    }
    #endregion

    #region IBaseObject Members

    /// <inherit/>
    public override List<HatchFillProperties> OrigFillProps
    {
        get
        {
            List<HatchFillProperties> origFillProps = new ();
            foreach (IAECMaterial material in LayoutProps.Materials)
            {
                origFillProps.Add(material.FillStyle);
            }

            return origFillProps;
        }
    }

    /// <inheritdoc cref="IBaseObject.TransparentVisualization"/>
    public override bool TransparentVisualization
    {
        get
        {
            return base.TransparentVisualization;
        }
        set
        {
            var layoutProps = LayoutProps;

            if (value)
            {
                // The original transparencies are saved per layer before being forced to 0.75, so
                // that switching off restores them.
                origTransparency = new double[layoutProps.Layers.Count];
                for (int index = 0; index < layoutProps.Layers.Count; ++index)
                {
                    BaseLayer layer = layoutProps.Layers[index];
                    origTransparency[index] = layer.Material.FillStyle.Transparency;
                    layer.Material.FillStyle.Transparency = 0.75;
                }
            }
            else if (origTransparency != null)
            {
                for (int index = 0; index < layoutProps.Layers.Count; ++index)
                {
                    BaseLayer layer = layoutProps.Layers[index];
                    // Layers added since saving have no stored value and keep their current
                    // transparency.
                    if (origTransparency.Length > index)
                    {
                        layer.Material.FillStyle.Transparency = origTransparency[index];
                    }
                }

                // The wall is removed from the views and inserted again, so that the restored
                // transparencies are redrawn.
                Document.ViewManRemove(this, true);
                Document.ViewManInsert(this, true);

                origTransparency = null;
            }

            base.TransparentVisualization = value;
        }
    }
    #endregion

    #region Private methods
    /// <summary>
    /// Checks if wall is aligned to given direction
    /// </summary>
    /// <param name="normalAlignedDirection">Normalized align direction</param>
    /// <returns>Returns true if aligned in given direction</returns>
    private bool IsAlignedInDirection(double normalAlignedDirection)
    {
        double angle = Direction.Angle;
        // Alignment is compared with an absolute angle tolerance of 1e-8. Angles that differ by a
        // full turn do not count as aligned.
        return Math.Abs(angle - normalAlignedDirection) < 1e-08;
    }
    #endregion
}
