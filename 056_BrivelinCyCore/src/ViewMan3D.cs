namespace Torvolio.CyCore
{
  using System;
  using System.Collections.Generic;
  using System.Runtime.Serialization;

  using Torvolio.PrilaZo;
  using Torvolio.CyVisu.Public;

  /// <summary>
  /// A 3D view manager.
  /// </summary>
  [Serializable]
  public class ViewMan3D : ViewManGeo, ISerializable
  {
    /// <summary>
    /// A dictionary for the <see cref="ISceneNode"/> for each <see cref="BaseObject"/>.
    /// </summary>
    protected Torvolio.CyCore.Collections.BaseObjectISceneNodeDictionary baseObjISceneNodeDict =
      new Torvolio.CyCore.Collections.BaseObjectISceneNodeDictionary();

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="doc"></param>
    public ViewMan3D(Document doc)
      : base(doc)
    {
    }

    /// <summary>
    /// Copy-constructor.
    /// </summary>
    /// <param name="source"></param>
    public ViewMan3D(ViewMan3D source)
      : base(source)
    {
    }

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    protected ViewMan3D(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    #region IViewMan Members
    /// <summary>
    /// This method inserts the graphical representation of a specified 
    /// base object.
    /// </summary>
    /// <param name="baseObject">The base object.</param>
    public override void InsertRepresentation(BaseObject baseObject)
    {
      // Objects this manager filters out get no 3D representation and no drag points at all.
      if (this.IsObjectVisible(baseObject))
      {
        // The object builds its own scene node and is expected to hand it back through
        // InsertVisualizationObject.
        baseObject.Insert3DRep(this);
        // Drag points are refreshed only after the node exists, so a selected object shows its
        // handles on the new representation.
        this.RefreshDragPoints(baseObject);
      }
    } // method InsertRepresentation

    /// <summary>
    /// Method removing the ISceneNode visualization of a BaseObject from the ViewMap.
    /// This method is thought for the 3D-object handling.
    /// </summary>
    /// <param name="baseObject"></param>
    /// <param name="updateOnly"></param>
    public override void RemoveBaseObject(BaseObject baseObject, bool updateOnly)
    {
      // The indexer result is tested for null rather than the key being checked first, so an
      // object that has no scene node here is treated as having nothing to remove.
      ISceneNode visuObject = this.baseObjISceneNodeDict[baseObject];
      if (visuObject != null)
      {
        // The dictionary entry is dropped before the view maps are visited, so the object no
        // longer has a registered node while each map removes its copy.
        this.baseObjISceneNodeDict.Remove(baseObject);
        // Every attached map is cast to ViewMap3D, so this manager assumes it only ever holds 3D
        // view maps; any other map type makes the cast throw.
        Torvolio.CyCore.Collections.IIViewMapEnumerator vmListEnumerator = this.GetEnumerator();
        while (vmListEnumerator.MoveNext())
        {
          ((ViewMap3D)vmListEnumerator.Current).RemoveVisuObject(visuObject, updateOnly);
        }
      }
    }

    /// <summary>
    /// Disables the <see cref="IViewMan"/>.
    /// While this manager is diabled, it will not receive any updates.
    /// </summary>
    /// <returns>
    /// <c>True</c> if the <see cref="IViewMan"/> was enabled before, <c>false</c> otherwise.
    /// </returns>
    public override bool Disable(bool accumulateUpdates)
    {
      // The accumulateUpdates argument has no effect here; disabling only clears the flag.
      if (this.viewManagerEnabled)
      {
        this.viewManagerEnabled = false;
        // The return value tells the caller whether it must call Enable later to restore the
        // previous state.
        return true;
      }
      else
        return false;
    } // method Disable

    /// <summary>
    /// Enables the IViewMan.
    /// When an IViewMan is enabled, it will reeive all updates issued for the
    /// document.
    /// If an <see cref="IViewMan"/> is enabled during <c>Document.ExecuteViewUpdate</c>,
    /// the update cycle in progress will not be affected; the <see cref="IViewMan"/> will be put into its
    /// start configuration for the next update cycle.
    /// </summary>
    public override void Enable(bool immediateUpdate)
    {
      // Enabling an already enabled manager does nothing and triggers no update, even when
      // immediateUpdate is set.
      if (!this.viewManagerEnabled)
      {
        viewManagerEnabled = true;
        if (immediateUpdate)
        {
          // With a null argument, the whole view is invalidated, so updates missed while disabled
          // are redrawn.
          this.UpdateAllViews(ViewUpdateReason.InvalidateView, null);
        }
      }
    }

    #endregion

    #region IViewManGeo Members

    /// <summary>
    /// This method creates a <see cref="IViewMap"/>.
    /// The implementation of this method is up to the <see cref="IViewManagerFactory"/>.
    /// </summary>
    /// <param name="view">The view.</param>
    public override IViewMap CreateViewMap(IView view)
    {
      if (view == null)
        throw new BaseArgumentNullException(Resources.Strings.VIEW_NULL);
      return new ViewMap3D(view, this);
    } // method CreateViewMap

    /// <summary>
    /// This method selects the specified <see cref="BaseObject"/>.
    /// </summary>
    /// <param name="baseObject">The base object to select.</param>
    /// <seealso cref="Document.ExecuteSelectUndoably(Collections.IBaseObjectCollection)"/>
    public override void SelectObject(BaseObject baseObject)
    {
      // Only constructional elements have a scene node that can be selected; selecting any other
      // object is ignored.
      BConstructionalElement constrElement = baseObject as BConstructionalElement;
      if (constrElement != null)
      {
        ISceneNode visuObject = constrElement.GetVisualizationObject();
        if (visuObject != null) visuObject.Selected = true;
      }

    }

    /// <summary>
    /// This method deselects the specified <see cref="BaseObject"/>.
    /// </summary>
    /// <param name="baseObject">The base object to deselect.</param>
    /// <seealso cref="Document.DeselectObject(BaseObject)"/>
    public override void DeselectObject(BaseObject baseObject)
    {
      // Mirrors SelectObject: only constructional elements with a scene node are deselected.
      BConstructionalElement constrElement = baseObject as BConstructionalElement;
      if (constrElement != null)
      {
        ISceneNode visuObject = constrElement.GetVisualizationObject();
        if (visuObject != null) visuObject.Selected = false;
      }

    }

    #endregion

    #region IViewMan3D Members
    /// <summary>
    /// This method inserts an visualization object for the specified base object.
    /// </summary>
    /// <param name="baseObject"></param>
    /// <param name="visuObject"></param>
    public virtual void InsertVisualizationObject(BaseObject baseObject, ISceneNode visuObject)
    {
      if (baseObject == null)
        throw new ArgumentNullException(Resources.Strings.PARAM_BASEOBJ_NULL);
      if (visuObject == null)
        throw new ArgumentNullException("visuObject");
      // An object keeps the first node registered for it; a second insert for the same object does
      // not replace that entry.
      if (this.baseObjISceneNodeDict.IndexOfKey(baseObject) < 0)
      {
        this.baseObjISceneNodeDict.Add(baseObject, visuObject);
      }
      // The node is still added to every view map, even when the dictionary already held an entry
      // for this object.
      Torvolio.CyCore.Collections.IIViewMapEnumerator vmListEnumerator = this.GetEnumerator();
      while (vmListEnumerator.MoveNext())
      {
        ((ViewMap3D)vmListEnumerator.Current).AddVisuObject(visuObject);
      }
    }

    /// <summary>
    /// Returns the cursoring context object of the specified base object.
    /// </summary>
    /// <param name="baseObject">The base object.</param>
    /// <returns>The cursoring context object of the specified base object.</returns>
    public virtual ISceneNode GetCursoringObject(BaseObject baseObject)
    {
      if (baseObject == null)
        throw new BaseArgumentNullException(Resources.Strings.PARAM_BASEOBJ_NULL);
      // The scene node is cloned, so callers can move or restyle the cursoring copy without
      // touching the node shown in the views.
      ISceneNode visualObject = this.baseObjISceneNodeDict[baseObject];
      if (visualObject != null)
        return ((ICloneable)visualObject).Clone() as ISceneNode;
      else
        return null;
    }

    #endregion

    #region ISerializable Members

    /// <summary>
    /// Gets object data for serialization.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // serialize base class fields:
      base.GetObjectData(info, context);
    }

    /// <summary>
    /// Update after the end of the deserialization process.
    /// </summary>
    public override void OnDeserializationFinished()
    {
      // Deserialize base class fields:
      base.OnDeserializationFinished();
    }

    /// <summary>
    /// Callback for the deserialization.
    /// </summary>
    /// <param name="sender"></param>
    public override void OnDeserialization(object sender)
    {
      // deserialize base class fields:
      base.OnDeserialization(sender);
    }

    #endregion
    #region ICloneable Members

    /// <summary>
    /// Creates a copy of this <see cref="ViewMan3D"/>.
    /// </summary>
    /// <returns>A clone of this <see cref="ViewMan3D"/>.</returns>
    public override object Clone()
    {
      ViewMan3D ret = new ViewMan3D(this);
      // The copy constructor keeps the source's identifier, so the clone gets a new one to stay
      // distinct from the original.
      ret.viewManGuid = Guid.NewGuid();
      return ret;
    } // method Clone

    #endregion

  } // ViewMan3D
} // package
