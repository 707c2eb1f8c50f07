/*
 * An abstract plan element that spans two world corners inside a plan view, keeping its corners,
 * name and frame flag in a PlanChildProperties entry of its property set. It also holds the plan's
 * view map and its own child view map. Serialization writes the GUIDs of the plan view manager,
 * the child view manager, the active foil, the view foil and the view, and the deserialization
 * constructor reads them back. OnDeserializationFinished then finds the plan view map from its
 * GUID. Undo re-insertion puts the child's view manager and view foil back into the document,
 * while removal takes them out and clears the plan's active child if it is this one.
 */
using System;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using JetBrains.Annotations;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition.Plan;
using System.Runtime.Serialization;

namespace Torvolio.PlugIns.PlanComposition.PlanChild;

[Serializable]
public abstract class BPlanChild : BaseObject
{
    protected ViewMapPlan viewMapPlan;

    protected V2DPlanChild v2dPlanChild;

    protected ViewMapGeo viewMapChild;

    /// <summary>
    /// These GUIDs are set only by the deserialization constructor; viewManPlanChildGuid backs
    /// ChildViewMan and viewManPlanGuid is used by OnDeserializationFinished.
    /// </summary>
    protected Guid viewManPlanGuid;

    protected Guid viewManPlanChildGuid;

    protected Guid activeFoilGuid;

    protected Guid viewFoilGuid;

    protected Guid viewGuid;

    /// <summary>
    /// The name of the view the child was made from (empty without one).
    /// </summary>
    protected string refViewName;

    internal virtual ViewMapPlan PlanViewMap => viewMapPlan;

    internal virtual V2DPlanChild V2DChild => v2dPlanChild;

    /// <summary>
    /// Each read builds a new Vector3 from the stored corner.
    /// </summary>
    internal virtual Vector3 Corner1 => new Vector3(PlanChildProps.P1);

    internal virtual Vector3 Corner2 => new Vector3(PlanChildProps.P2);

    internal virtual BViewPlanChild ViewPlanChild
    {
        get
        {
            // Yields null when the child view map or its foil is missing, or when the foil is not
            // a BViewPlanChild.
            if (ViewMapChild != null && ViewMapChild.ViewFoil != null)
            {
                return ViewMapChild.ViewFoil as BViewPlanChild;
            }
            return null;
        }
    }

    internal string PlanChildName
    {
        get
        {
            // string.Copy throws on null, so this getter needs a stored name; the setter ignores
            // null, which leaves the previous name in place.
            return string.Copy(PlanChildProps.PlanChildName);
        }
        set
        {
            if (value != null)
            {
                PlanChildProps.PlanChildName = string.Copy(value);
            }
        }
    }

    public bool DrawFrame
    {
        get
        {
            return PlanChildProps.ShowFrame;
        }
        set
        {
            PlanChildProps.ShowFrame = value;
        }
    }

    internal ViewMan ChildViewMan => base.objectDocument.ViewManContainer.GetByKey(viewManPlanChildGuid);

    /// <summary>
    /// The cast yields null if no PlanChildProperties entry exists, so members reading corners,
    /// name or frame flag throw until the constructor has added one.
    /// </summary>
    protected PlanChildProperties PlanChildProps => objectProps.GetTypedObject(typeof(PlanChildProperties)) as PlanChildProperties;

    public virtual System.Drawing.Rectangle ChildRect
    {
        get
        {
            // Without a plan view map, for example before OnDeserializationFinished has run, the
            // rectangle is empty.
            if (viewMapPlan == null)
            {
                return default(System.Drawing.Rectangle);
            }
            System.Drawing.Point a = viewMapPlan.WCtoDC(Corner1);
            System.Drawing.Point b = viewMapPlan.WCtoDC(Corner2);
            // This takes the smaller coordinates as the origin and the absolute differences as the
            // size, so either corner order works: device points (100,40) and (20,90) give location
            // (20,40) and size 80 by 50.
            System.Drawing.Point location = new System.Drawing.Point(Util.Min(a.X, b.X), Util.Min(a.Y, b.Y));
            Size size = new Size(Math.Abs(b.X - a.X), Math.Abs(b.Y - a.Y));
            return new System.Drawing.Rectangle(location, size);
        }
    }

    public virtual ViewMapGeo ViewMapChild => viewMapChild;

    internal abstract void UpdateContent(Vector3 p1, Vector3 p2, bool update);

    [PublicAPI]
    public BPlanChild(Document doc, Vector3 p1, Vector3 p2, ViewMapPlan viewMapPlan)
        : base(doc)
    {
        if (doc == null)
        {
            throw new BaseArgumentNullException("doc");
        }
        if (p1 == null)
        {
            throw new BaseArgumentNullException("p1");
        }
        if (p2 == null)
        {
            throw new BaseArgumentNullException("p2");
        }
        if (viewMapPlan == null)
        {
            throw new BaseArgumentNullException("viewMapPlan");
        }
        // The entry must be added before P1 and P2 are set, because PlanChildProps looks it up in
        // objectProps.
        objectProps.Add(new PlanChildProperties());
        PlanChildProps.P1 = p1;
        PlanChildProps.P2 = p2;
        this.viewMapPlan = viewMapPlan;
        drawingPriority = 9;
    }

    [PublicAPI]
    public BPlanChild(BPlanChild source)
        : base(source)
    {
        // The corners are rebuilt as new vectors, while both view map references are shared with
        // the source.
        PlanChildProps.P1 = new Vector3(source.Corner1);
        PlanChildProps.P2 = new Vector3(source.Corner2);
        viewMapPlan = source.viewMapPlan;
        viewMapChild = source.viewMapChild;
    }

