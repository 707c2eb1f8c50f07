namespace Torvolio.CyCore
{
  using System;
  using System.Collections.Generic;
  using System.Runtime.Serialization;

  /// <summary>
  /// This class represents the link to the graphical representation for geometry documents 
  /// (including 3D models) as well as drawings.
  /// </summary>
  [Serializable]
  public abstract class ViewManGeo : ViewMan, ISerializable
  {
    /// <summary>
    /// Flag indicates whether the ViewManager is enabled.
    /// This flag is used for blocking updates.
    /// </summary>
    protected bool viewManagerEnabled = true;

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="doc">Document-object.</param>
    public ViewManGeo(Document doc)
      : base(doc)
    {
    }

    /// <summary>
    ///  Copy-Constructor.
    /// </summary>
    /// <param name="source">The view manager that should be copied.</param>
    public ViewManGeo(ViewManGeo source)
      : base(source)
    {
    }

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    protected ViewManGeo(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    /// <summary>
    /// Returns <c>True</c> if the viewmanager is enabled,
    /// <c>False</c> otherwise.
    /// </summary>
    public bool ViewManagerEnabled
    {
      get { return this.viewManagerEnabled; }
    }


    /// <summary>
    /// This method causes also the insertion of base objects that are invisible.
    /// </summary>
    public virtual void ReInsertAllObjects()
    {
      // This remembers whether the manager was enabled, so a manager the caller had already
      // disabled stays disabled afterwards.
      bool wasEnabled = false;
      if (viewManagerEnabled)
      {
        // Updates are blocked while every object is removed and inserted again, which avoids
        // redrawing after each single change.
        bool ret = Disable(false);
        wasEnabled = true;
      } // if

      // Everything is removed first, so objects already present are not inserted twice.
      this.RemoveAllObjects(false);
      this.InsertAllObjects();

      if (wasEnabled)
      {
        // Re-enabling with an immediate update redraws every view once, after the rebuild has
        // finished.
        Enable(true);
      } // if
    } // method ReInsertAllObjects

    /// <summary>
    /// Set while the view manager is frozen (its view is hidden).
    /// </summary>
    [NonSerialized]
    private bool frozen;

    /// <summary>
    /// Stops the updates of the views while the view is hidden; the changes meanwhile are
    /// collected.
    /// </summary>
    public virtual void Freeze()
    {
      if (!this.frozen && this.Disable(true))
      {
        this.frozen = true;
      }
    }

    /// <summary>
    /// Lets a frozen view manager update its views again, with the changes collected meanwhile.
    /// </summary>
    public virtual void UnFreeze()
    {
      if (this.frozen)
      {
        this.frozen = false;
        this.Enable(true);
      }
    }

    #region IViewManGeo Members

    /// <summary>
    /// Method removes the representations of the specified base object.
    /// The base implementation does nothing.
    /// </summary>
    /// <param name="baseObject"></param>
    /// <param name="tl">The list of types to remove.</param>
    public virtual void RemoveRepresentation(BaseObject baseObject, List<Type> tl)
    {
    } // method RemoveRepresentation


    #endregion
    #region Helper Methods

    /// <summary>
    /// This method refreshes the drag point for a specified base object.
    /// </summary>
    /// <param name="baseObject">The base object.</param>
    protected void RefreshDragPoints(BaseObject baseObject)
    {
      if (baseObject == null)
        return;

      // Drag points exist only for selected objects, so unselected objects are skipped.
      if (baseObject.IsSelected)
      {
        Torvolio.CyCore.Collections.IIViewMapEnumerator vmListEnumerator =
          this.GetEnumerator();
        while (vmListEnumerator.MoveNext())
        {
          // Maps that are not ViewMapGeo cannot show drag points and are skipped.
          ViewMapGeo viewMap = vmListEnumerator.Current as ViewMapGeo;
          if (viewMap != null)
          {
            // Old handles are always hidden first, so a refresh never leaves stale points at a
            // previous position.
            viewMap.HideDragPoints(baseObject);
            // When the document turns off dragging for selected objects, the handles stay hidden
            // after the refresh.
            if (document.SelectedObjectsWithDragging)
            {
              viewMap.ShowDragPoints(baseObject);
            }
          }
        }
      }
    } // method RefreshDragPoints

    #endregion

    /// <summary>
    /// A helper method used for initializing the drag points of objects 
    /// that are selected when Cygnoscope is started.
    /// </summary>
    protected void RefreshDragPoints()
    {
      // Entries that are not BaseObject become null through the cast and are ignored by the
      // overload.
      foreach (IBaseObject baseObject in this.document.SelectedObjects)
      {
        this.RefreshDragPoints(baseObject as BaseObject);
      }
    }
  } // class ViewManGeo
} // namespace
