/*
 * Declares the delegate signatures for inserting, removing, transforming, updating and rebuilding
 * an element tree. It also declares the partial IAECElement contract, which combines IBaseObject,
 * ICloneable and IComparable, and a builder contract that places solar plants either on a roof
 * crease or on a flat polygon.
 */
using System;

using Torvolio.CyCore;
using static Torvolio.CyCore.Document;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Receives the tree arguments together with the BFoil the tree is inserted into.
    /// </summary>
    public delegate void DelegateInsertTreeToDocument(TreeArgs args, BFoil insertFoil);
    public delegate void DelegateRemoveTreeFromDocument(TreeArgs args);
    public delegate void DelegateTransformedTree();
    /// <summary>
    /// Returns its data as an untyped object, the same type as the updateData parameter of
    /// DelegateUpdateTree.
    /// </summary>
    public delegate object DelegateGetUpdateData(TreeMutationReason reason);
    public delegate object DelegateGetRebuildElement(AECElement sender, TreeMutationReason reason);
    public delegate void DelegateAddUndoEntry(UndoMode undoMode, Torvolio.CyCore.UndoRedo.UndoManager.UndoType undoType);
    public delegate void DelegateUpdateTree(UndoMode undoMode, object updateData, bool reactive, bool replace, bool sendEvents);
    /// <summary>
    /// Same signature as IAECTreeElement.RebuildTree, so that method can be bound to this delegate.
    /// </summary>
    public delegate void DelegateRebuildTree(AECElement sender, object data);

    /// <summary>
    /// Contract for an element in the AEC parent and child tree; it is also cloneable and
    /// comparable. The members stand in IAECElement.cs.
    /// </summary>
    public partial interface IAECElement : IBaseObject, ICloneable, IComparable
    {
    }

    public interface ISolarPlantBuilder
    {
        /// <summary>
        /// x, y and numberOfModulesToRemove default to 0, so a caller may pass only the document
        /// and the crease.
        /// </summary>
        void BuildRoofPlant(CyCore.Document activeDocument, Elements.Roof.RoofCrease roofCrease, int x = 0, int y = 0, int numberOfModulesToRemove = 0);
        /// <summary>
        /// The flat variant takes a polygon, a position and two direction vectors instead of a
        /// crease.
        /// </summary>
        void BuildFlatRoofPlant(Document activeDocument, Poly3Ex poly, Vector3 position, Vector3 xDirection, Vector3 yDirection);
        void SetLocationData(Document activeDocument, BaseWindLoadData windloadData, BaseSnowLoadData snowLoadData);
    }

}
