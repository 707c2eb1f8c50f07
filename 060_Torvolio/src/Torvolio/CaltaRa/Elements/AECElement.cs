using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Groups;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa.Elements
{
  #region AECElement
  /// <summary>
  /// AECElement is the abstract base class of all "building element" classes.  
  /// </summary>
  [Serializable]
  [ClassVersion(2)]
  public abstract class AECElement : BConstructionalElement, IAECElement, IItemTextProvider, IViewMapButtonProvider, IShowMeasureLinesProvider, IAutoPositionTextProvider, IMutatorTarget
  {
    /// <summary>
    /// This is the smallest end overshoot, 0.01, for which DrawMeasureLine still draws a dimension.
    /// </summary>
    public const double DefaultOpeningExtrudeFaces = 0.01;

    #region fields
        /// <summary>The element to which the current element belongs.</summary>
    [NonSerialized]
    private IAECElement parent;
    /// <summary>List of all children elements of the current element.</summary>
    [NonSerialized]
    private AECElementList children;
    /// <summary>List of openings the element belongs to.</summary>
    [NonSerialized]
    private BaseOpeningList openings;
    /// <summary></summary>
    private Guid parentGuid;
    /// <summary></summary>
    private GuidCollList childGuidCollList;
    /// <summary></summary>
    private GuidCollList openingGuidCollList;

    /// <summary>Contains a delegate for eventual tree operations during any value changings.</summary>
    [NonSerialized]
    private TreeMutationDelegates treeMutationdDelegates;
    /// <summary>Custom BString for storing some a specific element names.</summary>
    private string itemText;
    /// <summary>Some constant for the framing size.</summary>
    private const double edgeMeasure = 0.25;
    /// <summary>Size of the measure arrows.</summary>
    protected const double arrowSize = 0.3;
    /// <summary>Raised in UpdateTree before the rebuilt tree is inserted to the document again.</summary>
    public EventHandler BeforeInsertTreeToDocument;
    #endregion

    #region constructors
    /// <summary>
    /// Creates a new instance of the AECElement class.
    /// </summary>
    /// <param name="doc">Reference to the current working document.</param>
    public AECElement(Document doc)
        : base(doc)
    {
      this.ObjectVersion = 2;

      this.parent = null;
      this.children = new AECElementList();
      this.openings = new BaseOpeningList();

      this.treeMutationdDelegates = new TreeMutationDelegates(this);
      this.itemText = String.Empty;

      if (this.IsTreeElement)
        this.InitTreeMutationDelegates();
    }

    /// <summary>
    /// Copy constructor, creates a new AECElement, which is a copy of the specified AECElement. 
    /// </summary>
    /// <param name="source">The element from which the properties should be copied.</param>
    public AECElement(AECElement source)
        : base(source)
    {
      this.parent = null;
      this.children = new AECElementList();
      this.openings = new BaseOpeningList();

      this.treeMutationdDelegates = new TreeMutationDelegates(this);
      this.itemText = source.itemText;

      // restore the references to materials  
      foreach (BaseProperties props in this.objectProps)
      {
        AECProperties aecProps = props as AECProperties;
        if (aecProps != null)
          aecProps.Materials.RestoreVisuMaterialReferences(this.visualizationMaterials);
      }

      if (this.IsTreeElement)
        this.InitTreeMutationDelegates();
    }

    /// <summary>
    /// Deserialisierungskonstruktor.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    protected AECElement(SerializationInfo info, StreamingContext context)
        : base(info, context)
    {
      // Only guids are loaded. parent, children and openings are linked later in
      // OnReconstructReferences, once all objects exist.
      this.parentGuid = (Guid)info.GetValue("Parent", typeof(Guid));
      this.childGuidCollList = (GuidCollList)info.GetValue("Children", typeof(GuidCollList));
      this.openingGuidCollList = (GuidCollList)info.GetValue("Openings", typeof(GuidCollList));

      this.children = new AECElementList();
      this.openings = new BaseOpeningList();

      this.treeMutationdDelegates = new TreeMutationDelegates(this);

      // ItemText exists only in files of version 0.4 and later. Older files get an empty string.
      if (DocumentLoader.CheckFileVersion(context, 0, 4))
        this.itemText = info.GetString("ItemText");
      else
        this.itemText = String.Empty;
    }
    #endregion

    #region properties
    #region IAECElement properties
    /// <summary>
    /// Gets or sets the building element to which the current element belongs.
    /// </summary>
    public IAECElement Parent
    {
      get { return this.parent; }
      set
      {
        // Assigning the same parent does nothing. Otherwise the old link is removed and then the
        // new one is added.
        if (this.parent != value)
        {
          if (this.parent != null)
          {
            AECElement parentObject = this.parent as AECElement;
            // For a tree parent, the parent holds the reference to the child. For other parents,
            // the child references the parent, so events flow the way each kind needs.
            if (parentObject is IAECTreeElement)
            {
              if (parentObject.HasReferenceTo(this))
                parentObject.RemoveReferenceTo(this, true);
            }
            else
            {
              if (this.HasReferenceTo(this.parent as BaseObject))
                this.RemoveReferenceTo(this.parent as BaseObject, true);
            }
          }

          this.parent = value;

          if (this.parent != null)
          {
            AECElement parentObject = this.parent as AECElement;
            if (parentObject is IAECTreeElement)
            {
              if (!parentObject.HasReferenceTo(this))
                parentObject.AddReferenceTo(this);
            }
            else
            {
              if (!this.HasReferenceTo(this.parent as BaseObject))
                this.AddReferenceTo(this.parent as BaseObject);
            }
          }
        }
      }
    }

    /// <summary>
    /// Gets the collection of children elements.
    /// </summary>
    public AECElementList Children
    {
      // This is a read-only wrapper. Changes must go through AddChildElement and
      // RemoveChildElement so openings and references stay in step.
      get { return AECElementList.ReadOnly(this.children); }
    }

        /// <summary>
        /// Gets or sets the level of the IAECElement. Not all the element types allow to set any level.
        /// </summary>
        public virtual double Level
        {
            get { return 0.0; }
            set { throw new BaseNotImplementedException("Setting the level of an abstract AECElement is not possible!"); }
        }

        /// <summary>
        /// Adds a child element to the internal list of children elements.
        /// </summary>
        /// <param name="childElement">The child element.</param>
        /// <param name="undoRedo">True for inserting element in a redo process.</param>
        public virtual int AddChildElement(IAECElement childElement, bool undoRedo)
    {
      if (childElement == null) throw new BaseArgumentNullException("childElement");
      if (!(childElement is AECElement)) throw new BaseArgumentException("Parameter 'childElement' is not of type 'AECElement'.");

      // Adding a child twice does nothing and returns -1.
      if (this.children.IndexOf(childElement) >= 0)
        return -1;

      int index = this.children.Add(childElement);

      // Openings are tracked both as children and in the openings list, so hole cutting finds
      // them.
      if (childElement is BaseOpening)
        this.openings.Add((BaseOpening)childElement);

      // During undo or redo only the lists are restored. Parent and references are expected to
      // come back with the restored objects.
      if (!undoRedo)
      {
        childElement.Parent = this;
        // A reference is added unless both sides are tree elements, because tree links are kept by
        // the tree delegates.
        if (!(this.IsTreeElement && childElement.IsTreeElement))
        {
          if (!this.HasReferenceTo(childElement as BaseObject))
            this.AddReferenceTo(childElement as BaseObject);
        }
      }

      return index;
    }

    /// <summary>
    /// Removes a child element from the internal list of children elements.
    /// </summary>
    /// <param name="childElement">The child element.</param>
    /// <param name="undoRedo">True for removing element in a undo process.</param>
    public virtual void RemoveChildElement(IAECElement childElement, bool undoRedo)
    {
      if (childElement == null) throw new BaseArgumentNullException("childElement");
      if (!(childElement is AECElement)) throw new BaseArgumentException("Parameter 'childElement' is not of type 'AECElement'.");

      if (this.children.IndexOf(childElement) < 0)
        return;

      this.children.Remove(childElement);
      
      if (childElement is BaseOpening)
        this.openings.Remove((BaseOpening)childElement);

      if (!undoRedo)
      {
        childElement.Parent = null;
        // A tree element keeps its references here, matching AddChildElement, which adds none when
        // both sides are tree elements.
        if (!this.IsTreeElement)
        {
          if (this.HasReferenceTo(childElement as BaseObject))
            this.RemoveReferenceTo(childElement as BaseObject, true);
        }
      }
    }

        /// <summary>
        /// Removes all child objects from the collection (without removing it from the document).
        /// </summary>
        public virtual void RemoveChildren()
    {
      // The loop goes over the live list while only changing other lists. The children list is
      // cleared once, after the loop.
      foreach (IAECElement child in this.children)
      {
        ((AECElement)child).Parent = null;

        if (this.HasReferenceTo((AECElement)child))
          this.RemoveReferenceTo((AECElement)child, true);

        if (child is BaseOpening)
          this.openings.Remove((BaseOpening)child);
      }

      this.children.Clear();
    }

    /// <summary>
    /// Removes all children objects from the document.
    /// </summary>
    public virtual void RemoveChildrenFromDocument(Document.UndoMode undoMode, bool reactive)
    {
      foreach (IAECElement childElement in this.children)
      {
        AECElement childObject = (AECElement)childElement;
        // Children not in a foil are skipped. Non-tree children are removed as reactive, so they
        // do not trigger a second tree update.
        if (childObject != null && childObject.Foil != null)
        {
          // tree-containing objects have to remove the children 'before' removing itself.
          // this is necessary because otherwise the children wouldn't 'find' their parent anymore - even if the parent is
          // only 'temporarily' removed from the tree ('GetMutationParent(..)'!).
          if (childObject.IsTreeElement)
            this.Document.Remove(childObject, undoMode, reactive);
          else
            this.Document.Remove(childObject, undoMode, true);
        }
      }
    }

        /// <summary>
        /// Insert all children objects to the document.
        /// </summary>
        public virtual void InsertChildrenToDocument(Document.UndoMode undoMode, bool reactive)
    {
      foreach (IAECElement childElement in this.children)
      {
        AECElement childObject = (AECElement)childElement;
        // Insertion is skipped when this element has no foil or the child is already in the foil.
        if (this.Foil != null && !this.Foil.BaseObjectList.Contains(childObject))
        {
          // tree-containing objects have to insert the children 'after' inserting itself.
          // this is necessary because otherwise we should take care of the 'Document.Insert(..)' method, which has a different
          // handling when inserting an IAECTreeElement.
          // So instead of always keep track if the element to be inserted contains a tree or not, it's better to be consistent and
          // do this special handling here.
          if (childObject.IsTreeElement)
            this.Document.Insert(childObject, this.Foil, undoMode, reactive);
          else
            this.Document.Insert(childObject, this.Foil, undoMode, true);
        }
      }
    }

    /// <summary>
    /// Remove object from all view mans.
    /// </summary>
    public void RemoveFromViewMans(Document.UndoMode undoMode)
    {
      this.Document.ViewManRemove(this, false);
      // An element is added to undo only inside an open entry. The recursion records the whole
      // subtree.
      if (Document.CreatesItem(undoMode) && this.Document.DocUndoManager.CurrentEntry != null)
        this.Document.DocUndoManager.AddElement(this);

      foreach (IAECElement child in this.children)
        ((AECElement)child).RemoveFromViewMans(undoMode);
    }

    /// <summary>
    /// Insert object in all view mans.
    /// </summary>
    public void InsertToViewMans()
    {
      this.Document.ViewManInsert(this, false);

      foreach (IAECElement child in this.children)
        ((AECElement)child).InsertToViewMans();
    }

    public override void GetUndoRedoObjects(BaseObjectCollList undoRedoObjects)
    {
      if (!this.IsTreeElement)
      {
        base.GetUndoRedoObjects(undoRedoObjects);
        return;
      }

      // Children are collected first and the root last, with each object added only once.
      foreach (IAECElement child in this.children)
        ((AECElement)child).GetUndoRedoObjects(undoRedoObjects);
      if (!undoRedoObjects.Contains(this))
        undoRedoObjects.Add(this);
    }

    /// <summary>
    /// Implementation of IBaseObject.InsertToFoil for tree objects (used by Document.Insert(BaseObject, BFoil, Document.UndoMode, bool, bool, bool)).
    /// </summary>
    public override void InsertToFoil(Document doc, BFoil foil)
    {
      // Tree members route insert and remove through the tree, so the whole structure moves
      // between document and foil together.
      if (this.IsTreeElement || this.IsPartOfTree)
      {
        this.Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil);
        return;
      }

      base.InsertToFoil(doc, foil);
    }

    /// <summary>
    /// Implementation of IBaseObject.RemoveFromFoil for tree objects (used by Document.Remove(BaseObject, Document.UndoMode, bool, bool, bool)).
    /// </summary>
    public override void RemoveFromFoil(Document doc)
    {
      if (this.IsTreeElement || this.IsPartOfTree)
      {
        this.Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
        return;
      }

      base.RemoveFromFoil(doc);
    }

    /// <summary>
    /// This method is used automatically by 'BaseObject.CallMutationDelegates(Modifications modification)'.
    /// (To do this we also override 'BaseObject.OnInitMutationDelegates()'.)
    /// </summary>
    public override BaseObject GetMutationParent(Modifications modification)
    {
      // Mutation events are passed up to the parent, so a parent learns of changes to its
      // children.
      if (this.parent != null)
        return this.parent as BaseObject;
          
      return base.GetMutationParent(modification);
    }

    /// <summary>
    /// Move this. and all children objects
    /// </summary>
    /// <param name="translation">The translation vector.</param>
    /// <param name="createUndoEntry">true for creating and undo entry for move action</param>
    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      base.Move(translation, createUndoEntry);

      // Transforms spread to children only from tree elements. Children of non-tree elements
      // follow through the Moved, Rotated and similar notifications handled in
      // OnBaseObjectNotification.
      if (this.IsTreeElement)
      {
        foreach (IAECElement aecElement in this.children)
          aecElement.Move(translation, createUndoEntry);
      }
    }

    /// <summary>
    /// Rotate this. and all children objects
    /// </summary>
    /// <param name="center">The rotation center.</param>
    /// <param name="axis">The rotation axis.</param>
    /// <param name="angle">The rotation angle.</param>
    /// <param name="createUndoEntry">true for creating and undo entry for rotate action</param>
    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
      base.Rotate(center, axis, angle, createUndoEntry);

      if (this.IsTreeElement)
      {
                foreach (IAECElement aecElement in this.children)
                    aecElement.Rotate(center, axis, angle, createUndoEntry);
            }
    }

    /// <summary>
    /// Mirror this. and all children objects
    /// </summary>
    /// <param name="center">The mirror center.</param>
    /// <param name="axis">The mirror axis.</param>
    /// <param name="createUndoEntry">true for creating and undo entry for mirror action</param>
    public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
    {
      base.Mirror(center, axis, createUndoEntry);

      if (this.IsTreeElement)
      {
                foreach (IAECElement aecElement in this.children)
                    ((IBaseObject)aecElement).Mirror(center, axis, createUndoEntry);
            }
    }

        /// <summary>
        /// Mirror this. and all children objects
        /// </summary>
        /// <param name="plane">The mirror plane.</param>
        /// <param name="createUndoEntry">true for creating and undo entry for mirror action</param>
        public override void Mirror(Plane plane, bool createUndoEntry)
    {
      base.Mirror(plane, createUndoEntry);

      if (this.IsTreeElement)
      {
                foreach (IAECElement aecElement in this.children)
                    ((IBaseObject)aecElement).Mirror(plane, createUndoEntry);
            }
    }

    /// <summary>
    /// Transform this. and all children objects
    /// </summary>
    /// <param name="matrix">The transformation matrix.</param>
    /// <param name="createUndoEntry">true for creating and undo entry for transform action</param>
    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
      base.Transform(matrix, createUndoEntry);

      if (this.IsTreeElement)
      {
                foreach (IAECElement aecElement in this.children)
                    aecElement.Transform(matrix, createUndoEntry);
            }
    }

    /// <summary>
    /// Update object (and children objects).
    /// </summary>
    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      base.UpdateModified(eventArgs);

      // A tree reacts to insert and remove events only at its root, and only when the event is not
      // reactive. Reactive events come from the tree's own operations, and handling them would
      // rebuild it again.
      if (this.IsTreeElement || this.IsPartOfTree)
      {
        AECElement root = this.GetRoot() ;

        switch (eventArgs.Description)
        {
          case BaseObjectEventDescription.BelongingElementInserted:
            {
              if (!eventArgs.Reactive)
              {
                if (this == root)
                {
                  if (this.Foil != null)
                    this.InsertTreeToDocument(new TreeArgs(Document.UndoMode.None, false, false, false), this.Foil, true);
                }
                else
                {
                  AECElement insertedParent = this.Parent as AECElement;
                  if (insertedParent != null)
                  {
                    insertedParent.InitDelegates(TreeMutationReason.Inserted, true);
                    insertedParent.InsertBough(this, Document.UndoMode.None);
                  }
                }
              }                
              break;
            }
          case BaseObjectEventDescription.BelongingElementRemoved:
          case BaseObjectEventDescription.Removed:
            {
              if (!eventArgs.Reactive)
              {
                if (this == root)
                  this.RemoveTreeFromDocument(new TreeArgs(Document.UndoMode.None, false, false, false));
              }
              break;
            }
          case BaseObjectEventDescription.Inserted:
            {
              if (!eventArgs.Reactive)
              {
                if (this == root)
                {
                  if (this.Foil != null)
                    this.InsertTreeToDocument(new TreeArgs(Document.UndoMode.None, false, false, false), this.Foil, true);
                }
              }
              else
              {
                // On a reactive insert the root only sets its delegates, because the tree itself
                // is already being inserted.
                if (this == root)
                {
                  if (this.Foil != null)
                    this.InitDelegates(TreeMutationReason.Inserted, true);
                }
              }
              break;
            }
        }
      }

      // Texture fitting applies only to events this element sent itself.
      if (eventArgs.Sender == this)
      {
        if (eventArgs.Description == BaseObjectEventDescription.All ||
      eventArgs.Description == BaseObjectEventDescription.MaterialUpdated)
        {
          BaseObjectEventDroppedMaterial eventData = eventArgs.Data as BaseObjectEventDroppedMaterial;
          // The fit-to-texture path runs when no transform is given. It keeps the old rotation and
          // translation, and sets the scale to 1 over the texture's physical size. For example, a
          // 2.0 by 0.5 texture gives scale 0.5 by 2.
          if (eventData != null && eventData.newTextureTransform == null && eventData.applyTextureDimensions)
          {
            bool matFittingUpdated = false;

            foreach (BaseProperties props in this.objectProps)
            {
              AECProperties aecProps = props as AECProperties;
              if (aecProps != null)
              {
                Transform3DList texTransformList = aecProps.TextureTransformList;
                if (texTransformList != null)
                {
                  IMaterial aecMat = aecProps.Materials.FindVisuMaterial(eventData.materialGuid);
                  if (aecMat != null && aecMat.BaseTexture != null)
                  {
                    int index = aecProps.Materials.IndexOfVisuMaterial(aecMat);
                    if (index >= 0 && index < texTransformList.Count)
                    {
                      // Decompose fills these vectors in place. Only rotation.z and the x and y of
                      // translation are used.
                      Vector3 scale = new Vector3();
                      Vector3 translation = new Vector3();
                      Vector3 rotation = new Vector3();
                      Vector3 shear = new Vector3();

                      Matrix4.Decompose(texTransformList[index].Matrix, scale, translation, rotation, shear);

                      // The transform is reset first, so the new scale does not stack with the old
                      // one.
                      texTransformList[index].Reset();
                      texTransformList[index].Scale(1.0 / (double)aecMat.BaseTexture.PhysicalWidth, 1.0 / (double)aecMat.BaseTexture.PhysicalHeight);
                      texTransformList[index].Rotate(rotation.z);
                      texTransformList[index].Move(translation.x, translation.y);

                      matFittingUpdated = true;
                    }
                  }
                }
              }
            }

            if (matFittingUpdated)
            {
              // Scene nodes copy texture transforms only on update, so the element is removed from
              // the view managers, updated and inserted again.
              bool disableViewMans = this.objectDocument.DisableAllViewMans(this.ViewManUpdateFlags);

              try
              {
                // remove from and reinsert to all view mans
                this.objectDocument.ViewManRemove(this, false);
                this.UpdateVisualizationObject();

                // insert new/updated solid to 2d view man
                this.objectDocument.ViewManInsert(this, false);
              }
              finally
              {
                if (disableViewMans)
                  this.Document.EnableAllViewMans(true);
              }
            }
          }

          // The explicit-transform path copies the given transform onto the material's slot
          // unchanged.
          if (eventData != null && eventData.newTextureTransform != null && !eventData.applyTextureDimensions)
          {
            bool updated = false;

            foreach (BaseProperties props in this.objectProps)
            {
              AECProperties aecProps = props as AECProperties;
              if (aecProps != null)
              {
                Transform3DList texTransformList = aecProps.TextureTransformList;
                if (texTransformList != null)
                {
                  IMaterial aecMat = aecProps.Materials.FindVisuMaterial(eventData.materialGuid);
                  if (aecMat != null && aecMat.BaseTexture != null)
                  {
                    int index = aecProps.Materials.IndexOfVisuMaterial(aecMat);
                    if (index >= 0 && index < texTransformList.Count)
                    {
                      texTransformList[index].CopyValuesFrom(eventData.newTextureTransform);
                      updated = true;
                    }
                  }
                }
              }
            }

            if (updated)
            {
              bool disableViewMans = this.objectDocument.DisableAllViewMans(this.ViewManUpdateFlags);

              try
              {
                // remove from and reinsert to all view mans
                this.objectDocument.ViewManRemove(this, false);
                this.UpdateVisualizationObject();

                // insert new/updated solid to 2d view man
                this.objectDocument.ViewManInsert(this, false);
              }
              finally
              {
                if (disableViewMans)
                  this.Document.EnableAllViewMans(true);
              }
            }
          }
        }
      }
    }

    /// <summary>
	  /// The central notification event callback. Every IBaseObject is listener to all unicast events within the
    /// current document. If notification for ancestor-tree operations is registered the method checks if the sender is
    /// the current parent object or vice versa.
	  /// </summary>
    /// <param name="eventArgs">The event arguments.</param>
    protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
    {
      base.OnBaseObjectNotification(eventArgs);

      // This guards against reacting to events caused by this element's own update.
      if (this.updatingObject)
        return;
      if (eventArgs.Description == BaseObjectEventDescription.ModifiedOtherData)
        return;

      // flag for disable view mans (used for rotate, mirror and move operation)
      bool disableViewMans = false;

      // sender is my parent - handle child event notifications
      if (this.parent == eventArgs.Sender)
      {
        switch (eventArgs.Description)
        {
          case BaseObjectEventDescription.BelongingElementRemoved:
          case BaseObjectEventDescription.Removed:
            // A tree child is removed by its tree, not by this handler.
            if (this.IsTreeElement)
              return;
            // A non-tree child drops its reference and leaves the document along with its parent.
            if (this.parent is BaseObject)
            {
              ((BaseObject)this.parent).DetachReferenceTo(this);
              if (this.Foil != null)
                this.Document.Remove(this, Document.UndoMode.None);
            }
            break;
          case BaseObjectEventDescription.Inserted:
            if (this.parent.IsTreeElement)
              return;
            // A non-tree child goes back into its parent's foil when the parent is reinserted, for
            // example on undo. The reference is attached again and an insert event is sent for
            // others.
            if (this.Foil == null)
              this.Document.Insert(this, this.parent.Foil, Document.UndoMode.None);
            
            AECElement parentObj = this.parent as AECElement ;
            if (parentObj != null)
              parentObj.ReAttachReferenceTo(this);
            this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Inserted, null, true);
            break;
          case BaseObjectEventDescription.ReferenceExchanged:
            BaseObject insertingObject = eventArgs.Data as BaseObject;
            if (insertingObject != null)
              this.ExChangeReference(eventArgs.Sender, insertingObject);
            break;
          case BaseObjectEventDescription.Moved:
            // The child follows the parent's move. It is removed from the view managers first, so
            // the old geometry is not left drawn, and no undo entry is made because the parent's
            // entry covers it.
            disableViewMans = this.Document.DisableAllViewMans(this.ViewManUpdateFlags);

            try
            {
              this.Document.ViewManRemove(this, false);
              this.Move(eventArgs.Data as Vector3, false);
              this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Moved, eventArgs.Data as Vector3, true);
              this.Document.ViewManInsert(this, false);
            }
            finally
            {
              if (disableViewMans)
                this.Document.EnableAllViewMans(true);
            }
            break;
          case BaseObjectEventDescription.Rotated:
            disableViewMans = this.Document.DisableAllViewMans(this.ViewManUpdateFlags);

            try
            {
              this.Document.ViewManRemove(this, false);
              BaseObjectEventDataRotated rotateData = eventArgs.Data as BaseObjectEventDataRotated;
              if (rotateData != null)
                this.Rotate(rotateData.Center, rotateData.Axis, rotateData.Angle, false);

              this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Rotated, eventArgs.Data as BaseObjectEventDataRotated, true);
              this.Document.ViewManInsert(this, false);
            }
            finally
            {
              if (disableViewMans)
                this.Document.EnableAllViewMans(true);
            }
            break;
          case BaseObjectEventDescription.Mirrored:
            disableViewMans = this.Document.DisableAllViewMans(this.ViewManUpdateFlags);

            try
            {
              this.Document.ViewManRemove(this, false);
              BaseObjectEventDataMirrored mirrorData = eventArgs.Data as BaseObjectEventDataMirrored;
              if (mirrorData != null)
                this.Mirror(mirrorData.Center, mirrorData.Axis, false);

              this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Mirrored, eventArgs.Data as BaseObjectEventDataMirrored, true);
              this.Document.ViewManInsert(this, false);
            }
            finally
            {
              if (disableViewMans)
                this.Document.EnableAllViewMans(true);
            }
            break;
          case BaseObjectEventDescription.Transformed:
            disableViewMans = this.Document.DisableAllViewMans(this.ViewManUpdateFlags);

            try
            {
              this.Document.ViewManRemove(this, false);
              this.Transform(eventArgs.Data as Matrix4, false);
              this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Transformed, eventArgs.Data as Matrix4, true);
              this.Document.ViewManInsert(this, false);
            }
            finally
            {
              if (disableViewMans)
                this.Document.EnableAllViewMans(true);
            }
            break;
        }

        return;
      }

      // sender is a child of mine - handle parent event notifications
      AECElement senderAec = eventArgs.Sender as AECElement;
      // This branch runs when the sender is one of this element's children.
      if (senderAec != null && senderAec.parent == this)
      {
        switch (eventArgs.Description)
        {
          case BaseObjectEventDescription.Inserted:
            if (!eventArgs.Reactive)
            {
              if (this.IsTreeElement)
              {
                this.InitDelegates(TreeMutationReason.Inserted, true);
                this.InsertBough(senderAec, Document.UndoMode.None);
              }
              else
              {
                this.ReAttachChildElement(senderAec);
                // undoRedo is true because the child's Parent is already this. Only the lists and
                // the opening are restored.
                this.AddChildElement(senderAec, true);
              }
            }
            break;
          case BaseObjectEventDescription.BelongingElementRemoved:
          case BaseObjectEventDescription.Removed:
            if (this.IsTreeElement)
            {
              this.RemoveBough(senderAec, Document.UndoMode.None);
            }
            else
            {
              this.DetachChildElement(senderAec);
              this.RemoveChildElement(senderAec, true);
            }
            break;
          case BaseObjectEventDescription.ReferenceExchanged:
            AECElement senderAecClone = eventArgs.Data as AECElement ;
            if (senderAecClone != null)
            {
              // A child replaced inside a tree is removed with its subtree. The reference is
              // exchanged, and then the clone's tree is rebuilt from the new instance.
              if (senderAec.IsPartOfTree)
              {
                senderAec.InitDelegates(TreeMutationReason.ExChanged) ;
                senderAec.Tree.RemoveTreeFromDocument(new TreeArgs(Document.UndoMode.None, false, true, false)) ;
                
                this.ExChangeReference(senderAec, senderAecClone) ;

                senderAecClone.InitDelegates(TreeMutationReason.ExChanged) ;

                object updateData = senderAecClone.Tree.GetUpdateData(TreeMutationReason.ExChanged) ;
                senderAecClone.Tree.RebuildTree(updateData) ;
              }
              else
                this.ExChangeReference(senderAec, senderAecClone);
            }
            break;
          case BaseObjectEventDescription.Moved:
          case BaseObjectEventDescription.Rotated:
          case BaseObjectEventDescription.Mirrored:
          case BaseObjectEventDescription.Transformed:
            // This runs after a child moved on its own. The tree gets a chance to adjust, through
            // TransformedTree.
            if (senderAec.IsTreeElement || senderAec.IsPartOfTree)
            {
              senderAec.InitDelegates(TreeMutationReason.Transformed);
              senderAec.Tree.TransformedTree();
            }
            break;
        }
      }
    }

        /// <summary>
        /// Detach from all referenced objects. 
        /// By default not used children are also detach (for use in AECAbstractGeometry.SetCurve method).
        /// </summary>
        public override void DetachReferences()
    {
      // References to children are kept, so their events still arrive.
      // AECAbstractGeometry.SetCurve depends on this.
      foreach (Guid guid in this.ReferencedGuids)
      {
        BaseObject obj = this.Document.FindBaseObjectByGuid(guid) as BaseObject;
        if (obj != null && !this.Children.Contains(obj as IAECElement))
          this.DetachReferenceTo(obj);
      }
    }

        /// <summary>
        /// Simulates an exchange of occurences. 
        /// If invoked it has to delete all references to the 'removingObject' in obj. (this.VisGeo == removingObject ?  -> deleteReference) 
        /// and to create an reference to the 'insertingObject' instead. (+ inserted into list, etc., ...)
        /// </summary>
        /// <param name="removingObject">The object that should be removed.</param>
        /// <param name="insertingObject">The object that should be inserted.</param>
        public override void ExChangeReference(BaseObject removingObject, BaseObject insertingObject)
        {
            if (removingObject == null) throw new BaseArgumentNullException("removingObject");
            if (insertingObject == null) throw new BaseArgumentNullException("insertingObject");

            AECElement removingAecElement = removingObject as AECElement;
            AECElement insertingAecElement = insertingObject as AECElement;
            if(removingAecElement != null && insertingAecElement != null)
            {
                // Exchange the list element
                if (this.Children.Contains(removingAecElement))
                {
                    removingAecElement.Parent = null;
                    removingAecElement.RemoveReferenceTo(this, true);
                    if (removingObject is BaseOpening)
                        this.openings.Remove((BaseOpening)removingObject);
                    this.children.Remove(removingAecElement);

                    insertingAecElement.Parent = this;
                    if(!this.IsTreeElement && !this.HasReferenceTo(insertingAecElement))
                        this.AddReferenceTo(insertingAecElement);
                    if (insertingObject is BaseOpening)
                        this.openings.Add((BaseOpening)insertingObject);
                    this.children.Add(insertingAecElement);
                }
                else if (this.Parent == removingObject)
                {
                  // exchange the parent's child list element
                  if (this.HasReferenceTo(insertingObject))
                    this.RemoveReferenceTo(insertingObject, true);
                  this.Parent = insertingObject as IAECElement;
                  ((AECElement)this.Parent).AddChildElement(this, true);
                }
                else
                    base.ExChangeReference(removingObject, insertingObject);
            }
            else
            {
              base.ExChangeReference(removingObject, insertingObject);
            }
            }

    /// <summary>
    /// Prepares this. object for copying.
    /// </summary>
    /// <param name="notifyDereferencedObjects"></param>
    /// <param name="origs"></param>
    /// <param name="copies"></param>
    /// <returns></returns>
    public override bool PrepareForCopying(bool notifyDereferencedObjects, BaseObjectCollList origs, BaseObjectCollList copies)
    {
      // The copy starts with the original's links, found by its matching position in copies. Each
      // link is then mapped to its copy, and links to objects that were not copied are dropped.
      int index = copies.IndexOf(this);
      if (index >= 0)
      {
        AECElement origObj = origs[index] as AECElement;
        if (origObj != null)
        {
          this.parent = origObj.Parent;
          this.children = origObj.Children;
          this.openings = origObj.Openings;
        }
      }

      // The guid is cleared in every case. Copies are linked by object reference, and guids are
      // assigned during pasting.
      this.parentGuid = Guid.Empty;
      if (this.parent != null)
      {
        // If the parent was not copied, the copy keeps the original parent object.
        index = origs.IndexOf(this.parent);
        if (index >= 0)
          this.parent = copies[index] as IAECElement;
      }
      else
      {
        this.parentGuid = Guid.Empty;
      }

      if (this.children != null)
      {
        AECElementList clonedList = new AECElementList();
        foreach (IAECElement child in this.children)
        {
          if (child != null)
          {
            index = origs.IndexOf(child);
            if (index >= 0)
            {
              IAECElement clone = copies[index] as IAECElement;
              if (clone != null)
              {
                // this.children is ''live'' - removing elements from it while iterating could remove more
                // elements than intended. Hence the clones are collected in clonedList, which replaces
                // the original list afterwards.
                clonedList.Add(clone);
              }
            }
          }
        }

        this.children = clonedList;
      }

      if (this.openings != null)
      {
        BaseOpeningList clonedOpenings = new BaseOpeningList();
        foreach (BaseOpening opening in this.openings)
        {
          if (opening != null)
          {
            index = origs.IndexOf(opening);
            if (index >= 0)
            {
              BaseOpening clone = copies[index] as BaseOpening;
              if (clone != null)
                clonedOpenings.Add(clone);
            }
          }
        }
        this.openings = clonedOpenings;
      }

      return base.PrepareForCopying(notifyDereferencedObjects, origs, copies);
    }

    /// <summary>
    /// Prepare the copied object for the pasting process.
    /// </summary>
    /// <param name="document"></param>
    /// <param name="foil"></param>
    /// <param name="copyObjects"></param>
    /// <param name="pasteObjects"></param>
    /// <returns></returns>
    public override bool PrepareForPasting(Document document, BFoil foil, BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects)
    {
      // This works like PrepareForCopying, from copy to paste object. The guid lists are also
      // refilled here, so the pasted object serializes with the new links.
      int index = pasteObjects.IndexOf(this);
      if (index >= 0)
      {
        AECElement copyObj = copyObjects[index] as AECElement;
        if (copyObj != null)
        {
          this.parent = copyObj.Parent;
          this.children = copyObj.Children;
          this.openings = copyObj.Openings;
        }
      }

      // treat parent element
      if (this.parent != null)
      {
        index = copyObjects.IndexOf(this.parent);
        if (index >= 0)
        {
          this.parent = pasteObjects[index] as IAECElement;
          if (this.parent != null)
            this.parentGuid = this.parent.ObjectGuid;
          else
            this.parentGuid = Guid.Empty;
        }
        else
        {
          // A parent that is not part of the paste set is cut, so the pasted element does not
          // attach to the source element.
          this.parent = null;
          this.parentGuid = Guid.Empty;
        }
      }
      else
      {
        this.parentGuid = Guid.Empty;
      }

      // treat children elements
      if (this.children != null)
      {
        if (this.childGuidCollList == null)
          this.childGuidCollList = new GuidCollList();
        this.childGuidCollList.Clear();

        AECElementList tempChildList = new AECElementList();
        foreach (IAECElement child in this.children)
        {
          if (child != null)
          {
            index = copyObjects.IndexOf(child);
            if (index >= 0)
            {
              IAECElement pasteChild = pasteObjects[index] as IAECElement;
              if (pasteChild != null)
              {
                tempChildList.Add(pasteChild);
                this.childGuidCollList.Add(pasteChild.ObjectGuid);
              }
            }
          }
        }

        this.children = tempChildList;
      }

      // treat openings
      if (this.openings != null)
      {
        if (this.openingGuidCollList == null)
          this.openingGuidCollList = new GuidCollList();
        this.openingGuidCollList.Clear();

        BaseOpeningList tempOpeningList = new BaseOpeningList();
        foreach (BaseOpening opening in this.openings)
        {
          if (opening != null)
          {
            index = copyObjects.IndexOf(opening);
            if (index >= 0)
            {
              BaseOpening pasteChild = pasteObjects[index] as BaseOpening;
              if (pasteChild != null)
              {
                tempOpeningList.Add(pasteChild);
                this.openingGuidCollList.Add(pasteChild.ObjectGuid);
              }
            }
          }
        }

        this.openings = tempOpeningList;
      }

      return base.PrepareForPasting(document, foil, copyObjects, pasteObjects);
    }


    /// <summary>
    /// Handles the necessary actions after document loading and setting the references.
    /// </summary>
    public override void OnReconstructReferences()
    {
      // The base runs first, so the document can resolve guids before the links are rebuilt from
      // them.
      base.OnReconstructReferences();

      // For group objects the guid lists are resolved in FinalizeGroupDissolving instead.
      if (!this.IsGroupObject)
      {
        if (this.parentGuid == Guid.Empty)
          this.parent = null;
        else
          this.parent = this.objectDocument.FindBaseObjectByGuid(this.parentGuid) as IAECElement;

        // Children whose guid no longer resolves are dropped silently. A child found here gets its
        // parent field set directly, bypassing the Parent setter and its reference bookkeeping.
        foreach (Guid childGuid in this.childGuidCollList)
        {
          AECElement childObject = this.objectDocument.FindBaseObjectByGuid(childGuid) as AECElement;
          if (childObject != null)
          {
            if (childObject.parent != this)
              childObject.parent = this;
            this.children.Add(childObject);
          }
        }

        foreach (Guid openingGuid in this.openingGuidCollList)
        {
          IAECElement openingObject = this.objectDocument.FindBaseObjectByGuid(openingGuid) as IAECElement;
          if (openingObject != null && openingObject is BaseOpening)
            this.openings.Add((BaseOpening)openingObject);
        }
      }

      // This is called directly so the tree delegates are set once the links exist.
      OnDeserializationFinished();
    }

          /// <summary>
          /// Handles the necessary actions after everything has been reconstructed.
          /// Especially for tree-based objects the delegates have to be set correctly.
          /// </summary>
          public override void OnDeserializationFinished()
    {
      base.OnDeserializationFinished();

      if (this.IsTreeElement || this.IsPartOfTree)
        this.InitDelegates(TreeMutationReason.Inserted);
    }

    /// <summary>
    /// Initialize update of AECElement.
    /// </summary>
    /// <returns>True for successful action</returns>
    public override bool InitializeUpdate()
    {
      // Clipping stays off during the edit until FinalizeUpdate turns it back on.
      AECManager.DisableClipping();
      this.dataApplied = false;

      if (this.IsTreeElement || this.IsPartOfTree)
        this.InitDelegates(TreeMutationReason.Changed);

      return base.InitializeUpdate();
    }

        /// <summary>
        /// Adds undo entry for initialize update.
        /// </summary>
        protected override void InitializeUpdateUndo()
    {
      // The tree adds its own single undo entry, and the base entry is skipped. This applies only
      // when the add-undo delegate is set; otherwise the base handling runs.
      if(this.IsTreeElement || this.IsPartOfTree)
      {
        // we just have to add an entry to the undo manager if the 'undo' case has been defined for the current object
        // this is important - in case of (the root element of) a tree it is important that we only add exactly ONE entry
        // to the undo manager being defined by the calling object itself
        // that's why the delegate methods 'delegateAddUndoEntry' has to set, too
        if (this.treeMutationdDelegates.delegateAddUndoEntry != null)
        {
          this.Tree.AddUndoEntry(Document.UndoMode.KeepUndo, UndoManager.UndoType.TreeMutation);
          return;
        }
      }

      base.InitializeUpdateUndo();
    }

    // Set by ApplyDataToObject: the data came from the dialog's OK/Apply (or from code), not only
    // from a preview change.
    [NonSerialized]
    private bool dataApplied;

    /// <summary>
    /// Whether data was applied to the element since InitializeUpdate (not only changed in preview).
    /// </summary>
    protected bool DataApplied
    {
      get { return this.dataApplied; }
    }

    public override bool ApplyDataToObject(System.Collections.IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs)
    {
      this.dataApplied = eventArgs == null || eventArgs.Reason == DialogChangeReason.ApplyData || eventArgs.Reason == DialogChangeReason.FinishingDialog;
      return base.ApplyDataToObject(modifiedDataObjects, eventArgs);
    }

    /// <summary>
    /// Finalize the update of AECElement. Updates the element and cuts the data.
    /// </summary>
    public override void FinalizeUpdate(bool initializeResult)
    {
      // An element with no document has no view managers or AEC manager to update.
      if (this.objectDocument == null)
        return;

      if (this.DataApplied && this.Foil != null)
      {
        // Only the root rebuilds the whole tree. A member rebuilds its branch through UpdateBough,
        // which starts at itself.
        if (this.IsTreeElement || this.IsPartOfTree)
        {
            AECElement root = this.GetRoot();
            if (this == root)
            {
                object updateData = this.GetUpdateData(TreeMutationReason.Changed);
                this.UpdateTree(Document.UndoMode.None, updateData, false, true, false);
            }
            else
            {
                this.UpdateBough(this, Document.UndoMode.None);
            }
        }
      }

      base.FinalizeUpdate(initializeResult);

      // Clipping was turned off in InitializeUpdate. It is turned back on here, after the rebuild,
      // so intersections are computed once on the final geometry.
      if (!AECManager.ClippingEnabled())
        AECManager.EnableClipping();

      // The AEC manager is told only when data was applied, so a cancelled edit does not trigger
      // intersection updates.
      if (this.DataApplied)
        AECManager.ChangeElement(this, false);
    }

    /// <summary>
    /// Finalizes the element insert. Update the document administration.
    /// </summary>
    public override void FinalizeInsert(bool sendEvents)
    {
      base.FinalizeInsert(sendEvents);

      if (sendEvents)
      {
        // Clipping is turned back on before the element registers, in case an update left it off.
        if (!AECManager.ClippingEnabled())
          AECManager.EnableClipping();

        // A tree root puts its children (a roof's sections) into the document with itself, as its Inserted
        // handler (UpdateModified) does when Undo/Redo puts it back; InsertTreeToDocument registers it with the
        // AEC manager.
        if (this.IsRootOfTree && this.Foil != null)
          this.InsertTreeToDocument(new TreeArgs(Document.UndoMode.None, false, false, false), this.Foil, true);
        else
        {
          // A new element that no parent placed and that brings no children tells it was inserted, as Undo/Redo's
          // re-insertion does (BaseObject.FinalizeInsert): its own Inserted handler runs (a chimney updates the roof
          // its tool assigned it to). So does a new part of a tree (a dormer put into a roof section): its tree
          // parent's handler inserts the bough and rebuilds the tree. Other parents and children take Inserted only
          // when Undo/Redo puts them back.
          if ((this.parent == null && this.children.Count == 0 || this.IsPartOfTree) && !this.Document.DocUndoManager.IsReplaying)
            this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Inserted);
          AECManager.InsertElement(this);
        }
      }
    }

    /// <summary>
    /// Finalizes the element removing. Update the document administration.
    /// </summary>
    public override void FinalizeRemove(bool sendEvents, BFoil foil)
    {
      base.FinalizeRemove(sendEvents, foil);

      if (sendEvents)
        AECManager.RemoveElement(this, foil);
    }

    /// <summary>
    /// Serialize the data. Called automatically by the serialization process.
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // The version is set again before saving, so objects loaded from older files are written as
      // version 2.
      this.ObjectVersion = 2;

      base.GetObjectData(info, context);

      info.AddValue("Parent", this.parent != null ? this.parent.ObjectGuid : Guid.Empty);
      // The guid lists are rebuilt from the live collections on every save, so they always match
      // the current children and openings.
      if (this.childGuidCollList == null)
        this.childGuidCollList = new GuidCollList();
      else
        this.childGuidCollList.Clear();
      foreach (IAECElement child in this.children)
        this.childGuidCollList.Add(child.ObjectGuid);
      info.AddValue("Children", this.childGuidCollList);

      if (this.openingGuidCollList == null)
        this.openingGuidCollList = new GuidCollList();
      else
        this.openingGuidCollList.Clear();
      foreach (IAECElement opening in this.openings)
        this.openingGuidCollList.Add(opening.ObjectGuid);
      info.AddValue("Openings", this.openingGuidCollList);
      // IsTreeElement is written but never read back by the deserialization constructor shown
      // here.
      info.AddValue("IsTreeElement", this.IsTreeElement);

      info.AddValue("ItemText", this.itemText);
    }
    #endregion IAECElement properties

    #region IAECElement methods
    /// <summary>
    /// Gets or sets a <see cref="System.String"/> containing a custom text, which can be used for printing an 
    /// element name for example.
    /// </summary>
    public string ItemText
    {
      get { return this.itemText; }
      set { itemText = value; }
    }

    /// <summary>
    /// Gets a collection of <see cref="Torvolio.CyAEC.Elements.BaseOpening">BaseOpenings</see>, 
    /// which are intersecting the current <see cref="Torvolio.CyAEC.Elements.AECElement"/> and hence need to process holecutting.
    /// </summary>
    public BaseOpeningList Openings
    {
      get { return BaseOpeningList.ReadOnly(this.openings); }
    }

        /// <summary>
        /// Gets a flag indicates if the current element is part of a tree
        /// eg. AECFramingAxis is, AECFrameFiller is not
        /// </summary>
        public bool IsTreeElement
        {
            get { return this is IAECTreeElement; }
        }

        /// <summary>
        /// Gets a flag indicates if the current element is part of a tree
        /// but not root object of tree
        /// eg. AECFrameFiller is, AECFramingAxis is not
        /// </summary>
        public bool IsPartOfTree
        {
            get
            {
                if (this.IsTreeElement)
                {
                    AECElement root = GetRoot();
                    if (this != root)
                        return true;
                }

                // Any child of a tree element counts as part of a tree, even when it is not a tree
                // element itself.
                return this.parent != null && this.parent.IsTreeElement;
            }
        }

            /// <summary>
            /// Gets a flag indicates if the current element is a root object of a tree.
            /// eg. AECFramingAxisSet, AECWall/AECLayer
            /// </summary>
            public bool IsRootOfTree
        {
            get
            {
                if (this.IsTreeElement)
                {
                    AECElement root = this.GetRoot();
                    if (this == root)
                        return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Gets the treeMutatuionDelegates member containing a reference to all delegates needed for tree operations.
        /// </summary>
        public TreeMutationDelegates Tree
        {
            get { return this.treeMutationdDelegates; }
        }

        private readonly List<ViewMapButton> changeButtons = new List<ViewMapButton>();
        public List<ViewMapButton> ChangeButtons
        {
            get { return changeButtons; }
        }

        /// <summary>
        /// Gets if this element is part of the active geometry of the current model document.
        /// Returns true if the element is part of the active geometry.
        /// </summary>
        public virtual bool IsActive
        {
            get { return false; }
        }
        #endregion IAECElement methods

    /// <summary>
    /// Gets a flag that indicates if the AECElement should be taken up by AECManager intersection algorithm.
    /// </summary>
    /// <returns>true if the AECElement should be taken up by the AECManager intersection algorithm; otherwise, false.</returns>
    /// <remarks>
    /// The purpose of the property is to optimize the intersection calculation time.
    /// The way to optimize is, we consider only elements that can really intersect with another one in the intersection algorithm.
    /// </remarks>
    public virtual Boolean IsHandledByAECManagerIntersection()
    {
      return false;
    }

        /// <summary>
        /// If no FoilLink exists, caller can set the root to e.g. an AECFramingFiller or an other 'building' element.
        /// (Only for AECElement(s), which are creating geometry depending on the AECManager, i.e. BaseComponents for example,
        /// which are used by BaseBuildingElements.)
        /// </summary>
        public void SetInsertionParent(AECElement insertionParent)
    {
      // Only elements outside any foil accept an insertion parent. The field is set directly, with
      // no reference bookkeeping.
      if (this.objectFoil != null)
        return;
      
      this.parent = insertionParent;
    }
    #endregion properties

    #region methods
    #region Solids clipping
        /// <summary>
        /// Clip solids with provided solids.
        /// </summary>
        /// <param name="clipSolids">The clip solids.</param>
        public virtual void ClipAgainstSolids(SolidCollList clipSolids)
    {
      if (clipSolids == null)
        throw new BaseArgumentNullException("clipSolids");

      // The cached visualization and face polygons are discarded before subtracting, so they are
      // rebuilt from the clipped solids.
      this.DisposeVisualizationObject(false);
      this.FacesPolys.Clear();

      this.SubtractSolids(clipSolids);
    }
    #endregion Solids clipping

    #region children handling
    /// <summary>
    /// Adds an opening to the internal list of openings.
    /// </summary>
    /// <param name="opening">The opening element.</param>
    public int AddOpening(BaseOpening opening)
    {
      if (opening == null) throw new BaseArgumentNullException("opening");

      // An opening may share the element's reference set with a child. The reference is added only
      // once.
      if (!this.HasReferenceTo(opening))
        this.AddReferenceTo(opening);

      return this.openings.Add(opening);
    }

    /// <summary>
    /// Removes an opening from the internal list of openings.
    /// </summary>
    /// <param name="opening">The opening element.</param>
    public void RemoveOpening(BaseOpening opening)
    {
      if (opening == null) throw new BaseArgumentNullException("opening");

      this.RemoveReferenceTo(opening, true);
      this.openings.Remove(opening);
    }
    #endregion children handling

    #region virtual methods
    /// <summary>
    /// Cuts out the solids geometry of the given opening argument from the solid geometry of the current element.
    /// </summary>
    /// <param name="opening">The opening element.</param>
    public virtual void CutOutOpening(BaseOpening opening)
    {
      foreach (Solid solid in this.Solids)
      {
        // An opening whose solid is not built yet is built on demand, once per solid.
        if (opening.OpeningSolid == null)
          opening.OnReconstructSolidGeometry();

        if (opening.OpeningSolid != null)
        {
          Solid clonedOpeningSolid = null;
          try
          {
            // The clone is cut instead of the opening's own solid, so the opening stays whole for
            // the next solid. ValidateDifferenceSolid takes a tolerance of 0.05.
            clonedOpeningSolid = (Solid)opening.OpeningSolid.Clone();
            clonedOpeningSolid.ValidateDifferenceSolid(solid, 0.05);
            solid.Difference(clonedOpeningSolid);
          }
          catch (BaseException)
          {
            // A BaseException from the boolean operation skips this solid. Other exceptions are
            // logged, and the loop goes on.
            continue;
          }
          catch (Exception exc)
          {
            Logging.Log(this, "CutOutOpening(BaseOpening)", exc.Message, LoggingType.Error);
          }
          finally
          {
            // The visualization is discarded after every attempt, so the next draw reflects
            // whatever the solid became.
            if (clonedOpeningSolid != null)
              clonedOpeningSolid.Dispose();
            this.DisposeVisualizationObject(false);
          }
        }
      }
    }

        /// <summary>
        /// Loops through all children and calls the virtual method CutOutOpening(BaseOpening).
        /// </summary>
        public virtual void CutOutOpenings()
    {
      foreach (BaseOpening baseOpening in this.openings)
        this.CutOutOpening(baseOpening);
    }

        /// <summary>
        /// Called during the process of inserting a new project story.
        /// </summary>
        /// <returns>Returns true, if the AECElement should actually be wet to the new story.</returns>
        public virtual bool TransferToNewStory()
    {
      return true;
    }

    /// <summary>
    /// Called during the process of inserting a new project story. By default an element is transferred by
    /// the given offset and the call is directly forwarded to all children. Depending on the element type
    /// it is possible to call the base method as the last statement in the custom implementation or to call
    /// <see cref="TransferToNewStory()" /> before. Elements that does not do TransferToNewStory will set the
    /// Parent to null.
    /// </summary>
    /// <param name="document">The document the project story is in.</param>
    /// <param name="offset">The offset between the story levels in meters.</param>
    public virtual void OnNewStoryInserted(BStory story, Double offset)
    {
      Vector3 offsetVector = new Vector3(0.0, 0.0, offset);
      ((BaseObject)this).Move(offsetVector, false);
      foreach (AECElement child in this.Children)
        child.OnNewStoryInserted(story, offset);
    }

    /// <summary>
    /// Called after the insertion of a new story and the transfer of all objects to the story. This method is
    /// directly forwarded to the children and intended for light-weight post-processing of the elements.
    /// The classs AECWall implemented this method to establish corner relationships after story insertion.
    /// </summary>
    /// <param name="document">The document the project story is in.</param>
    public virtual void AfterNewStoryInserted(BStory story)
    {
    }

    /// <summary>Called during the process of changing the level of a foil object.</summary>
    public virtual void OnStoryLevelChanged(BStory story, Double offset)
    {
        Vector3 offsetVector = new Vector3(0.0, 0.0, offset);
        ((BaseObject)this).Move(offsetVector, false);
      // Tree members are not forwarded to, because the tree's own Move already moves its children.
      if (!this.IsTreeElement && !this.IsPartOfTree)
      {
                foreach (AECElement child in this.Children)
                    child.OnStoryLevelChanged(story, offset);
            }
    }

    /// <summary>Called during the process of changing the height of a foil object.</summary>
    public virtual void OnStoryHeightChanged(BStory story, Double offset)
    {
      foreach (AECElement child in this.Children)
        child.OnStoryHeightChanged(story, offset);
    }

    public virtual void OnFoilLevelChanged(BStory story, double offset)
    {
      Vector3 offsetVector = new Vector3(0.0, 0.0, offset);
      ((BaseObject)this).Move(offsetVector, false);
      foreach (AECElement child in this.Children)
        child.OnFoilLevelChanged(story, offset);
    }

    #endregion virtual methods

    #region framing handling
    /// <summary>
    /// Detach an child element from it's parent (ExChanging, Reconstructing)
    /// </summary>
    /// <param name="childElement">The child element.</param>
    public virtual void DetachChildElement(AECElement childElement)
    {
      if (childElement == null)
        throw new BaseArgumentNullException("childElement");

      childElement.DetachReferenceTo(this);

      if (childElement is BaseOpening)
        this.openings.Remove((BaseOpening)childElement);
    }

    /// <summary>
    /// Reattach an child element to it's parent (ExChanging, Reconstructing)
    /// </summary>
    /// <param name="childElement">The child element.</param>
    public virtual void ReAttachChildElement(AECElement childElement)
    {
      if (childElement == null)
        throw new BaseArgumentNullException("childElement");

      childElement.ReAttachReferenceTo(this);

      // An opening goes back into the openings list only if it is still a child.
      if (this.children.Contains(childElement) && childElement is BaseOpening)
        this.openings.Add((BaseOpening)childElement);
    }

    /// <summary>
    /// Performs an full cloning the source materials children and moves the cloned children
    /// to this instance. The Children of the source element are removed!
    /// </summary>
    /// <param name="sourceElement">Element containing the children materials</param>
    /// <param name="types">Types of children that should be cloned</param>
    public void CloneChildren(AECElement sourceElement, TypeList types)
    {
      CloneChildren(sourceElement, types, false, null, true);
    }

    /// <summary>
    /// Performs an full cloning the source materials children and moves the cloned children to this instance. The Children of the source element are removed!
    /// </summary>
    /// <param name="sourceElement">Element containing the children materials</param>
    /// <param name="types">Types of children that should be cloned</param>
    /// <param name="recursive">true for recursive cloning</param>
    /// <param name="recursiveStop">Type which should not be covered by the recursion</param>
    /// <param name="keepGuids">true for keeping the guid information of the cloned objects</param>
    public void CloneChildren(AECElement sourceElement, TypeList types, bool recursive, Type recursiveStop, bool keepGuids)
    {
      // Existing children are dropped from the list without unlinking. Clones are taken from the
      // source, and references to the originals are then removed.
      this.children.Clear();

      AECElementList clonedChilds = new AECElementList(sourceElement.Children.Count);

      // clone all children
      foreach (IAECElement child in sourceElement.Children)
      {
        AECElement childCon = (AECElement)child;
        AECElement oldChildParent = (AECElement)childCon.Parent;
        AECElement childClone = (AECElement)childCon.Clone();
        // The clone keeps the original's foil guid, so it lands on the same foil.
        childClone.objectFoilGuid = childCon.objectFoilGuid;

        childCon.DetachReferenceTo(this);
        // The clone is pointed at the source, and then the links copied from the original parent
        // are cut.
        if (childClone.Parent != null)
        {
          childClone.Parent = sourceElement;
          oldChildParent.DetachReferenceTo(childClone);
          childClone.RemoveReferenceTo(oldChildParent, true);
        }

        if (keepGuids)
          childClone.objectGuid = childCon.objectGuid;

        this.RemoveReferenceTo(childCon, true);

        // A null types value clones every child. The type filter only limits which clones are
        // kept, and the recursion still runs for children that are filtered out.
        if (types == null)
          clonedChilds.Add(childClone);
        else
        {
          Type childType = childCon.GetType();
          if (types.Contains(childType, true))
            clonedChilds.Add(childClone);
        }

        // check for recursion
        if (recursive)
        {
          if (recursiveStop == null)
            childClone.CloneChildren(childCon, types, true, null, keepGuids);
          else
          {
            // Recursion stops at children of the recursiveStop type or of a type derived from it.
            if (!childCon.ConvertibleToType(recursiveStop))
              childClone.CloneChildren(childCon, types, true, recursiveStop, keepGuids);
          }
        }
      }

      // add child clones to us
      foreach (IAECElement child in clonedChilds)
      {
        AECElement aecChild = (AECElement)child;

        // A clone already referenced is not added again. Tree clones are added without a
        // reference, matching AddChildElement.
        if (!this.HasReferenceTo(aecChild))
        {
          if (!aecChild.IsTreeElement)
            this.AddReferenceTo(aecChild);
          this.children.Add(aecChild);
          if (aecChild is BaseOpening)
            this.openings.Add((BaseOpening)aecChild);
        }

        aecChild.Parent = this;
      }
    }

    /// <summary>
    /// Performs a full cloning of all children.
    /// </summary>
    /// <returns>The cloned <see cref="AECElement"/>.</returns>
    public AECElement CloneWithChildren()
    {
      return CloneWithChildren(null);
    }

    /// <summary>
    /// Performs a full cloning of all children of the specified types.
    /// </summary>
    /// <param name="types">Type list.</param>
    /// <returns>The cloned <see cref="AECElement"/>.</returns>
    public AECElement CloneWithChildren(TypeList types)
    {
      return CloneWithChildren(types, false);
    }

    /// <summary>
    /// Performs a full cloning of all children of the specified types.
    /// </summary>
    /// <param name="types">Type list.</param>
    /// <param name="recursive">True for recursive clone.</param>
    /// <returns>The cloned <see cref="AECElement"/>.</returns>
    public virtual AECElement CloneWithChildren(TypeList types, bool recursive)
    {
      return CloneWithChildren(types, recursive, null, false);
    }

    /// <summary>
    /// Performs a full cloning of all children of the specified types.
    /// </summary>
    /// <param name="types">Type list.</param>
    /// <param name="recursive">True for recursive clone.</param>
    /// <param name="recursiveStop">Type of child don't cloned further.</param>
    /// <returns>The cloned <see cref="AECElement"/>.</returns>
    public virtual AECElement CloneWithChildren(TypeList types, bool recursive, Type recursiveStop)
    {
      return CloneWithChildren(types, recursive, recursiveStop, false);
    }

    /// <summary>
    /// Performs a full cloning of all children of the specified types.
    /// </summary>
    /// <param name="types">Type list.</param>
    /// <param name="recursive">True for recursive clone.</param>
    /// <param name="recursiveStop">Type of child don't cloned further.</param>
    /// <param name="keepGuids">True for keeping guid information of cloned materials.</param>
    /// <returns>The cloned <see cref="AECElement"/>.</returns>
    public virtual AECElement CloneWithChildren(TypeList types, bool recursive, Type recursiveStop, bool keepGuids)
    {
      AECElement clone = (AECElement)this.Clone();

      clone.CloneChildren(this, types, recursive, recursiveStop, keepGuids);
      if (keepGuids)
        clone.objectGuid = this.objectGuid;

      return clone;
    }

    /// <summary>
    /// Find the children matching to the specified type list. Caller has to remove the material from the document.
    /// </summary>
    /// <param name="searchUnderChildrens">true for searching also the children subtree. Caller has to remove the material from the document.</param>
    /// <returns>A <see cref="BaseObjectCollList"/> containing the found children in the list.</returns>
    public BaseObjectCollList FindChildren(Type sysType, bool searchUnderChildrens)
    {
      return FindChildren(sysType, searchUnderChildrens, null);
    }

    /// <summary>
    /// Find the children matching to the specified type list. Caller has to remove the material from the document.
    /// </summary>
    /// <param name="searchUnderChildrens">true for searching also the children subtree. Caller has to remove the material from the document.</param>
    /// <param name="recursiveStop">System.Type containing the type of object not to recurse into. Caller has to remove the material from the document. Caller has to remove the material from the document.</param>
    /// <returns>A <see cref="BaseObjectCollList"/> containing the found children in the list.</returns>
    public BaseObjectCollList FindChildren(Type sysType, bool searchUnderChildrens, Type recursiveStop)
    {
      BaseObjectCollList children = new BaseObjectCollList();

      if (searchUnderChildrens)
      {
        RecursiveFindChildren(sysType, ref children, recursiveStop);
      }
      else
      {
        foreach (IAECElement ie in this.Children)
        {
          AECElement childCon = (AECElement)ie;
          if (sysType == null)
            children.Add(childCon);
          else
          {
            // Matching uses the exact type only, unlike the stop type, which also matches
            // subclasses.
            if (childCon.GetType() == sysType)
              children.Add(childCon);
          }
        }
      }

      return children;
    }

    /// <summary>
    /// Finds an parent object by comparing to the specified system type.
    /// </summary>
    /// <param name="sysType">System type for comparison. If null, this is returned.</param>
    /// <returns>Object root parent object.</returns>
    public object FindParent(Type sysType)
    {
      // This returns the nearest element, starting with this one, whose type equals sysType or
      // derives from it. It returns null when none is found or a parent is not an AECElement.
      if (sysType == null || this.ConvertibleToType(sysType))
        return this;

      if (this.parent == null)
        return null;

      AECElement ei = this.parent as AECElement;
      if (ei == null)
        return null;
      else
        return ei.FindParent(sysType);
    }

    /// <summary>
    /// Find an parent object by comparing to the specified system type.
    /// </summary>
    /// <param name="parentElement">Root parent object.</param>
    /// <returns>Object root parent object.</returns>
    public object FindParent(AECElement parentElement)
    {
      if (parentElement == null)
        return null;

      if (this.Equals(parentElement))
        return this;

      if (this.parent == null)
        return null;

      AECElement ei = this.parent as AECElement;
      if (ei == null)
        return null;
      else
        return ei.FindParent(parentElement);
    }
    #endregion children handling

    #region tree handling
        /// <summary>
        /// Initializes the TreeMutatiodDelegates for the current object.
        /// </summary>
        private void InitTreeMutationDelegates()
    {
      //The object implements all needed methods intself.
      this.treeMutationdDelegates.SetUndoEntryDelegate = this;
      this.treeMutationdDelegates.SetUpdateDelegates = this;
      this.treeMutationdDelegates.SetRebuildDelegates = this;
      this.treeMutationdDelegates.SetTransformedTreeDelegate = this;
      this.treeMutationdDelegates.SetGetUpdateDataDelegate = this;
    }

    /// <summary>
    /// Initializes all TreeMutationDelegates for the element. This method may be overridden to initialize the elements
    /// specific delegates needed for update and rebuild process.
    /// </summary>
    /// <param name="reason">Reason for the current tree update.</param>
    public virtual void InitDelegates(TreeMutationReason reason)
    {
      this.InitTreeMutationDelegates();
    }

    /// <summary>
    /// Initializes all TreeMutationDelegates for children objects.
    /// </summary>
    /// <param name="reason">Reason for the current tree update.</param>
    /// <param name="recursive">True for recursive initialisation.</param>
    public virtual void InitDelegates(TreeMutationReason reason, bool recursive)
    {
      InitDelegates(reason);

      if (!recursive)
        return;

      foreach (IAECElement child in this.children)
      {
        AECElement aecChild = (AECElement)child;
        aecChild.InitDelegates(reason, recursive);
      }
    }

    /// <summary>
    /// Add an undo commands for tree operations.
    /// </summary>
    /// <param name="undoMode">Undo modus.</param>
    /// <param name="undoType">Name of undo entry.</param>
    public virtual void AddUndoEntry(Document.UndoMode undoMode, UndoManager.UndoType undoType)
    {
      // An entry is opened only when none is open. Inside an open entry the element is expected to
      // be added by the caller, which keeps one undo entry per tree mutation.
      if (Document.CreatesItem(undoMode) && this.Document.DocUndoManager.CurrentEntry == null)
      {
        this.Document.DocUndoManager.OpenEntry(undoType, GetTypeName(TypeNameCase.Normal));
        this.Document.DocUndoManager.AddElement(this);
        this.Document.DocUndoManager.CloseEntry();
      }
    }

    /// <summary>
    /// Removes the tree from document.
    /// </summary>
    /// <param name="args">TreeArgs object containing arguments for tree operation.</param>
    public virtual void RemoveTreeFromDocument(TreeArgs args)
    {
      if (!this.IsTreeElement)
        return;

      this.RecursiveRemoveTreeFromDocument(
          args.UndoMode, args.Reactive, args.DealThis, args.SendEvents);
    }

    /// <summary>
    /// Inserts the tree to document.
    /// </summary>
    /// <param name="args">TreeArgs object containing arguments for tree operation.</param>
    /// <param name="insertFoil">Rhe insertion Foil.</param>
    /// <param name="initDelegates">True for initializing delegates.</param>
    public virtual void InsertTreeToDocument(TreeArgs args, BFoil insertFoil, bool initDelegates)
    {
      if (!this.IsTreeElement)
        return;

      this.RecursiveInsertTreeToDocument(
          args.UndoMode, insertFoil, args.Reactive, args.DealThis, args.SendEvents, initDelegates);

      AECManager.InsertElement(this);
    }

    /// <summary>
    /// Inserts the tree to document.
    /// </summary>
    /// <param name="args">TreeArgs object containing arguments for tree operation.</param>
    /// <param name="insertFoil">Rhe insertion Foil.</param>
    public virtual void InsertTreeToDocument(TreeArgs args, BFoil insertFoil)
    {
      if (!this.IsTreeElement)
        return;

      this.RecursiveInsertTreeToDocument(
          args.UndoMode, insertFoil, args.Reactive, args.DealThis, args.SendEvents, false);

      AECManager.InsertElement(this);
    }

    /// <summary>
    /// Called after all children objects are inserted or removed during tree manipulations. Have to
    /// be overwritten in derivations.
    /// </summary>
    /// <param name="reason">The reason for modification.</param>
    public virtual object GetUpdateData(TreeMutationReason reason)
    {
      return this;
    }

    /// <summary>
    /// Gets the rebuild element for a tree mutation reason and finds the object which will be the next
    /// building root for the element.
    /// </summary>
    /// <param name="sender">The object, which is operated on.</param>
    /// <param name="reason">The reason for modification.</param>
    /// <returns>A reference to the building root element (commonly an AECFramingAxis)</returns>
    public virtual object GetRebuildElement(object sender, TreeMutationReason reason)
    {
      //Normally an element has to return an AECframingAxis
      //Code for restoring an element if it is removed from the broken hierachie.
      if (this.Foil == null)
      {
        // An element with no foil may be a stale instance of one that is still in the document.
        // The document's instance with the same guid is returned when found.
        IBaseObject ibObject = this.Document.FindBaseObjectByGuid(this.objectGuid);
        if (ibObject != null)
          return ibObject;
      }

      return this;
    }

    /// <summary>
    /// Updates the tree of an ''root'' object without undo and update data (replace
    /// initialisation, no events).
    /// </summary>
    public void UpdateTree()
    {
      UpdateTree(Document.UndoMode.None, null, false, true, false);
    }

    /// <summary>
    /// Updates the tree of an ''root'' object.
    /// </summary>
    /// <param name="undoMode">Undo modus.</param>
    /// <param name="reactive">True for reactive initialisation.</param>
    /// <param name="replace">True for replace initialisation.</param>
    /// <param name="sendEvents">True for sending insertion events.</param>
    public virtual void UpdateTree(Document.UndoMode undoMode, object updateData, bool reactive, bool replace, bool sendEvents)
    {
      if (!this.IsTreeElement)
        return;

      // The delegates are set for this element before the rebuild and then again for the whole
      // rebuilt subtree. Children created by RebuildTree have no delegates until the recursive
      // call.
      this.InitDelegates(TreeMutationReason.Changed);

      // The foil and selection are captured first, because removing the tree clears both.
      BFoil oldInsertFoil = this.Foil;
      bool isSelected = this.IsSelected;

      if (replace)
        this.Tree.RemoveTreeFromDocument(new TreeArgs(undoMode, reactive, true, sendEvents));

      this.Tree.RebuildTree(updateData);

      this.InitDelegates(TreeMutationReason.Changed, true);

      // Subscribers run after the rebuild and before reinsertion, so they see the new tree while
      // it is still outside the document.
      if (this.BeforeInsertTreeToDocument != null)
        BeforeInsertTreeToDocument(this, null);

      // The tree is only reinserted when it was removed here. With replace false the caller owns
      // insertion.
      if (replace)
        this.Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, oldInsertFoil);
      if (isSelected)
        this.IsSelected = true;
    }

    /// <summary>
    /// Called after transformations had been applied to the tree. Provides a chance to handle special transformations.
    /// </summary>
    public virtual void TransformedTree()
    {
    }

    /// <summary>
    /// Removes objects in children lists without checking for belonging to other tree.
    /// </summary>
    /// <param name="undoMode">Undo modus.</param>
    /// <param name="reactive">True for reactive initialisation.</param>
    /// <param name="dealThis">True for deling with the element.</param>
    /// <param name="sendEvents">True for sending insertion events.</param>
    internal void RecursiveRemoveTreeFromDocument(Document.UndoMode undoMode, bool reactive,
        bool dealThis, bool sendEvents)
    {
      // Children are removed before this element, so during removal each child can still reach its
      // parent through GetMutationParent. Children always use UndoMode.None, reactive mode and no
      // events, so one undo entry and one event set come only from the caller's level.
      foreach (IAECElement child in this.children)
      {
        AECElement childAec = (AECElement)child;
        childAec.RecursiveRemoveTreeFromDocument(Document.UndoMode.None, true, true, false);
      }

      // dealThis false empties the subtree but leaves this element in its foil. The Foil check
      // skips an element that is already removed.
      if (dealThis && this.Foil != null)
        this.Document.Remove(this, undoMode, reactive, sendEvents);
    }

    /// <summary>
    /// Removes a child element from the current tree, inserts the child element to a new tree and updates all modified
    /// (root) trees subsequently.
    /// </summary>
    /// <param name="treeElement">The element to remove.</param>
    /// <param name="undoMode">Undo modus.</param>
    public virtual void RemoveBough(AECElement treeElement, Document.UndoMode undoMode)
    {
      // This only acts inside a tree. The root check only guards against a null GetRoot from an
      // override.
      if (!this.IsTreeElement && !this.IsPartOfTree)
        return;

      AECElement root = this.GetRoot();
      if (root == null)
        return;

      // disable all view mans but remember to reenable
      bool disableViewMans = this.Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

      try
      {
        // The undo entry is recorded before any change, so undo can restore the state before
        // removal.
        treeElement.Tree.AddUndoEntry(undoMode, UndoManager.UndoType.Deletion);

        AECElement treeParent = null;
        AECElement rootElement = null;
        if (treeElement.IsTreeElement)
        {
          // For a tree element, the rebuild root comes from its delegate. If no delegate was set,
          // this is a programming error and is thrown rather than passed over.
          rootElement = treeElement.Tree.GetRebuildElement(TreeMutationReason.Removed) as AECElement;
          if (rootElement == null)
            throw new BaseInvalidOperationException(
                "Attention faulty programming, the Delegate for GetRebuildElement was not set");
          treeParent = treeElement.FindParent(rootElement) as AECElement;
        }
        else if (treeElement.IsPartOfTree)
        {
          treeParent = treeElement.Parent as AECElement;
          rootElement = treeParent;
        }

        // With no tree parent, or when the element is its own rebuild root, it is only unlinked
        // from this list. No rebuild is needed.
        if (treeParent == null || treeElement == rootElement)
        {
          this.RemoveChildElement(treeElement, false);
          // Parent is set back to this right after RemoveChildElement cleared it. The subtree's
          // GetUpdateData and rebuild still need to reach this element as their parent.
          treeElement.Parent = this;
        }
        else
        {
          // The element's own foil is preferred. The parent's foil is the fallback for an element
          // that is not inserted at the moment.
          BFoil insertFoil = treeElement.Foil;
          if (insertFoil == null)
            insertFoil = this.Foil;

          // The subtree must leave the document before it is unlinked and rebuilt, then go back in
          // whole. Otherwise stale pieces would stay in the view managers.
          treeElement.Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

          this.RemoveChildElement(treeElement, false);
          treeElement.Parent = this;

          object updateData = treeElement.Tree.GetUpdateData(TreeMutationReason.Removed);

          treeElement.Tree.RebuildTree(updateData);
          treeElement.Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, insertFoil);
        }
      }
      finally
      {
        // enable view mans, if disabled
        if (disableViewMans)
          this.Document.EnableAllViewMans(true);
      }
    }

    /// <summary>
    /// Inserts a object in children lists without checking for belonging to other tree.
    /// </summary>
    /// <param name="undoMode">Undo modus.</param>
    /// <param name="reactive">True for reactive initialisation.</param>
    /// <param name="insertFoil">Insertion Foil.</param>
    /// <param name="initDelegates">True for initializing delegates.</param>
    /// <param name="dealThis">True for deling with the element.</param>
    /// <param name="sendEvents">True for sending insertion events.</param>
    internal void RecursiveInsertTreeToDocument(Document.UndoMode undoMode, BFoil insertFoil, bool reactive,
      bool dealThis, bool sendEvents, bool initDelegates)
    {
      // Delegates are set for the whole subtree before any insertion, because Document.Insert may
      // fire notifications that rely on them.
      if (initDelegates)
        this.InitDelegates(TreeMutationReason.Inserted, true);
      
      // Children are inserted before this element, the reverse of removal. Like removal, they get
      // no undo entry and no events.
      foreach (IAECElement child in this.children)
      {
        AECElement childAec = (AECElement)child;
        childAec.RecursiveInsertTreeToDocument(Document.UndoMode.None, insertFoil,
            true, true, false, false);
      }

      // The Contains check makes a repeated insert into the same foil do nothing.
      if (dealThis && insertFoil != null && !insertFoil.BaseObjectList.Contains(this))
        this.Document.Insert(this, insertFoil, undoMode, reactive, sendEvents);
    }

    /// <summary>
    /// Inserts a child element to the current tree and updates all modified (root) trees subsequently.
    /// </summary>
    /// <param name="treeElement">The element to insert.</param>
    /// <param name="undoMode">Undo modus.</param>
    public virtual void InsertBough(AECElement treeElement, Document.UndoMode undoMode)
    {
      if (!this.IsTreeElement && !this.IsPartOfTree)
        return;

      AECElement root = this.GetRoot();
      if (root == null)
        return;

      // disable all view mans but remember to reenable
      bool disableViewMans = this.Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

      try
      {
        treeElement.Tree.AddUndoEntry(undoMode, UndoManager.UndoType.Insertion);

        // The foil is captured before removal, because RemoveTreeFromDocument clears the element's
        // Foil.
        BFoil insertFoil = treeElement.Foil;
        if (insertFoil == null)
          insertFoil = this.Foil;

        treeElement.Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

        // undoRedo is false so Parent and references are set before GetUpdateData reads the tree.
        this.AddChildElement(treeElement, false);

        object updateData = treeElement.Tree.GetUpdateData(TreeMutationReason.Inserted);

        treeElement.Tree.RebuildTree(updateData);
        treeElement.Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, insertFoil);
      }
      finally
      {
        // enable view mans, if disabled
        if (disableViewMans)
          this.Document.EnableAllViewMans(true);
      }
    }

    /// <summary>
    /// Removing, inserting. updating an branch of the tree without modifiing the whole tree.
    /// </summary>
    /// <param name="treeElement">The element for the modification</param>
    /// <param name="undoMode">The type fo modification</param>
    public virtual void UpdateBough(AECElement treeElement, Document.UndoMode undoMode = Document.UndoMode.None)
    {
      if (!this.IsTreeElement && !this.IsPartOfTree)
        return;

      AECElement root = this.GetRoot();
      if (root == null)
        return;

      // disable all view mans but remember to reenable
      bool disableViewMans = this.Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

      try
      {
        // The delegates are reset to the Changed reason before the undo entry and rebuild use
        // them.
        treeElement.InitDelegates(TreeMutationReason.Changed);
        treeElement.Tree.AddUndoEntry(undoMode, UndoManager.UndoType.TreeMutation);

        BFoil insertFoil = treeElement.Foil;
        if (insertFoil == null)
          insertFoil = this.Foil;

        // Selection is lost when the element leaves the document, so it is restored after
        // reinsertion.
        bool isSelected = this.IsSelected;

        treeElement.Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

        object updateData = treeElement.Tree.GetUpdateData(TreeMutationReason.Changed);

        // replace is false because the tree was already removed above and is reinserted just
        // after. With replace true, UpdateTree would remove and insert it a second time.
        treeElement.Tree.UpdateTree(Document.UndoMode.None,
            updateData, true, false, false);
        treeElement.Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, insertFoil);

        if (isSelected)
          this.IsSelected = true;
      }
      finally
      {
        // enable view mans, if disabled
        if (disableViewMans)
          this.Document.EnableAllViewMans(true);
      }
    }

    /// <summary>
    /// Gets the High-Level parent ('root') of the current tree.
    /// </summary>
    /// <returns></returns>
    public virtual AECElement GetRoot()
    {
      // A root is reached at a missing parent, a parent that is not an AECElement, or a parent
      // that is not a tree element. A non-tree parent therefore ends the tree, and its child
      // counts as the root.
      if (this.parent == null)
        return this;

      AECElement aecParent = this.parent as AECElement;

      if (aecParent == null || !aecParent.IsTreeElement)
        return this;

      return aecParent.GetRoot();
    }

    /// <summary>
    /// Clones this IAECTreeElement including the whole subtree with the same guids as this one.
    /// This operation is performed for every element which is contained by the subtree. 
    /// </summary>
    /// <returns></returns>
    public virtual AECElement CloneUndoTree()
    {
      // This is only allowed for tree elements. The clone covers the whole subtree and keeps
      // guids, so undo can swap it in for the live tree.
      if (!this.IsTreeElement)
        throw new BaseInvalidOperationException("CloneUndoTree called for a non 'tree-element'");

      return this.CloneWithChildren(null, true, null, true);
    }
    #endregion tree handling

    #region methods to derive
        /// <summary>
        /// Subtract the given solids from the internal solid geometry (used to clip geometry against other elements).
        /// This method does not touch children (openings!).
        /// </summary>
        /// <param name="clipSolids">The clip solids.</param>
        protected virtual void SubtractSolids(SolidCollList clipSolids)
    {
      this.solids.SubtractSolids(clipSolids);
    }

    /// <summary>
    /// Called after changes on old scene node objects.
    /// </summary>
    protected virtual void UpdateVisualizationObject()
    {
      if (this.visualizationObject == null)
        return;

      Transform3DList texTransList = null;
      if (this.objectProps != null && this.objectProps.Count > 0)
      {
        AECProperties props = this.objectProps[0] as AECProperties;
        if (props != null)
        {
          texTransList = props.TextureTransformList;
        }
      }

      this.UpdateSceneNode(visualizationObject, texTransList);
    }

    /// <summary>
    /// Called after changes to solid geometry nodes.
    /// </summary>
    protected virtual void UpdateSceneNode(ISceneNode sceneNode, Transform3D texTransform)
    {
      if (sceneNode == null)
        return;

      // A material index outside the material list is skipped, and the node keeps its current
      // material.
      if (sceneNode.SolidMaterialIndex >= 0 && sceneNode.SolidMaterialIndex < visualizationMaterials.Count)
      {
        sceneNode.Material.CopyFrom(visualizationMaterials[sceneNode.SolidMaterialIndex], false);
      }

      if (texTransform != null)
        sceneNode.TextureTransform.CopyValuesFrom(texTransform);

      for (int i = 0; i < sceneNode.ChildCount; i++)
        UpdateSceneNode(sceneNode.GetChild(i), texTransform);
    }

    /// <summary>
    /// Called after changes to solid geometry nodes.
    /// </summary>
    protected virtual void UpdateSceneNode(ISceneNode sceneNode, Transform3DList texTransformList)
    {
      if (sceneNode == null)
        return;

      if (sceneNode.SolidMaterialIndex >= 0 && sceneNode.SolidMaterialIndex < visualizationMaterials.Count)
      {
        sceneNode.Material.CopyFrom(visualizationMaterials[sceneNode.SolidMaterialIndex], false);
      }

      // Each node takes the texture transform at its own material index. Nodes with no matching
      // transform keep their own.
      if (texTransformList != null && sceneNode.SolidMaterialIndex >= 0 &&
          sceneNode.SolidMaterialIndex < texTransformList.Count)
        sceneNode.TextureTransform.CopyValuesFrom(texTransformList[sceneNode.SolidMaterialIndex]);

      for (int i = 0; i < sceneNode.ChildCount; i++)
        UpdateSceneNode(sceneNode.GetChild(i), texTransformList);
    }

    /// <summary>
    /// Kümmert sich um die Einfügung des Bemaßungspfeils in das V2D.
    /// </summary>
    protected virtual void DrawMeasureLine(Line2 measureLine, ViewMan2D viewMan, LineProperties measureLineProps, LineProperties fillProps,
        object buttonData, bool moveOuter, int lineIndex = 0, double drawOffset = -1.0)
    {
      // Lines shorter than 1e-5 draw nothing. Dividing by the text width and placing the arrows on
      // a zero-length line would give meaningless geometry.
      if (measureLine.Length < 0.00001)
      {
        return;
      }

      ViewMap2D viewMap = viewMan.ViewMap as ViewMap2D ;
      if (viewMap == null)
        return;

      // This is the model distance of one screen pixel. All arrow, button and spacing sizes below
      // are multiples of it, so they keep a fixed on-screen size at any zoom.
      double arrowHeight = viewMap.GetDistancePerPixel();
      double textWidth = 0.0;
      double textHeight = 0.0;

      // Länge des Bemaßungsgeometrie	
      Unit lengthUnit = Torvolio.CyCore.Application.Settings.Unit.Units[(int)UnitType.Length];
      string valueString;
	    // Rounding to 15 decimals removes floating-point noise before formatting. Without a length
	    // unit the fallback is always three decimals, for example 2.5 becomes "2.500".
	    double value = Util.Round(measureLine.Length, 15);
      if (lengthUnit != null)
        valueString = lengthUnit.FormatValue(value, true, lengthUnit.DefaultDescription.DecimalPlaces);
      else
        valueString = Util.Round(value, 3).ToString("0.000");

      Font font = new Font("Arial", (float)3);
      Graphics g = viewMap.ViewForm.CreateGraphics();
      bool guiPoints = false;

      Torvolio.CyCore.V2D.V2DText.GetTextBoxDIN(g, font, valueString, ref textHeight, ref textWidth, false);

      // A text box shorter than 12 pixels is grown by raising the font size from 4 upwards. The
      // loop stops at the first size whose scaled height exceeds 12 pixels, or after size 23.
      if(textHeight < arrowHeight * 12.0)
      {
        for(int fontSize = 4; fontSize < 24; fontSize++)
        {
          font.Dispose();
          font = new Font("Arial", (float)fontSize);

          Torvolio.CyCore.V2D.V2DText.GetTextBoxDIN(g, font, valueString, ref textHeight, ref textWidth, false);

          if(textHeight * viewMan.Scale > arrowHeight * 12.0)
            break;
        }
      }
      g.Dispose();

      // zugabe is the overshoot trimmed from each end of the dimension line, 0.125 model units by
      // default. measureLineLength is what is left between the ends and two arrow heights each
      // side. For example, a 3.0 line at 0.01 per pixel leaves 3.0 - 0.25 - 0.04 = 2.71.
      double zugabe = 0.125;
      double measureLineLength = measureLine.Length - zugabe * 2 - arrowHeight * 4;

      // Muss die BemaßungsLinie verlängert werden
      if(measureLine.Length < ((2 * zugabe) + textWidth * viewMan.Scale))
      {
        // guiPoints marks a line too short for its label. The text is then sized to fit the line
        // in model units instead of being scaled by viewMan.Scale, and the text and offsets below
        // take the unscaled branch.
        guiPoints = true;
        // The aspect ratio is taken before textWidth is changed, so the new height keeps the
        // label's proportions.
        double  aspect = textHeight / textWidth;
	      double pixelDistMin = viewMap.GetDistancePerPixel() * 16;
        if(measureLineLength < pixelDistMin)
        {
          // extraPixelLength is half of what remains after 0.02 is reserved and half the text
          // width is removed. zugabe becomes half of that. For example, with length 0.5 and
          // textWidth 0.2, (0.48 / 2) - 0.1 = 0.14 and zugabe is 0.07.
          double extraPixelLength = (measureLine.Length - .02) / 2 - (textWidth / 2);

          zugabe = extraPixelLength / 2;
          // Es fehlen 2 cm für die Bemaßungsdarstelleung FaceExtrud
          if (zugabe < AECElement.DefaultOpeningExtrudeFaces)
            return;

          // The label width is clamped to at least 16 pixels and at most its natural scaled width.
          double widthX = measureLine.Length - extraPixelLength - arrowHeight * 4;
          if(widthX < pixelDistMin)
            widthX = pixelDistMin;
          else if(widthX > textWidth * viewMan.Scale)
            widthX = textWidth * viewMan.Scale;

          textWidth = widthX;
        }
				else
          textWidth = measureLineLength;

        textHeight = textWidth * aspect;
      }

      // Bubblewerte für die Plusminusimages
      Image[] iArray = new Image[2];
      iArray[0] = (font.Height < 10) ? ResourceHelper.LoadBitmap("imgPlusMinus") : ResourceHelper.LoadBitmap("imgPlusMinusSmall");
      iArray[1] = (font.Height >= 10) ? ResourceHelper.LoadBitmap("imgPlusMinusSmallSelected") : ResourceHelper.LoadBitmap("imgPlusMinusSelected");

      // This is the icon height plus 4 pixels, converted to model units. It is used as the minimum
      // offset for short lines, so the button does not sit on the measured edge.
      double space = (iArray[0].Height + 4) * arrowHeight;

      // Feststellen das außerhalb gezeichnet wird
      double offset = drawOffset > -0.00001 ? drawOffset : (lineIndex + 1) * ((((1.5 * textHeight) * (guiPoints ? 1.0 : viewMan.Scale)) + (lineIndex * (textHeight / 2) * (guiPoints ? 1.0 : viewMan.Scale))));
      double offsetMin = guiPoints ? space : 0.0;

      if(moveOuter == true)
      {
        // moveOuter flips the side of the parallel line by negating both the offset and its
        // minimum.
        offset *= -1;
        offsetMin *= -1;
      }

      // The parallel distance is never smaller in magnitude than offsetMin, which is nonzero only
      // for short lines.
      measureLine = measureLine.CreateParallel(Util.Abs(offset) < Util.Abs(offsetMin) ? offsetMin : offset);

	    List<IGeo2D> pointlist = new List<IGeo2D>();
	    //.. Einfügen der Bemaßungslinie
	    Line2 line1 = new Line2(measureLine);
	    // Negative extension pulls both ends in by zugabe.
	    line1.Extend(-zugabe, -zugabe); 
      viewMan.InsertLineSegment(this, line1.p1, line1.p2, measureLineProps, V2DObjectBehaviorFlags.DefaultFlags, drawingPriority);
	    pointlist.Add(line1);

	    //.. Einfügen der Linie1 an der Startkoordinate der Bemaßungslinie
	    Line2 line2 = new Line2(measureLine);
	    // This keeps a zugabe-long stub at the start of the line, then turns it 90 degrees about
	    // its midpoint to form the start tick.
	    line2.Extend(-zugabe, -(line2.Length - (-zugabe)));
	    line2.Rotate(line2.CreateCollinearPoint(line2.Length / 2), Math.PI / 2);

      viewMan.InsertLineSegment(this, line2.p1, line2.p2, fillProps, V2DObjectBehaviorFlags.DefaultFlags, drawingPriority); // Verlänerungslinie1
	    pointlist.Add(line2);

	    //.. Einfügen der Linie2 am ende der Bemaßungslinie
	    Line2 line3 = new Line2(measureLine);
	    // This is the same stub at the end of the line, turned into the end tick.
	    line3.Extend(-(line3.Length - zugabe), +zugabe);
	    line3.Rotate(line3.CreateCollinearPoint(line3.Length / 2), Math.PI / 2);
      viewMan.InsertLineSegment(this, line3.p1, line3.p2, fillProps, V2DObjectBehaviorFlags.DefaultFlags, drawingPriority); // Verlänerungslinie2
	    pointlist.Add(line3);

	    // Die Endpunkte für die Pfeile berechnen	  
      Line2 lineArrow1 = new Line2(measureLine.CreateCollinearPoint(zugabe / 2), measureLine.CreateCollinearPoint(zugabe / 2 + zugabe));
      lineArrow1.Rotate(lineArrow1.CreateCollinearPoint(lineArrow1.Length / 2), Math.PI / 2);

			Poly2 poly = new Poly2();
      poly.Points.Add(measureLine.p1);
      poly.Points.Add(lineArrow1.p2);
      poly.Points.Add(lineArrow1.p1);
      poly.Closed = true;

      viewMan.InsertPoly2Ex(this, new Poly2Ex(poly), fillProps, HatchFillProperties.DefaultBlack, V2DObjectBehaviorFlags.DefaultFlags, drawingPriority);

	    pointlist.Add(poly);

      // This is the mirror of the start arrow, measured back from the end of the line. The tip is
      // measureLine.p2.
      Line2 lineArrow2 = new Line2(measureLine.CreateCollinearPoint(measureLine.Length - 3 * (zugabe / 2)), measureLine.CreateCollinearPoint(measureLine.Length - zugabe / 2));
      lineArrow2.Rotate(lineArrow2.CreateCollinearPoint(lineArrow2.Length / 2), Math.PI / 2);

      poly = new Poly2();
      poly.Points.Add(measureLine.p2);
      poly.Points.Add(lineArrow2.p2);
      poly.Points.Add(lineArrow2.p1);
      poly.Closed = true;

      viewMan.InsertPoly2Ex(this, new Poly2Ex(poly), fillProps, HatchFillProperties.Default, V2DObjectBehaviorFlags.DefaultFlags, drawingPriority);

	    pointlist.Add(poly);

	    // Die Values für den PlusMinus Bubble berechnen.
      double bubbleSize = iArray[0].Height / 2 + 5;
  	    bubbleSize *= arrowHeight;

	    measureLine.CreateParallel(bubbleSize);
	    // Winkel der auschlaggebenden Linie ermitteln
      double oAngle = measureLine.Angle;
	    // The line is rotated to horizontal about p1, so the button and text offsets can be
	    // applied along y. Afterwards both points and the line are rotated back by the same angle.
	    measureLine.Rotate(measureLine.p1, -oAngle);

      Vector2 newBubPos = measureLine.CreateCollinearPoint(measureLine.Length / 2);
      Vector2 newTextPos = new Vector2(newBubPos);
      newBubPos.y += bubbleSize;
      newTextPos.y -= (guiPoints ? textHeight : textHeight * viewMan.Scale) * 1.0;
      newBubPos.Rotate(measureLine.p1, oAngle);
      newTextPos.Rotate(measureLine.p1, oAngle);
      measureLine.Rotate(measureLine.p1, oAngle);
      // The button is collected in ChangeButtons with buttonData, so ViewMapButtonPressed can tell
      // which dimension was clicked.
      ChangeButtons.Add(new ViewMapButton(this, new Vector3(newBubPos), viewMap, null, iArray, base.ObjectGuid, ButtonAction.MeasureMouseDown,buttonData));

      // The angle is brought into 0..2π before normalizing and before the text-flip test below.
      oAngle = measureLine.Angle < 0 ? measureLine.Angle + 2 * Math.PI : measureLine.Angle;
	 		
			Line2 pointlists = new Line2(measureLine);
      Line2 mLine = new Line2(measureLine);
			pointlists.Rotate(mLine.p1, measureLine.Angle);
      mLine.Rotate(mLine.p1, measureLine.Angle);

			oAngle = Util.NormalizeAngle(oAngle);
      double translation = 0.0;
      if(!guiPoints)
			  translation =  (measureLine.GetDirection().IsNegative() ? -1.0 : 1.0) *  textWidth * viewMan.Scale / 2.0;
	    Vector2 txtPos = new Vector2(measureLine.CreateCollinearPoint(measureLine.Length/2 - translation));

			// Der 3D Text wird je nach Position der Bemaßung gedreht angezeigt.
			if(oAngle > Math.PI / 2 && oAngle <= Math.PI + 0.00001)
			    oAngle -= Math.PI;
			else if(oAngle > Math.PI && oAngle <= 1.5 * Math.PI)
			    oAngle -= Math.PI;

			txtPos.x = txtPos.x - (guiPoints ? 0 : textWidth/2 * viewMan.Scale);

      Torvolio.CyCore.V2D.V2DText V2DText;
      if (guiPoints)
      {
        V2DText = new Torvolio.CyCore.V2D.V2DText(newTextPos, valueString, font, textHeight, textWidth, guiPoints, oAngle, Color.Red, 1,
            HAlignment.Middle, VAlignment.Middle, V2DObjectBehaviorFlags.LayerChangable, DrawingPriority);
        V2DText.HideSelectedRectangle = true;
        // The text is tagged with the first 2D view when one exists. With no view it stays
        // untagged.
        if (viewMap.ViewMan2D.Count > 0)
          V2DText.Tag = viewMap.ViewMan2D[0].View;
        viewMap.ViewMan2D.InsertV2DObject(this, V2DText);
      }
      else
      {
        V2DText = new Torvolio.CyCore.V2D.V2DText(newTextPos, valueString, font, textHeight, textWidth, guiPoints, oAngle, Color.Red, 1,
            HAlignment.Middle, VAlignment.Middle, V2DObjectBehaviorFlags.LayerChangable, DrawingPriority);
        if (viewMap.ViewMan2D.Count > 0)
          V2DText.Tag = viewMap.ViewMan2D[0].View;
        V2DText.HideSelectedRectangle = true;
        viewMap.ViewMan2D.InsertV2DObject(this, V2DText);
      }
    }

    /// <summary>
    /// To identify objects of the same class, that are direct or indirect ancestors of the current one.
    /// </summary>
    private bool ConvertibleToType(Type sysType)
    {
      Type objType = this.GetType();

      if (objType == sysType)
        return true;

      if (objType.IsSubclassOf(sysType))
        return true;

      return false;
    }

    /// <summary>
    /// Find all objects of the specified system type beneath this children level in one list.
    /// </summary>
    /// <param name="sysType">The system type to find.</param>
    /// <param name="children">The list to place the results in.</param>
    /// <param name="recursiveStop">The type of object not to recurse into. Set null to recurse always.</param>
    private void RecursiveFindChildren(Type sysType, ref BaseObjectCollList children, Type recursiveStop)
    {
      foreach (IAECElement ie in this.Children)
      {
        AECElement childCon = (AECElement)ie;
        if (sysType == null)
          children.Add(childCon);
        else
        {
          if (childCon.GetType() == sysType)
            children.Add(childCon);
        }

        if (recursiveStop == null)
          childCon.RecursiveFindChildren(sysType, ref children, null);
        else
        {
          if (!childCon.ConvertibleToType(recursiveStop))
            childCon.RecursiveFindChildren(sysType, ref children, recursiveStop);
        }
      }
    }
    #endregion methods to derive
    #endregion methods

    /// <summary>
    /// Dissolving a group rebuilds the links it held. Children are found by the guids kept in
    /// childGuidCollList, looked up in the group's saved element list. Links are cut both ways
    /// before guids are renewed, and then the children are attached again with AddChildElement, so
    /// the guid and reference bookkeeping starts from a known state.
    /// </summary>
    public override void FinalizeGroupDissolving(bool move)
    {
      // A tree element that still has a parent is not moved here, even when move is true. Its
      // parent's tree moves it through the Move override, so moving it here as well would shift it
      // twice.
      base.FinalizeGroupDissolving((!this.IsTreeElement || this.Parent == null) && move);

      if (childGuidCollList == null)
        childGuidCollList = new GuidCollList();
      if (openingGuidCollList == null)
        openingGuidCollList = new GuidCollList();

        List<IGroupableBaseObject> childElements = new List<IGroupableBaseObject>();
        foreach (Guid childGuid in childGuidCollList)
        {
          // The null-conditional chain yields null when there is no parent group, no saved group
          // or no element list, and such guids are skipped. A guid with no match in the saved
          // group is skipped the same way.
          IGroupableBaseObject child = this.parentGroup?.SavedGroup?.ElementList?.FirstOrDefault(b => ((BaseObject)b).ObjectGuid == childGuid);

            if (child != null)
            childElements.Add(child);
          }

      foreach (IGroupableBaseObject child in childElements)
      {
        BaseObject childObject = child as BaseObject;
        childObject.DetachReferenceTo(this);
        this.DetachReferenceTo(childObject);
          }

      // Only a root gets a new guid here. A child's guid is renewed below by its own loop pass,
      // and UpdateObjectGuid does nothing for an element already flagged IsCloned.
      if (this.Parent == null)
        base.UpdateObjectGuid();

      foreach (IGroupableBaseObject child in childElements)
      {
        AECElement iChild = child as AECElement;
        if (iChild != null)
        {
          // The guid is renewed before IsCloned is set, because the UpdateObjectGuid override does
          // nothing once IsCloned is true.
          iChild.UpdateObjectGuid();
          iChild.IsCloned = true;

          // undoRedo is false, so the child's Parent is set and the reference bookkeeping runs as
          // for a fresh insert.
          AddChildElement(iChild, false);
        }
      }
    }

    /// <summary>
    /// The returned list starts with the clone of this element, then clones of its openings, then
    /// the non-opening descendants of the clone. Openings are cloned separately here, and
    /// CloneChild skips them so they are not added twice.
    /// </summary>
    public override List<IGroupableBaseObject> CloneChildWithChildren(List<IGroupableBaseObject> objects)
    {
      AECElement clone = this.CloneWithChildren();
      clone.SaveAsGroup = true;
      List<IGroupableBaseObject> elementList = new List<IGroupableBaseObject>();
      elementList.Add(clone);

      // This element is flagged IsCloned, so a later UpdateObjectGuid keeps its current guid.
      this.IsCloned = true;

      foreach (BaseOpening i in this.Openings)
      {
        IGroupableBaseObject o = i as IGroupableBaseObject;
        if (o == null) continue;
        AECElement child = (AECElement)i.Clone();

        if (objects.Contains(o))
          o.IsCloned = true;

        // The opening clone is linked to this element, not to the clone. Its parentGuid is set to
        // this element's guid directly, so the link survives saving as a group.
        child.Parent = this;
        child.parentGuid = this.ObjectGuid;
        child.SaveAsGroup = true;
        clone.openings.Add((BaseOpening)child);
        elementList.Add(child);
      }

      CloneChild(clone, elementList);

      return elementList;
    }

    /// <summary>
    /// Whether the element is left out when its parent is cloned with its children into an object
    /// group (none by default).
    /// </summary>
    public virtual bool Exclude
    {
      get { return false; }
    }

    /// <summary>
    /// This walks the clone's children depth first and adds each groupable, non-excluded child
    /// once. A child found in the list already is still descended into, but it is not added again.
    /// </summary>
    private void CloneChild(AECElement clone, List<IGroupableBaseObject> elementList)
    {
      foreach (IAECElement childelement in clone.children)
      {
        if (childelement is BaseOpening)
          continue;
        IGroupableBaseObject child = childelement as IGroupableBaseObject;
        if (child == null || ((AECElement)child).Exclude)
          continue;
        if (!elementList.Contains(child))
          elementList.Add(child);
        CloneChild((AECElement)child, elementList);
      }
    }
    public override void AfterGroupDissolved()
    {
      base.AfterGroupDissolved();
    }

    /// <summary>
    /// This collects all descendants depth first into elementList. The Contains check stops a child
    /// that is already listed from being walked a second time.
    /// </summary>
    public override void GroupAddChildren(List<IGroupableBaseObject> elementList)
    {
      foreach (IAECElement element in children)
      {
        AECElement iChild = element as AECElement;
        if (iChild == null || elementList.Contains(iChild))
          continue;
        elementList.Add(iChild);
        iChild.GroupAddChildren(elementList);
      }
    }

    /// <summary>
    /// Cloned elements keep their guid, so links recorded by guid during group copying stay valid.
    /// </summary>
    public override void UpdateObjectGuid()
    {
      if (!IsCloned)
        base.UpdateObjectGuid();
    }

    public virtual void ViewMapButtonPressed(ViewMapButton data)
    {
    }

    private bool showMeasure = true;
    public bool ShowMeasure
    {
      get { return showMeasure; }
      set { showMeasure = value; }
    }
    public virtual Line2List GetMeasuring(ViewMan2D viewMan, Poly3 topViewPoly, bool onlyLines)
    {
      return new Line2List();
    }

    public virtual IGeo2D Hull{get{return null;}}

    public string PosName { get; set; }

    public int PosNumber
    {
        get; set;
    }

    public bool ShowPositionText { get; set; }

    public virtual Vector3 GetTextPosition()
    {
        return new Vector3();
    }

    public virtual bool SupportPosText { get; set; }

      public virtual double PositionTextAngle { get; set; }

      public virtual bool PositionTextVisible { get => false; }

      public override bool AllowDrawCustom => true;

    #region IMutatorTarget
    // The mutators (solid subtractions) cutting the element; set again by Mutation on every update,
    // so they are not saved.
    [NonSerialized]
    private List<IMutatorObject> mutatorReferences;
    [NonSerialized]
    private bool hasBeenMutated;

    /// <summary>The mutators referenced by the element (null while there is none).</summary>
    public IList<IMutatorObject> MutatorReferences
    {
      get { return this.mutatorReferences; }
    }

    public virtual void AddMutatorReference(IMutatorObject mutatorObject)
    {
      if (mutatorObject == null)
        return;
      if (this.mutatorReferences == null)
        this.mutatorReferences = new List<IMutatorObject>();
      if (!this.mutatorReferences.Contains(mutatorObject))
        this.mutatorReferences.Add(mutatorObject);
    }

    public virtual void RemoveMutatorReference(IMutatorObject mutatorObject)
    {
      if (this.mutatorReferences == null)
        return;
      this.mutatorReferences.Remove(mutatorObject);
      if (this.mutatorReferences.Count == 0)
        this.mutatorReferences = null;
    }

    /// <summary>Whether the element's geometry was cut by its mutators (DoMutation made a cut).</summary>
    public bool HasBeenMutated
    {
      get { return this.hasBeenMutated; }
      set { this.hasBeenMutated = value; }
    }

    /// <summary>
    /// Builds the element's solids anew, uncut, and drops its scene node, so that DoMutation cuts the
    /// fresh geometry.
    /// </summary>
    public virtual void RebuildForMutation()
    {
      this.ConstructSolidGeometry();
      this.DisposeVisualizationObject(false);
      this.hasBeenMutated = false;
    }

    /// <summary>Whether a referenced mutator's bounds cut into the element's bounds.</summary>
    public override bool IsIntersectedByMutator()
    {
      return this.CheckMutatorBounds(BoundsIntersectionType.Intersection);
    }

    /// <summary>Whether a referenced mutator's bounds enclose the element completely.</summary>
    public override bool IsInvisibleByMutator()
    {
      return this.CheckMutatorBounds(BoundsIntersectionType.Enclosure);
    }

    private bool CheckMutatorBounds(BoundsIntersectionType intersectionType)
    {
      if (this.mutatorReferences == null)
        return false;
      IBounds bounds = this.GetBounds();
      if (bounds == null || bounds.Empty)
        return false;
      foreach (IMutatorObject mutator in this.mutatorReferences)
      {
        if (mutator.CheckBounds(bounds) == intersectionType)
        {
          // DoMutation asks this before it cuts: an element found cut is marked as mutated, so a
          // later change of the mutator rebuilds it (AECManager.FinalizeUpdate).
          if (intersectionType == BoundsIntersectionType.Intersection)
            this.hasBeenMutated = true;
          return true;
        }
      }
      return false;
    }
    #endregion IMutatorTarget
    }
  #endregion AECElement
}
