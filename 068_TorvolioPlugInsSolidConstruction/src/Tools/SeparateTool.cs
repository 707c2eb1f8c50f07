using System;
using System.Collections.Generic;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;

using Torvolio.CySolid.Csg;

namespace Torvolio.PlugIns.SolidConstruction.Tools;

/// <summary>
/// Tool for separating a <see cref="BaseSolidConstruction"/>.
/// </summary>
public class SeparateTool : ToolChooseObject {
    /// <summary>
    /// The object to separate.
    /// </summary>
    private BaseSolidConstruction operand;

    /// <summary>
    /// Indicates whether to dissolve (or separate) the object.
    /// </summary>
    private readonly bool dissolve;

    /// <summary>
    /// Creates an instance of a <see cref="SeparateTool"/>.
    /// </summary>
    /// <param name="doc">
    /// The current document used by this tool.
    /// </param>
    /// <param name="foil">
    /// The current foil used by this tool.
    /// </param>
    /// <param name="dissolve">
    /// Indicates whether to dissolve (<c>true</c>) or separate (<c>false</c>).
    /// </param>
    public SeparateTool(Document doc, BFoil foil, bool dissolve)
        : base(doc, foil, ResourceHelper.GetString("strEditObjectsSeparate")) {
        // Selecting the operand must not lock out other tools, so no exclusive mode is requested.
        exclusivityMode = ExclusiveMode.None;

        this.dissolve = dissolve;
        // Only solid constructions are offered by the object detection, so a hit always yields a
        // BaseSolidConstruction or nothing.
        detectionArgs.IncludeTypes.Add(typeof(BaseSolidConstruction));
        operand = null;
    }

    /// <summary>
    /// Handles a transferred point.
    /// </summary>
    /// <param name="point">
    /// The point to handle.
    /// </param>
    /// <returns>
    /// A <see cref="Tool.Result"/> result.
    /// </returns>
    protected override Tool.Result TransferPoint(Vector3 point) {
        // The base tool performs the hit test; only a ResultingObject result carries an object
        // worth taking as operand.
        Tool.Result res = base.TransferPoint(point);
        if (NeedsOperand && ToolStack.Kind(res) == ToolStack.Kind(Result.ResultingObject)) {
            // the base tool found a suitable object
            operand = resultingObject as BaseSolidConstruction;
        }

        // While no operand has been found, every click keeps the tool waiting and reports side
        // effects only.
        if (NeedsOperand) {
            return Result.HadSideEffects;
        } else {
            // The hover highlight is dropped before the operand is replaced by new objects.
            CurrentObject = null;

            // A false return (unsupported tree or missing document) still reports side effects, so
            // the tool stays active rather than ending.
            if (dissolve ? DoDissolving(operand) : DoSeparation(operand)) {
                return Result.ObjectTransferred;
            }
            operand = null;
            return Result.HadSideEffects;
        }
    }

    /// <summary>
    /// Sets the label of the status bar via
    /// <see cref="Torvolio.CyCore.Application.StatusbarText"/>.
    /// </summary>
    public override void SetStatusbarText() {
        // The prompt is shown only while the operand is still being chosen.
        if (operand == null) {
            Torvolio.CyCore.Application.StatusbarText
                = string.Format("{0}: {1}", undoText,
                ResourceHelper.GetString("strStatusTextSeparate"));
        }
    }

    /// <summary>
    /// Returns whether we need another object to be selected as the operand.
    /// </summary>
    private bool NeedsOperand {
        get {
            if (operand == null) {
                return true;
            }
            return false;
        }
    }

