using System;

using Torvolio.CyCore;
using Torvolio.CyCore.Undo;
using Torvolio.CyCore.Document;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.References;
using Torvolio.CaltaRa.Undo;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Called when an element tree goes into the document; the foil argument gives where the tree
    /// is inserted.
    /// </summary>
    public delegate void DelegateInsertTreeToDocument(TreeArgs args, BFoil insertFoil);
    /// <summary>
    /// Called when an element tree is taken out of the document.
    /// </summary>
    public delegate void DelegateRemoveTreeFromDocument(TreeArgs args);
    /// <summary>
    /// Called after an element tree has been transformed.
    /// </summary>
    public delegate void DelegateTransformedTree();
    /// <summary>
    /// Collects the data an update needs, depending on why the tree changed.
    /// </summary>
    public delegate object DelegateGetUpdateData(TreeMutationReason reason);
    /// <summary>
    /// Returns the element to rebuild for a change started by the given sender.
    /// </summary>
    public delegate object DelegateGetRebuildElement(AECElement sender, TreeMutationReason reason);
    /// <summary>
    /// Records an undo entry with the given mode and undo type.
    /// </summary>
    public delegate void DelegateAddUndoEntry(UndoMode undoMode, Torvolio.CyCore.UndoRedo.UndoManager.UndoType undoType);
    /// <summary>
    /// Updates the tree from the collected data; the flags choose reactive updating, replacing, and
    /// whether events are sent.
    /// </summary>
    public delegate void DelegateUpdateTree(UndoMode undoMode, object updateData, bool reactive, bool replace, bool sendEvents);
    /// <summary>
    /// Rebuilds the tree from data supplied by the element that started the change.
    /// </summary>
    public delegate void DelegateRebuildTree(AECElement sender, object data);

    /// <summary>
    /// Contract for an element in the AEC parent and child tree; it is also cloneable and
    /// comparable.
    /// </summary>
    public interface IAECElement : IBaseObject, ICloneable, IComparable
    {
        #region Properties public

        /// <summary>
        /// Parent in the tree; the top element of a tree may have no parent.
        /// </summary>
        IAECElement Parent { get; set; }
        AECElementList Children { get; }
        /// <summary>
        /// Height level of the element.
        /// </summary>
        double Level { get; set; }
        /// <summary>
        /// True when the element takes part in tree handling as a tree element.
        /// </summary>
        bool IsTreeElement { get; }
        #endregion


        #region Methods public
        /// <summary>
        /// Adds a child element; undoRedo chooses whether the change is recorded for undo. Returns
        /// an int, in the style of the list Add methods.
        /// </summary>
        int AddChildElement(IAECElement childElement, bool undoRedo);
        /// <summary>
        /// Removes a single child; undoRedo chooses whether the change is recorded for undo.
        /// </summary>
        void RemoveChildElement(IAECElement childElement, bool undoRedo);
        void RemoveChildren();
        #endregion
    }

    /// <summary>
    /// Builds solar panel plants on pitched roof creases or on flat roof polygons.
    /// </summary>
    public interface ISolarPlantBuilder
    {
        /// <summary>
        /// The optional x, y and numberOfModulesToRemove all default to 0.
        /// </summary>
        void BuildRoofPlant(CyCore.Document.Document activeDocument, Elements.Roof.RoofCrease roofCrease, int x = 0, int y = 0, int numberOfModulesToRemove = 0);
        /// <summary>
        /// Flat roof plants are placed on a polygon, using a position and two direction vectors for
        /// the panel axes.
        /// </summary>
        void BuildFlatRoofPlant(Document activeDocument, Poly3Ex poly, Vector3 position, Vector3 xDirection, Vector3 yDirection);
        /// <summary>
        /// Sets wind and snow load data on the document before plants are built.
        /// </summary>
        void SetLocationData(Document activeDocument, BaseWindLoadData windloadData, BaseSnowLoadData snowLoadData);
    }

}
