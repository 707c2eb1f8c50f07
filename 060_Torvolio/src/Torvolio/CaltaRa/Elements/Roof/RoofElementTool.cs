using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Windows.Forms;

namespace Torvolio.CaltaRa.Elements.Roof
{
  public abstract class RoofElementTool : ToolNPoints
  {
    #region constructors and destructors

    protected RoofElementTool(Document document, BFoil foil,
      string name, Cursor cursor,
      ExclusiveMode exclusiveMode, int maxPoints) :
      base(document, foil, name, cursor, exclusiveMode, maxPoints)
    {
      // The tool is not limited to the working plane, because the insertion point comes from the
      // roof crease under the cursor.
      restrictToWorkingPlane = false;
      this.toolConstraint = new RoofElementToolConstraint(this);
      // The handlers are attached before the constraint is pushed, so no crease enter or leave
      // event can be raised without them.
      this.toolConstraint.EnteringRoofCrease +=
        new RoofElementToolConstraint.EnteringRoofCreaseHandler(OnEnteringRoofCrease);
      this.toolConstraint.LeavingRoofCrease +=
        new RoofElementToolConstraint.LeavingRoofCreaseHandler(OnLeavingRoofCrease);
      ToolConstraintStack.Push(toolConstraint);
      // No cursor element exists until a subclass creates one. Until then Properties returns null.
      cursoringObject = null;
    }
    #endregion

    #region properties

    /// <summary>
    /// Gets the construction element that is controlling the
    /// dimensions of the tool display while the tool is active.
    /// </summary>
    public BConstructionalElement CursoringObject
    {
      get { return cursoringObject; }
    }

    /// <summary>
    /// Gets the roof crease, if any, in the geometric data under
    /// the mouse cursor.
    /// </summary>
    public RoofCrease InsertionRoofCrease
    {
      get { return toolConstraint.InsertionRoofCrease; }
    }

    /// <summary>
    /// Gets the surface of the roof crease, if any, in the geometric data under
    /// the mouse cursor.
    /// </summary>
    public Poly3 InsertionRoofCreaseSurface
    {
      get { return toolConstraint.InsertionRoofCreaseSurface; }
    }

    /// <summary>
    /// Gets the position of the mouse cursor during a
    /// cursor movement, or null if not applicable.
    /// </summary>
    public virtual Vector3 FixedTargetPoint
    {
      get { return null; }
    }

    /// <summary>
    /// Gets a value indicating whether he mouse cursor is currently at
    /// a non-null position, i.e., within the displayed frame.
    /// </summary>
    protected virtual bool ValidPosition
    {
      get { return toolConstraint.ValidPosition; }
    }

    /// <summary>
    /// Gets the properties collection of
    /// the construction element that is
    /// controlling the dimensions of the
    /// tool display while the tool is active.
    /// </summary>
    public override BasePropertiesCollList Properties
    {
      get
      {
        // When there is no cursor element, null is returned instead of an empty collection.
        if (cursoringObject != null) {
          return cursoringObject.Properties;
        }
        return null;
      }
    }

    #endregion

    #region methods

    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      base.ModifyCursorOnReplace(viewMap);
      // Only the view map the tool is currently working in has its cursor rebuilt.
      if (viewMap != currentViewMap) {
        return;
      }
      UpdateCursor(viewMap);
    }

    public override void ToggleInputMode()
    {
      base.ToggleInputMode();
      // The cursor update is bracketed by Start and End so all views are refreshed once, after the
      // change.
      UpdateAllViews(ViewUpdateReason.Start);
      UpdateCursor(Application.ActiveViewMap as IViewMapGeo);
      UpdateAllViews(ViewUpdateReason.End);
    }

    public override Vector3 ToggleOffset
    {
      get
      {
        var offset = new Vector3(base.ToggleOffset);
        // cursoringObject must be non-null here. It converts the base offset in place on a copy,
        // so the base value is not changed.
        cursoringObject.TransformToggleOffset(offset);
        return offset;
      }
    }

    public override void OnDeactivate(Result result)
    {
      // After the base deactivation, the roof transparency is cleared and the cursor element is
      // released.
      base.OnDeactivate(result);

      if (InsertionRoofCrease != null) {
        var roof = InsertionRoofCrease.ParentRoof;
        if (roof != null) {
          // Passing null clears any transparency set on the roof under the cursor.
          roof.SetTransparent(null);
        }
      }

      if (cursoringObject != null) {
        cursoringObject.Dispose();
        // Set to null after disposing so Properties and later calls do not touch a disposed
        // element.
        cursoringObject = null;
      }
    }

    public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
    {
      // Only OK applies the edits. The cursor display and toggle offsets are rebuilt after the
      // data is applied, so they reflect the new values.
      if (e.DialogResult == System.Windows.Forms.DialogResult.OK) {
        cursoringObject.ApplyDataToObject(Properties, null);
        UpdateCursor3D();
        UpdateToggleOffsets();
      }
    }

    public virtual double GetElementWidth()
    {
      var roofElement = cursoringObject as IRoofElement;
      if (roofElement != null) {
        return roofElement.Width;
      }
      // Used when the cursor element is missing or is not an IRoofElement.
      return 1.0;
    }

    /// <summary>
    /// Executed when mouse enters a roof crease.
    /// </summary>
    protected virtual void OnEnteringRoofCrease()
    {
    }

    /// <summary>
    /// Executed when mouse leaves a roof crease.
    /// </summary>
    protected virtual void OnLeavingRoofCrease(RoofCrease lastInsertionRoofCrease)
    {
    }

    /// <summary>
    /// Updates the 2D cursor of the tool.
    /// </summary>
    /// <param name="viewMap">The viewing map for which the cursor is updated.</param>
    protected virtual void UpdateCursor(IViewMapGeo viewMap)
    {
    }

    /// <summary>
    /// Updates the 3D cursor of the tool.
    /// </summary>
    protected virtual void UpdateCursor3D()
    {
    }

    protected internal virtual void UpdateToggleOffsets()
    {
      ResetToggleOffsets();
      // All XY modification flags are excluded, so these toggle offsets never move the element
      // within the XY plane. cursoringObject must be non-null.
      cursoringObject.AddToggleOffsets(toggleOffsets,
        Modifications.All ^ Modifications.XY);
    }

    #endregion

    #region private members

    protected RoofElementToolConstraint toolConstraint;
    protected BConstructionalElement cursoringObject;
    protected internal bool suppressCursorUpdates;

    #endregion
  }
}