    /// <summary>
    /// Separates a <see cref="BaseSolidConstruction"/> into multiple instances
    /// of one or'ed solids.
    /// </summary>
    /// <param name="subject">
    /// The <see cref="BaseSolidConstruction"/> to separate.
    /// </param>
    /// <returns>
    /// <c>true</c> if the process was done, <c>false</c> otherwise.
    /// </returns>
    public static bool DoSeparation(BaseSolidConstruction subject) {
        // Objects that are not placed in a document and foil cannot be removed and replaced, so
        // nothing is done.
        if (subject == null || subject.Document == null || subject.Foil == null) {
            return false;
        }
        Document doc = subject.Document;
        BFoil foil = subject.Foil;

        SolidConstructionProperties props = subject.SolidProps;
        if (props == null || props.SolidTree == null) {
            return false;
        }

        // Only a combined tree can be split: a leaf root, or a root that is neither an operation
        // nor a plane node, is left untouched.
        if (props.SolidTree.Root == null || props.SolidTree.Root.IsLeaf
            || (!(props.SolidTree.Root is CsgNodeOperation) && !(props.SolidTree.Root is CsgNodePlane))) {
            return false;
        }

        // Geometric view updates are suspended during the batch, and only switched back on if they
        // were enabled before, even when an exception is thrown.
        bool wasEnabled = subject.Document.DisableAllViewMans(ViewManEnableToggleFlags.Geometric);
        try {
            // One new object per direct leaf of the root, addressed by its index in Root.Leaves.
            BaseObjectCollList separatedObjects = new BaseObjectCollList(props.SolidTree.Root.Leaves.Count);
            for (int idx = 0; idx < props.SolidTree.Root.Leaves.Count; ++idx) {
                BaseSolidConstruction solid = new BaseSolidConstruction(doc, subject, idx);
                // The new object takes over its tree root's transformation as its own placement,
                // and is then moved by the original root transformation.
                solid.Transformation.Matrix.CopyValuesFrom(solid.SolidProps.SolidTree.Root.Transformation);

                solid.Transform(props.SolidTree.Root.Transformation, false);
                solid.ConstructSolidGeometry();
                separatedObjects.Add(solid);
            }

            // The change is recorded as two undo entries: removing the original first, then
            // inserting the parts as a replay entry, so that both steps are undone together.
            string separateStep = ResourceHelper.GetString("strToolStep");
            string separateUndoText = ResourceHelper.GetString("strEditObjectsSeparate");
            string undoSubject1 = string.Format("{0} ({1} 1/2)", separateUndoText, separateStep);
            doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Normal, undoSubject1);
            // The original is removed before the parts are inserted, so the original and its parts
            // never exist in the document at the same time.
            doc.Remove(subject, Document.UndoMode.UndoAndRedo);
            doc.DocUndoManager.CloseEntry();

            doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Replay, string.Format("{0} ({1} 2/2)", separateUndoText, separateStep));
            doc.Insert(separatedObjects, foil, Document.UndoMode.UndoAndRedo);
            doc.DocUndoManager.CloseEntry();
        } finally {
            if (wasEnabled) {
                subject.Document.EnableAllViewMans(true);
            }
        }
        return true;
    }

    /// <summary>
    /// Dissolves a <see cref="BaseSolidConstruction"/> into one instance
    /// per leaf solid of its tree, each carrying the accumulated
    /// transformation of its leaf.
    /// In case the root of the tree is a leaf or neither an operation
    /// nor a plane no work is done.
    /// </summary>
    /// <param name="subject">
    /// The <see cref="BaseSolidConstruction"/> to separate.
    /// </param>
    /// <returns>
    /// <c>true</c> if the process was done, <c>false</c> otherwise.
    /// </returns>
    public static bool DoDissolving(BaseSolidConstruction subject) {
        if (subject == null || subject.Document == null || subject.Foil == null) {
            return false;
        }
        Document doc = subject.Document;
        BFoil foil = subject.Foil;

        SolidConstructionProperties props = subject.SolidProps;
        if (props == null || props.SolidTree == null) {
            return false;
        }

        if (props.SolidTree.Root == null || props.SolidTree.Root.IsLeaf
            || (!(props.SolidTree.Root is CsgNodeOperation) && !(props.SolidTree.Root is CsgNodePlane))) {
            return false;
        }

        bool wasEnabled = subject.Document.DisableAllViewMans(ViewManEnableToggleFlags.Geometric);
        try {
            // Unlike separation, dissolving walks every leaf at any depth of the tree, not just
            // the direct children of the root.
            List<CsgTreeNode> leafNodes = props.SolidTree.Root.CollectLeafNodes();
            // Final transformations are collected before any new object is built, so each one
            // reflects the untouched source tree.
            List<Matrix4> totalTransforms = new List<Matrix4>(leafNodes.Count);
            for (int idx = 0; idx < leafNodes.Count; ++idx) {
                totalTransforms.Add(leafNodes[idx].GetFinalTransformation());
            }

            BaseObjectCollList separatedObjects = new BaseObjectCollList(leafNodes.Count);
            for (int idx = 0; idx < leafNodes.Count; ++idx) {
                BaseSolidConstruction sol = new BaseSolidConstruction(doc, subject, leafNodes[idx]);
                // The accumulated transform becomes the new root's own transform, and the object's
                // placement is copied from it, so every part keeps its world position.
                sol.SolidProps.SolidTree.Root.Transformation.CopyValuesFrom(totalTransforms[idx]);
                sol.Transformation.Matrix.CopyValuesFrom(sol.SolidProps.SolidTree.Root.Transformation);
                sol.ConstructSolidGeometry();
                separatedObjects.Add(sol);
            }

            // Same two-step undo order as separation: remove the original first, then insert the
            // parts.
            string dissolveStep = ResourceHelper.GetString("strToolStep");
            string dissolveUndoText = ResourceHelper.GetString("strEditObjectsDissolve");
            string undoSubject1 = string.Format("{0} ({1} 1/2)", dissolveUndoText, dissolveStep);
            doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Normal, undoSubject1);
            doc.Remove(subject, Document.UndoMode.UndoAndRedo);
            doc.DocUndoManager.CloseEntry();

            doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Replay, string.Format("{0} ({1} 2/2)", dissolveUndoText, dissolveStep));
            doc.Insert(separatedObjects, foil, Document.UndoMode.UndoAndRedo);
            doc.DocUndoManager.CloseEntry();
        } finally {
            if (wasEnabled) {
                subject.Document.EnableAllViewMans(true);
            }
        }
        return true;
    }
}
