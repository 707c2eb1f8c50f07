namespace Torvolio.CyCore
{
  using System;
  using System.Runtime.Serialization;

  using Torvolio.PrilaZo;
  using Torvolio.CyMath;
  using Torvolio.CyCore.Collections;
  using Torvolio.CyGUI.Drawing;


  /// <summary>
  /// This is the standard view manager for views on a geometry document created with Cygnoscope.
  /// </summary>
  [Serializable]
  public class ViewManPlan : ViewMan2D
  {
    private ViewMapCreationCallback viewMapCreator;
    private FrozenStateChangeCallback frozenStateChange;

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="doc"></param>
    /// <param name="viewTrans"></param>
    public ViewManPlan(Document doc, Matrix4 viewTrans)
      : base(doc, viewTrans)
    {
    }

    /// <summary>
    /// Copy-constructor.
    /// </summary>
    /// <param name="source"></param>
    public ViewManPlan(ViewManPlan source)
      : base(source)
    {
      // The callback is shared with the source, so a copy creates its view maps in the same way.
      this.viewMapCreator = source.viewMapCreator;
      this.frozenStateChange = source.frozenStateChange;
    }

    /// <summary>
    /// Serialization constructor.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    protected ViewManPlan(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    } // ViewManPlan

    #region IViewMan Members

    /// <summary>
    /// This property returns if the <see cref="Brivelin.CyCore.IViewMan"/> e.g. Representation of
    /// different <see cref="Brivelin.CyCore.BaseObject">BaseObjects</see> in a single <see cref="Brivelin.CyCore.IView"/>
    /// or a representation of a single <see cref="Brivelin.CyCore.BaseObject"/> in several <see cref="Brivelin.CyCore.IView">IViews</see>.
    /// This view manager is always view specific.
    /// </summary>
    public override bool PrefersViewSpecific
    {
      get
      {
        return true;
      } // PrefersViewSpecific
    } // IViewMan.PrefersViewSpecific
    #endregion

    #region IViewManGraph Members

    /// <summary>
    /// Callback used to create custom viewmaps
    /// </summary>
    /// <param name="view">View</param>
    /// <param name="viewMan">ViewManager</param>
    /// <returns>ViewMap for the given view and view manager</returns>
    public delegate IViewMap ViewMapCreationCallback(IView view, ViewMan viewMan);

    /// <summary>
    /// Specify a callback for creating viewpanel with custom
    /// view map which takes the view and viewman as arguments
    /// </summary>
    public virtual ViewManPlan.ViewMapCreationCallback ViewMapCreator
    {
      set
      {
        // Setting null is ignored, so a callback, once set, stays in place.
        if (value != null)
        {
          viewMapCreator = value;
        } // if
      } // ViewMapCreator
      get
      {
        return viewMapCreator;
      }
    }

    /// <summary>
    /// Callback told when the view manager is frozen (its view hidden) or unfrozen again.
    /// </summary>
    /// <param name="viewMan">The view manager.</param>
    /// <param name="toFrozen">True when it was frozen, false when unfrozen.</param>
    public delegate void FrozenStateChangeCallback(ViewMan viewMan, bool toFrozen);

    /// <summary>
    /// The callback told after <see cref="Freeze"/> and <see cref="UnFreeze"/> (e.g. a plan sheet
    /// freezes the view managers of the views placed on it); not saved, set again after loading.
    /// </summary>
    public virtual ViewManPlan.FrozenStateChangeCallback FrozenStateChange
    {
      get { return frozenStateChange; }
      set { frozenStateChange = value; }
    }

    public override void Freeze()
    {
      base.Freeze();
      if (frozenStateChange != null)
      {
        frozenStateChange(this, true);
      }
    }

    public override void UnFreeze()
    {
      base.UnFreeze();
      if (frozenStateChange != null)
      {
        frozenStateChange(this, false);
      }
    }
    #endregion
    #region ISerializable Members
    /// <summary>
    /// Gets object data for serialization.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public override void GetObjectData (SerializationInfo info, StreamingContext context)
    {
			// serialize base class fields:
			base.GetObjectData(info, context);
    } // GetObjectData
    
    /// <summary>
    /// Update after the end of the deserialization process.
    /// </summary>
    public override void OnDeserializationFinished()
    {
			// Deserialize base class fields:
			base.OnDeserializationFinished();
    } // OnDeserializationFinished

    /// <summary>
    /// Callback for the deserialization.
    /// </summary>
    /// <param name="sender"></param>
    public override void OnDeserialization(object sender)
    {
			// deserialize base class fields:
			base.OnDeserialization(sender);
    } // OnDeserialization

    #endregion
    #region ICloneable Members

    /// <summary>
    /// Creates a copy of this <see cref="ViewManPlan"/>.
    /// </summary>
    /// <returns>A clone of this <see cref="ViewManPlan"/>.</returns>
    public override object Clone()
    {
      ViewManPlan ret = new ViewManPlan(this);
      ret.viewManGuid = Guid.NewGuid();
      return ret;
    } // method Clone

    #endregion
    #region Public Overrides
    /// <summary>
    /// Removes the specified viewmap from the list of attachedviewmaps.
    /// In addition, this method removes all base objects that are within the viewmap.
    /// </summary>
    /// <param name="viewMap">The viewmap to remove.</param>
    public override void Remove(CyCore.IViewMap viewMap)
    {
      base.Remove(viewMap);
      return;
    }

    /// <summary>
    /// This method gets a list of foils that can be selected through this view manager.
    /// </summary>
    /// <returns>The list of selectable foils.</returns>
    public override BaseObjectCollList GetSelectableFoils()
    {
      // no selection in the flat view:
      return new BaseObjectCollList();
    } // method GetSelectableFoils

    /// <summary>
    /// This method inserts the graphical representation of a specified base object,
    /// unless it belongs to a view that is not shown by this view manager.
    /// </summary>
    /// <param name="baseObject">The base object.</param>
    public override void InsertRepresentation(BaseObject baseObject)
    {
      if (baseObject == null)
        return;
      BView bv = null;
      // A BView is tested against the attached maps itself; other objects are tested through their
      // foil.
      bv = baseObject as BView;
      if ( bv == null )
      {
        bv = baseObject.Foil as BView;
        // Only view-specific objects on a view foil are filtered; all other objects go on to the
        // base check.
        if (baseObject.IsViewSpecific && bv != null)
        {
          // This keeps one plan view's objects out of the other plan views.
          if (!this.ContainsViewFoil (bv))
            return;
        }
      }
      else if (!this.ContainsViewFoil (bv))
        return;
      base.InsertRepresentation (baseObject);
    }

    #endregion
    #region IViewManGraph Members

    /// <summary>
    /// This method creates a <see cref="IViewMap"/>.
    /// The implementation of this method is up to the <see cref="IViewManagerFactory"/>.
    /// </summary>
    /// <param name="view">The view.</param>
    public override IViewMap CreateViewMap(IView view)
    {
      if (view == null)
        throw new BaseArgumentNullException(Resources.Strings.VIEW_NULL);
      IViewMap retMap = null;
      // A custom creator is used if set; otherwise a plain ViewMap2D is created.
      if (viewMapCreator != null)
        retMap = viewMapCreator(view, this); // this(IView, ViewMan) is used as arguments
      else
        retMap = new ViewMap2D(view, this);
      return retMap;
    } // method CreateViewMap

    #endregion
    #region Public Methods
    /// <summary>
    /// This method will sets the visibility flags.
    /// </summary>
    public virtual void InitializeVisibilities()
    {
      // Grid and origin are excluded from plan views.
      this.viewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BGridRectangular));
      this.viewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BOrigin));
      // only view visible,  
      IIBaseObjectEnumerator ibe = document.DocumentGroup.BaseObjectList.GetEnumerator();
      while (ibe.MoveNext())
      {
        BFoil f = ibe.Current as BFoil;
        if (f != null)
        {
          if (f is BView2D)
          { // only the current BView2d is not Excluded.
            // Only the 2D view shown by the first map stays visible, so at least one map must be
            // attached before this is called.
            if (f != this[0].ViewFoil)
            {
              int toDo = this.viewVisibilities.ExcludedFoils.Add(f);
            }
          }
          else if (!(f is BFoilInternal))
          {
            // all other foils are Excluded (except BFoilInternals)
            int toDo = this.viewVisibilities.ExcludedFoils.Add(f);
          }
        }
      }
      // Visibility is adjusted once, after all exclusions are in place.
      AdjustVisibility();
    } // InitializeVisibilities
    #endregion

    #region Helper Methods
    /// <summary>
    /// This method checks whether one of the attached view maps shows the specified view.
    /// </summary>
    /// <param name="view">The view to look for.</param>
    /// <returns><c>True</c>, if a view map shows the view.</returns>
    private bool ContainsViewFoil(BView view)
    {
      if (view == null)
        return false;
      IIViewMapEnumerator vmListEnumerator = this.GetEnumerator();
      while (vmListEnumerator.MoveNext())
      {
        IViewMap viewMap = vmListEnumerator.Current;
        // Views are matched by reference, so an equal but different view object does not count as
        // shown.
        if (object.ReferenceEquals(view, viewMap.ViewFoil))
          return true;
      }
      return false;
    } // ContainsViewFoil
    #endregion
  } // class ViewManPlan
}