    protected BPlanChild(SerializationInfo e, StreamingContext p)
        : base(e, p)
    {
        // Keys must match those written in GetObjectData; the child manager's GUID is stored under
        // "ViewManChildGuid".
        viewManPlanGuid = (Guid)e.GetValue("ViewManPlanGuid", typeof(Guid));
        viewManPlanChildGuid = (Guid)e.GetValue("ViewManChildGuid", typeof(Guid));
        activeFoilGuid = (Guid)e.GetValue("ActiveFoilGuid", typeof(Guid));
        viewFoilGuid = (Guid)e.GetValue("ViewFoilGuid", typeof(Guid));
        viewGuid = (Guid)e.GetValue("ViewGuid", typeof(Guid));
    }

    [PublicAPI]
    public override void Move(Vector3 translation, bool createUndoEntry)
    {
        base.Move(translation, createUndoEntry);
        // The corners are moved along with the base object, so ChildRect follows the move.
        PlanChildProps.P1.Translate(translation);
        PlanChildProps.P2.Translate(translation);
    }

    [PublicAPI]
    public override void RemoveRepresentation(ViewMan viewMan, bool updateOnly)
    {
        // The plan's active-child link is cleared before the base removal so it does not keep
        // pointing at this child.
        if (viewMapPlan != null && viewMapPlan.ActivePlanChild == this)
        {
            viewMapPlan.ActivePlanChild = null;
        }
        base.RemoveRepresentation(viewMan, updateOnly);
    }

    [PublicAPI]
    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
        switch (eventArgs.Description)
        {
            case BaseObjectEventDescription.ObjectUndoInserted:
                // Undo re-insertion needs a child view map with a view manager and throws
                // otherwise. The manager and the view foil are each added only if the document
                // lacks them, which avoids duplicates.
                if (viewMapChild != null && viewMapChild.ViewMan != null)
                {
                    if (Document != null && Document.ViewManContainer != null && !Document.ViewManContainer.Contains(viewMapChild.ViewMan))
                    {
                        Document.AddViewMan(viewMapChild.ViewMan);
                    }
                }
                else
                {
                    throw new BaseInvalidOperationException("Plan-Child corrupt context encountered in BPlanChild2D.UpdateModified(...);ObjectUndoInserted");
                }
                if (ViewPlanChild != null && Document != null && !Document.DocumentGroup.BaseObjectList.Contains(ViewPlanChild))
                {
                    Document.AddFoil(ViewPlanChild, true);
                }
                break;
            case BaseObjectEventDescription.ObjectUndoRemoved:
            // Plain removal and undo removal both detach through Remove.
            case BaseObjectEventDescription.Removed:
                Remove();
                break;
        }
    }

    /// <summary>
    /// Undo and Redo that put the child back tell it so as an event of its document.
    /// </summary>
    protected override void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs)
    {
        base.OnDocumentBaseObjectModified(sender, eventArgs);
        // Only events about this object that report undo re-insertion are passed to
        // UpdateModified.
        if (eventArgs.Sender == this && eventArgs.Description == BaseObjectEventDescription.ObjectUndoInserted)
        {
            UpdateModified(eventArgs);
        }
    }

    [PublicAPI]
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
        base.GetObjectData(info, context);
        // viewMapPlan, viewMapChild and the latter's ViewMan, ActiveFoil, ViewFoil and View must
        // all be set, since each is dereferenced here.
        info.AddValue("ViewManPlanGuid", viewMapPlan.ViewMan.ViewManGuid, typeof(Guid));
        info.AddValue("ViewManChildGuid", viewMapChild.ViewMan.ViewManGuid, typeof(Guid));
        info.AddValue("ActiveFoilGuid", viewMapChild.ActiveFoil.ObjectGuid, typeof(Guid));
        info.AddValue("ViewFoilGuid", viewMapChild.ViewFoil.ObjectGuid, typeof(Guid));
        info.AddValue("ViewGuid", viewMapChild.View.ViewGuid, typeof(Guid));
    }

    [PublicAPI]
    public override void OnDeserializationFinished()
    {
        base.OnDeserializationFinished();
        ViewManPlan viewMan = Document.ViewManContainer.GetByKey(viewManPlanGuid) as ViewManPlan;
        if (viewMan == null)
        {
            throw new BaseNullReferenceException("ViewManPlan not found during deserialization");
        }
        // The first map of the plan view manager is taken as the plan view map; a missing manager
        // or a map of another type throws.
        viewMapPlan = viewMan[0] as ViewMapPlan;
        if (viewMapPlan == null)
        {
            throw new BaseNullReferenceException("ViewMapPlan not found during deserialization");
        }
    }

    [PublicAPI]
    public virtual void Remove()
    {
        // The active child is cleared first; the child view manager and view foil are then removed
        // only when a child view map exists.
        if (PlanViewMap != null && PlanViewMap.ActivePlanChild == this)
        {
            PlanViewMap.ActivePlanChild = null;
        }
        if (viewMapChild != null)
        {
            ViewMan viewMan = viewMapChild.ViewMan;
            if (viewMan != null && Document != null)
            {
                Document.RemoveViewMan(viewMan);
            }
            if (ViewPlanChild != null && Document != null)
            {
                // The view foil is removed with undo disabled.
                Document.Remove(ViewPlanChild, Document.UndoMode.Disabled);
            }
        }
    }
}
