/*
 * Base for elements that are joined to one another by wires. Each element keeps a list of the
 * elements it is linked to and a list of the BaseWire objects it owns. Linking an element creates
 * or rebuilds one wire from this element to it, and unlinking removes that wire from the document
 * without undo. Moving, rotating or transforming the element rebuilds its wires, and so do
 * notifications from linked elements. Both lists are saved as guids and resolved after loading in
 * OnReconstructReferences. The wires are then rebuilt once the foil reports that every reference
 * has been restored.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Security.Permissions;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

namespace Torvolio.CaltaRa.Elements.Wiring
{
	/// <summary>
	/// Summary description for WiredElement.
	/// </summary>
	[Serializable]
	[ClassVersion(10)]
	public abstract class WiredElement : AECElement, IWiredElement
	{
		#region constructors/destructors

		/// <summary>
		/// The version set here matches the ClassVersion attribute; GetObjectData sets it again
		/// before saving.
		/// </summary>
		protected WiredElement(Document document) : base(document)
		{
            // ReSharper disable once PossiblyMistakenUseOfParamsMethod
			ObjectVersion = 10;
			m_wires = new List<BaseWire>();
		}

		/// <summary>
		/// Copy ctor.
		/// </summary>
		/// <param name="source">The BaseObject object to copy from.</param>
		protected WiredElement(WiredElement source) : base(source)
		{
			// Only the capacity is taken from the source. The linked-element list also starts
			// empty through its field initializer, so a copy is linked to nothing.
			m_wires = new List<BaseWire>(source.m_wires.Count);
			// The copy starts without wires of its own; they are created when it is linked.
		}

		/// <summary>
		/// The undo copy keeps the source's wires, so the element restored by undo owns them again.
		/// </summary>
		public override object CloneUndo()
		{
			WiredElement clone = (WiredElement)base.CloneUndo();
			clone.m_wires.AddRange(m_wires);
			return clone;
		}

		/// <summary>
		/// Ctor, which will be called by .NET for deserializing an object. Is only needed if class implements <see cref="ISerializable"/>.
		/// </summary>
		protected WiredElement(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			m_wires = new List<BaseWire>();
			// Only guids are read here; the objects are looked up in OnReconstructReferences, once
			// every object of the document exists.
			m_wireList = (GuidCollList)info.GetValue("Wires", typeof(GuidCollList));
			m_wiredElementList = (GuidCollList)info.GetValue("WiredElements", typeof(GuidCollList));
		}


		#endregion

		#region properties

		public List<BaseWire> Wires
		{
			get{ return m_wires; }
		}

		public List<WiredElement> WiredElements
		{
			get { return m_wiredElements; }
		}

		#endregion

		#region IWiredElement implementation

		/// <summary>
		/// Adds a <see cref="WiredElement"/> object.
		/// </summary>
		/// <param name="wiredElement"></param>
		/// <param name="addReference"></param>
		public virtual int AddWiredElement(IWiredElement wiredElement, bool addReference)
		{
			if (wiredElement == null) throw new BaseArgumentNullException("wiredElement");
			WiredElement element = wiredElement as WiredElement;
			// ReSharper disable once AssignNullToNotNullAttribute
			if (element == null) throw new BaseArgumentException("Parameter 'wiredElement' is not of type 'WiredElement'.");
			// An element that is already linked returns -1 and leaves its wire untouched;
			// otherwise the result is its index in the linked list.
			if (m_wiredElements.IndexOf(element) >= 0) return -1;
			m_wiredElements.Add(element);
			int index = m_wiredElements.Count - 1;

			// GetWireIndex decides whether an existing wire to this element is rebuilt or a new
			// one is created.
			UpdateWireToElement(element);

		    // The reference is added only when requested and not yet present, so repeated calls
		    // never duplicate it; notification handling and ExChangeReference in this class pass
		    // false.
		    if (!addReference || HasReferenceTo(wiredElement as BaseObject)) return index;
		    AddReferenceTo(wiredElement as BaseObject);
		    return index;
		}

		public virtual void RemoveWiredElement(IWiredElement wiredElement, bool removeReference)
		{
			if (wiredElement == null) throw new BaseArgumentNullException("wiredElement");
			WiredElement element = wiredElement as WiredElement;
			// ReSharper disable once AssignNullToNotNullAttribute
			if (element == null) throw new BaseArgumentException("Parameter 'wiredElement' is not of type 'WiredElement'.");
			// The wire is deleted before membership is checked, so a wire to an element that is no
			// longer in the list is still removed.
			DeleteWire(element);
			if (m_wiredElements.IndexOf(element) < 0) return;
			m_wiredElements.Remove(element);

			if (removeReference && HasReferenceTo(wiredElement as BaseObject))
				RemoveReferenceTo((BaseObject) wiredElement, true);
		}

		public virtual void RemoveWiredElements()
		{
			// Null deletes every wire this element owns, not only those leading to elements in the
			// list.
			DeleteWire(null);
			foreach (WiredElement element in m_wiredElements)
			{
				if (HasReferenceTo(element))
					RemoveReferenceTo(element, true);
			}
			m_wiredElements.Clear();
		}

		public virtual Vector3 GetWirePos(Vector3 targetPos)
		{
			// The default anchor is the translation part of the element's transformation, tagged
			// as center. The target position is ignored here, so overrides can use it to pick a
			// side.
			Vector3 position = transformation.ExtractTranslate();
			position.Tag = WirePosType.Center;
			return position;
		}

		#endregion

		#region more functionality
		public virtual void UpdateWiring(IWiredElement wiredElement)
		{
			// View managers are suspended while the wires are rebuilt, and re-enabled in finally
			// only when the disable call returned true, so the state is restored even if a rebuild
			// throws.
			bool disabledViewMans = objectDocument.DisableAllViewMans(ViewManUpdateFlags);
			try
			{
				if (wiredElement == null)
				{
					// Null means rebuild the wire to every linked element, skipping null entries.
					foreach (WiredElement element in m_wiredElements)
					{
						if (element == null) continue;
						UpdateWireToElement(element);
					}
					return;
				}
				UpdateWireToElement(wiredElement);
			}
			finally
			{
				if (disabledViewMans) objectDocument.EnableAllViewMans(true);
			}
		}

		public void UpdateWireReference(Guid wireGuid)
		{
			// Finds the first owned wire with this guid and swaps it for the object the document
			// now holds under that guid.
			foreach (BaseWire wire in m_wires)
			{
				if (wire.ObjectGuid.Equals(wireGuid))
				{
					UpdateWireReference(wire, objectDocument.FindBaseObjectByGuid(wireGuid) as BaseWire);
					break;
				}
			}
		}

		public void UpdateWireReference(BaseWire oldWireRef, BaseWire newWireRef)
		{
			if (oldWireRef == null || newWireRef == null) return;
			int oldIndex = m_wires.IndexOf(oldWireRef);
			int newIndex = m_wires.IndexOf(newWireRef);
			// Nothing changes when the old wire is not owned or when both references sit at the
			// same index. For example, old at index 2 and new not in the list (-1) replaces slot
			// 2.
			if (oldIndex < 0 || oldIndex == newIndex) return;
			m_wires[oldIndex] = newWireRef;
		}
		#endregion

		#region overrides of BaseObject class

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			// The element has moved, so every wire is rebuilt to bring its start point to the new
			// position; Rotate and Transform do the same.
			UpdateWiring(null);
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			UpdateWiring(null);
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);
			UpdateWiring(null);
		}

		/// <summary>
		/// Hook which is called by the Document if the object was modified.
		/// </summary>
		/// <param name="eventArgs"></param>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			base.UpdateModified(eventArgs);
			// Without linked elements there is nothing to update. Exceptions below are logged and
			// swallowed, so a wiring failure does not abort the modification.
			if (m_wiredElements == null || m_wiredElements.Count == 0) return;
			try
			{
				if (eventArgs.Description == BaseObjectEventDescription.RemovedChild ||
					eventArgs.Description == BaseObjectEventDescription.Erased)
					DeleteWire(null);
				if (eventArgs.Description == BaseObjectEventDescription.AddedChild)
					UpdateWiring(null);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Called when the object gets a notification from an object to which it refers.
		/// </summary>
		/// <param name="eventArgs"></param>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			WiredElement wiredElement = eventArgs.Sender as WiredElement;
			if (wiredElement == null) return;
			if (m_wiredElements == null) return;
			// Only senders that are linked or referenced are handled. Each branch takes this
			// element out of the view managers, updates it and puts it back. A transform rebuilds
			// the wire to the sender, AddedChild links the sender, and RemovedChild or Erased
			// unlinks it; these calls leave references untouched.
			if (m_wiredElements.Contains(wiredElement) || HasReferenceTo(wiredElement))
			{
				bool disabledViewMans = false;
				try
				{
					if (eventArgs.Description == BaseObjectEventDescription.Scaled ||
						eventArgs.Description == BaseObjectEventDescription.Transformed ||
						eventArgs.Description == BaseObjectEventDescription.TransformedWire ||
						eventArgs.Description == BaseObjectEventDescription.TransformedChildren)
					{
						disabledViewMans = Document.DisableAllViewMans(ViewManUpdateFlags);
						objectDocument.ViewManRemove(this, false);
						UpdateWiring(wiredElement);
						objectDocument.ViewManInsert(this, false);
					}
					if (eventArgs.Description == BaseObjectEventDescription.AddedChild)
					{
						disabledViewMans = Document.DisableAllViewMans(ViewManUpdateFlags);
						objectDocument.ViewManRemove(this, false);
						AddWiredElement(wiredElement, false);
						objectDocument.ViewManInsert(this, false);
					}
					if (eventArgs.Description == BaseObjectEventDescription.RemovedChild ||
						eventArgs.Description == BaseObjectEventDescription.Erased)
					{
						disabledViewMans = Document.DisableAllViewMans(ViewManUpdateFlags);
						objectDocument.ViewManRemove(this, false);
						RemoveWiredElement(wiredElement, false);
						objectDocument.ViewManInsert(this, false);
					}
					if (eventArgs.Description == BaseObjectEventDescription.ExchangedReference)
					{
						disabledViewMans = Document.DisableAllViewMans(ViewManUpdateFlags);
						objectDocument.ViewManRemove(this, false);
						// For an exchange the event data carries the replacement element; if it is
						// not a WiredElement, nothing is exchanged.
						WiredElement wireElement = eventArgs.Data as WiredElement;
						// ReSharper disable once JoinNullCheckWithUsage
						if (wireElement != null)
							ExChangeReference(wiredElement, wireElement);
						objectDocument.ViewManInsert(this, false);
					}
				}
				finally
				{
					if (disabledViewMans)
						objectDocument.EnableAllViewMans(true);
				}
			}
		}

		/// <summary>
		/// Exchange a existing reference against another one.
		/// </summary>
		/// <param name="removingObject">Reference to a old object.</param>
		/// <param name="insertingObject">Reference of a new object.</param>
		public override void ExChangeReference(BaseObject removingObject, BaseObject insertingObject)
		{
			if (removingObject == null) throw new BaseArgumentNullException("removingObject");
			if (insertingObject == null) throw new BaseArgumentNullException("insertingObject");
			WiredElement removingElement = removingObject as WiredElement;
			WiredElement insertingElement = insertingObject as WiredElement;
			// Non-wired objects are handled by the base. For wired ones the old element is
			// unlinked, which deletes its wire, and the new one is linked, which creates a wire.
			// Both calls pass false, so references are not touched here.
			if (removingElement == null || insertingElement == null)
			{
				base.ExChangeReference(removingObject, insertingObject);
				return;
			}
			RemoveWiredElement(removingElement, false);
			AddWiredElement(insertingElement, false);
		}

		/// <summary>
		/// Hook which is called from ObjectFoil that all objects have been reconstructed. For e.g. all references are set.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			// Guids whose objects are missing or not of the expected type are skipped without
			// notice.
			foreach (Guid guid in m_wireList)
			{
				BaseWire wire = objectDocument.FindBaseObjectByGuid(guid) as BaseWire;
				if (wire != null)
				{
					m_wires.Add(wire);
				}
			}
			foreach (Guid guid in m_wiredElementList)
			{
				WiredElement wireElement = objectDocument.FindBaseObjectByGuid(guid) as WiredElement;
				if (wireElement != null)
				{
					m_wiredElements.Add(wireElement);
				}
			}

			// Wires cannot be rebuilt yet because linked elements may still lack their references.
			// The handler runs once the foil has finished and then unsubscribes itself.
			objectFoil.ReconstructedReferences += OnObjectFoilReconstructRefsDone;
		}

		/// <summary>
		/// Hook which is called to reconstruct the solid geometry of the object.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
		}

		#endregion
		#region overrides of IBaseObject class

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
            // ReSharper disable once PossiblyMistakenUseOfParamsMethod
			ObjectVersion = 10;
			base.GetObjectData(info, context);

			//IWiredElement
			if (m_wireList == null)
				m_wireList = new GuidCollList();
			else
				m_wireList.Clear();
			foreach (BaseWire wire in m_wires)
			{
				m_wireList.Add(wire.ObjectGuid);
			}
			info.AddValue("Wires", m_wireList);
			if (m_wiredElementList == null)
				m_wiredElementList = new GuidCollList();
			else
				m_wiredElementList.Clear();
			foreach (WiredElement el in m_wiredElements)
			{
				m_wiredElementList.Add(el.ObjectGuid);
			}
			info.AddValue("WiredElements", m_wiredElementList);
		}

		#endregion

		#region internals

		private void UpdateWireToElement(IWiredElement wiredElement)
		{
			// An existing wire is rebuilt while it is out of the view managers. Otherwise a new
			// wire gets the registered BaseWire defaults, or a fresh WireProperties when none are
			// registered, and is inserted into this element's foil without undo.
			int wireIndex = GetWireIndex(wiredElement);
			if (wireIndex >= 0)
			{
				BaseWire wire = m_wires[wireIndex];
				if (wire == null) return;
				objectDocument.ViewManRemove(wire, false);
				RebuildWire(wire, wiredElement);
				objectDocument.ViewManInsert(wire, false);
			}
			else
			{
				bool defaultPropertiesAreAttached = true;
				WireProperties props = Application.BaseProps.FindBaseProperties(typeof(BaseWire), 0) as WireProperties;
				if (props == null)
				{
					props = new WireProperties();
					defaultPropertiesAreAttached = false;
				}
				BaseWire wire = new BaseWire(objectDocument, false, new Poly3(3, false), props, false, defaultPropertiesAreAttached);
				// The new wire is rebuilt before it is added and inserted, so it enters the
				// document with its final points.
				RebuildWire(wire, wiredElement);
				m_wires.Add(wire);
				objectDocument.Insert(wire, objectFoil, Document.UndoMode.NoUndo);
			}
		}

		protected int GetWireIndex(IWiredElement wiredElement)
		{
			// check references
			for (int i = 0; i < m_wires.Count; ++i)
			{
				BaseWire wire = (BaseWire)m_wires[i];
                if (wire.Target == wiredElement)
                    return i;
				if (wire.Source == wiredElement)
				    return i;
			}
			// check guids
			for (int i = 0; i < m_wires.Count; ++i)
			{
				BaseWire wire = (BaseWire)m_wires[i];
                // Requires every owned wire to have Source and Target set, which RebuildWire does
                // for the wires created in this class.
                if (wire.Target.ObjectGuid.Equals(wiredElement.ObjectGuid))
					return i;
                if (wire.Source.ObjectGuid.Equals(wiredElement.ObjectGuid))
					return i;
			}
			return -1;
		}

		private void DeleteWire(IWiredElement targetObject)
		{
			if (targetObject == null)
			{
				// Null removes all owned wires from the document without undo; otherwise only the
				// wire found for the given element is removed.
				foreach (BaseWire wire in m_wires)
				{
					objectDocument.Remove(wire, Document.UndoMode.NoUndo, true, false);
				}
				m_wires.Clear();
				return;
			}

			int wireIndex = GetWireIndex(targetObject);
			if (wireIndex >= 0)
			{
				objectDocument.Remove(m_wires[wireIndex], Document.UndoMode.NoUndo, true, false);
				m_wires.RemoveAt(wireIndex);
			}
		}

		protected virtual void RebuildWire(BaseWire wire, IWiredElement targetElement)
		{
			if (wire == null) throw new BaseArgumentNullException("wire");
			if (targetElement == null) throw new BaseArgumentNullException("targetElement");
			// This element is always the source, so the wire index lookup finds the wire from
			// either side.
			wire.Source = this;
			wire.Target = targetElement;
			// Both ends are asked with null, so overrides of GetWirePos receive no target position
			// here.
			Vector3 sourcePos = GetWirePos(null);
			Vector3 targetPos = targetElement.GetWirePos(null);
			Vector3 dirX = Vector3.unitX;
			Vector3 dirY = Vector3.unitY;

            // set the source z coordinate equal to the target one.
            sourcePos.z = targetPos.z;

			// if the poly is empty, init it with default values:
			if (wire.Poly.PointCount < 3)
			{
				// ----------------------------2---------
				// -------------------------------------
				// -------------------------------------
				// 0-------------1----------------------
				Line3 line1 = new Line3(sourcePos, sourcePos + dirX);
				// Builds an L-shaped path of X then Y segments. For example, source (0,0) and
				// target (5,3) give an X line y=0 and a Y line x=5, which meet at (5,0), so the
				// points are (0,0), (5,0), (5,3). Without an intersection the wire is a straight
				// two-point line, which the adjustments below then skip because they need at least
				// three points.
				Line3 line2 = new Line3(targetPos, targetPos + dirY);
				IntersectionResult insecResult = line1.Intersection(line2);

				wire.Poly.Points.Clear();
				if (insecResult != null && insecResult.IsIntersecting)
				{
					wire.Poly.Points.Add(sourcePos);
					wire.Poly.Points.Add(insecResult.Intersection3);
					wire.Poly.Points.Add(targetPos);
				}
				else
				{
					wire.Poly.Points.Add(sourcePos);
					wire.Poly.Points.Add(targetPos);
				}
			}

			// source adjustment:
			if (wire.Props.AutoAdjustSourcePos && wire.Poly.PointCount >= 3)
			{
				// The first point moves to the source, and point 1 moves to where the X line
				// through the source meets the Y line through point 2. For example, source (0,1)
				// and point 2 at (5,3) put point 1 at (5,1), so the first segment stays along X.
				wire.Poly.FirstPoint.CopyValuesFrom(sourcePos);
				Vector3 pos1 = wire.Poly[1];
				Vector3 pos2 = wire.Poly[2];

				Line3 line1 = new Line3(sourcePos, sourcePos + dirX);
				Line3 line2 = new Line3(pos2, pos2 + dirY);
				IntersectionResult insecResult = line1.Intersection(line2);

				if (insecResult != null && insecResult.IsIntersecting)
					pos1.CopyValuesFrom(insecResult.Intersection3);
			}

			// target adjustment:
			if (wire.Props.AutoAdjustTargetPos && wire.Poly.PointCount >= 3)
			{
				wire.Poly.LastPoint.CopyValuesFrom(targetPos);
				// Point count minus 2 is the corner moved here, and minus 3 is the fixed point it
				// is aligned to.
				Vector3 pos1 = wire.Poly[wire.Poly.PointCount - 2];
				Vector3 pos2 = wire.Poly[wire.Poly.PointCount - 3];
 
				// The segments alternate X and Y from the source, so the last one runs along Y
				// when the point count is odd and along X when it is even.
				bool lastAlongY = wire.Poly.PointCount % 2 == 1;
				// For example, with three points the last segment runs along Y, so the corner is
				// placed where the Y line through the target meets the X line through the first
				// point.
				Line3 line1 = new Line3(targetPos, targetPos+(lastAlongY ? dirY : dirX));
				Line3 line2 = new Line3(pos2, pos2+(lastAlongY ? dirX : dirY));
				IntersectionResult insecResult = line1.Intersection(line2);

				if (insecResult != null && insecResult.IsIntersecting)
					pos1.CopyValuesFrom(insecResult.Intersection3);
			}
			wire.Poly.RemoveUnnecessaryPoints();
		}

		#region event handling
		void OnObjectFoilReconstructRefsDone(object sender, EventArgs e)
		{
			// Runs once after the foil has restored every reference and then unsubscribes itself,
			// so later reconstructions add no duplicate work.
			UpdateWiring(null);
			objectFoil.ReconstructedReferences -= OnObjectFoilReconstructRefsDone;
		}

		#endregion

		#endregion

		#region member variables

		/// <summary>
		/// Wires owned by this element, each with this element as source; they are deleted from the
		/// document when their link is removed.
		/// </summary>
		private readonly List<BaseWire> m_wires;
		/// <summary>
		/// Guid snapshot of the wires, used only for saving and for loading up to
		/// OnReconstructReferences.
		/// </summary>
		private GuidCollList m_wireList = null;
		/// <summary>
		/// Elements linked to this one; AddWiredElement refuses duplicates.
		/// </summary>
		private readonly List<WiredElement> m_wiredElements = new List<WiredElement>();
		private GuidCollList m_wiredElementList = null;

		#endregion
    }
}
