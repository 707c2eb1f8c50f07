using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Text;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition.Plan;

namespace Torvolio.PlugIns.PlanComposition.PlanChild {
	/// <summary>
	/// This class extends the class BView to a VIEW-object in the CyPlan project.
	/// Please see the base class to get information about the methods and properties
	/// of this object.
	/// </summary>
	[Serializable]
	public class BViewPlanChild : BView, IFoilPlane {

		/// <summary>
		/// Initializes a new instance of the BViewPlanChild class.
		/// </summary>
		/// <param name="view">IView</param>
		/// <param name="doc">Document</param>
		/// <param name="name">Name of object</param>
		/// <param name="workingPlane">WorkingPlane</param>
		/// <param name="refViewFoil">The other view, which contains the information about the design.</param>
		public BViewPlanChild(IView view, Document doc, string name, WorkingPlane workingPlane, BView refViewFoil) :
			base(view, doc, name, workingPlane) {
			// The reference view is optional. Without it the foil starts with no copied objects.
			if (refViewFoil != null) {
				AscBaseObjects(refViewFoil);
			}
		} // BViewPlanChild

		/// <summary>
		/// Initializes a new instance of the BViewPlanChild class.
		/// </summary>
		/// <param name="source">Source of cloning.</param>
		public BViewPlanChild(BViewPlanChild source)
			: base(source) {
			// Nothing else to do.
		} // BViewPlanChild b.b.

		/// <summary>
		/// Initializes a new instance of the BViewPlanChild class.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected BViewPlanChild(SerializationInfo info, StreamingContext context) :
			base(info, context) {
			// Filter out aec view properties.
			ViewAECProperties viewAecProps = objectProps.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;
			// GetTypedObject returns one match per call, so the loop repeats until no
			// ViewAECProperties is left in the loaded properties.
			while (viewAecProps != null) {
				objectProps.Remove(viewAecProps);
				viewAecProps = objectProps.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;
			}
		} // BViewPlanChild

		/// <summary>
		/// The name of the view, which is shown in the tree.
		/// </summary>
		public override string ViewName {
			get {
				return "";
			}
			set {
				// Nothing. (Keep this empty!;-)
			}
		} // ViewName

		BPlanChild planChild;

		internal BPlanChild PlanChild {
			get {
				return planChild;
			}
			set {
				planChild = value;
			}
		} // PlanChild

		/// <summary>
		/// Clone this object.
		/// </summary>
		/// <returns>A deep copy of this object.</returns>
		public override object Clone() {
			// The deep copy is performed by the copy constructor.
			BViewPlanChild clone = new BViewPlanChild(this);
			// The new GUID is set after copying, so the clone never keeps the source's objectGuid.
			clone.objectGuid = Guid.NewGuid();
			return clone;
		} // Clone

		/// <summary>
		/// Called when the object has been deserialized.
		/// </summary>
		public override void OnDeserializationFinished() {
			// The view itself is not read back. Only viewGuid is, and it is resolved through
			// Document.Views once the base has finished.
			base.OnDeserializationFinished();

			// Restore cross-references.
			view = Document.Views.GetByKey(viewGuid);
		} // OnDeserializationFinished

		/// <summary>
		/// Get object data for serialization.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Serialization context.</param>
		/// <remarks>
		/// The object shall not serialize view properties, because this properties were made based on the location
		/// in the layout picture. However, if we serialize the original view properties, we are able to restore the
		/// labels in the foil view, in case the view has to be re-created (e.g. when a lower level view is deserialized).
		/// </remarks>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			// View properties are taken out before the base writes its data and put back
			// afterwards, so they are never written but the live object keeps them. Removing them
			// after the base call would let them be serialized.
			ViewAECProperties viewProperties = Properties.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;
			if (viewProperties != null) {
				Properties.Remove(viewProperties);
			}

			base.GetObjectData(info, context);

			if (viewProperties != null) {
				// Restore data index.
				int curDataIndex = viewProperties.DataIndex;

				// It's not necessary to clone data with it's reference flag set to true. Otherwise may be some problems
				// during the deserialization. Since, we re-create it after the deserialization process -
				// we can also re-create the data index.
				Properties.Add(viewProperties);
				// Adding the properties again may give them a new DataIndex, so the index held
				// before re-adding is restored.
				viewProperties.DataIndex = curDataIndex;
			}
		} // GetObjectData

		/// <summary>
		/// Check, whether this view is visible in the given ViewMan.
		/// </summary>
		/// <param name="viewMan"><c>CyCore.ViewMan</c> object. Must not be null.</param>
		/// <returns><c>True</c> if the view is visible within <paramref name="viewMan"/>. <c>false</c> otherwise.</returns>
		/// <remarks>
		/// The base class <c>BView</c> implements this method in way that the view is visible in any ViewMan (independent
		/// of its content (<paramref name="viewMan"/>.<c>ContentStore</c>), because we assume that the same objects
		/// are shown in different contents. In the Plan Composition plugin this is not anymore the case, because the
		/// plan content shows different plan views (whereas the scene content has only one scene view (ViewFoil)).
		/// Therefore we have to distinguish, whether this object is visible in the queried viewMan.
		/// </remarks>
		public override bool IsVisibleIn(ViewMan viewMan) {
			// A null ViewMan is treated as "not visible" rather than rejected.
			if (viewMan == null) {
				return false;
			}

			// Directly access Plan View.
			if (planChild != null && planChild.ViewMapChild != null) {
				// return true if we find this view in the queried ViewMan.
				if (planChild.ViewMapChild.ViewMan == viewMan) {
					return true;
				}
				// not found in the queried ViewMan
				return false;
			}
			else if (View == null) {
				return false;
			}
			else {
				// For scene maps the ViewMan must be a ViewMapCollList. Any other type makes the
				// cast throw InvalidCastException.
				if (View.ViewMap is ViewMap3D) {
					return ((ViewMapCollList)viewMan).Contains(view.ViewMap);
				}

				if (View.ViewMap is ViewMapPlan) {
					// For plan maps the owning BPlanChild is searched in the foil's object list.
					// The first child whose BFoil is this view decides the result.
					BViewPlan foil = View.ViewMap.ViewFoil as BViewPlan;

					if (foil != null) {
						foreach (IBaseObject obj in foil.BaseObjectList) {
							BPlanChild pc = obj as BPlanChild;
							if (pc != null && pc.ViewPlanChild == this) {
								return ((ViewMapCollList)viewMan).Contains(pc.ViewMapChild);
							}
						}
					}

					return false;
				}
			}
			// View maps of any other kind are never visible.
			return false;
		} // IsVisibleIn

		/// <summary>
		/// Create image for viewMan di hierarchy.
		/// </summary>
		/// <returns><c>Image</c> if the image could be loaded. Otherwise <c>null</c>.</returns>
		public override Image CreateTreeImage() {
			return ResourceHelper.LoadBitmap("imgPlan");
		} // CreateTreeImage

		/// <summary>
		/// Assigns the view to this object.
		/// </summary>
		/// <param name="updatedView">
		/// The new view this object shall be assigned to.
		/// Must not be null and the GUI must be equal.
		/// </param>
		internal void ChangeViewObject(IView updatedView) {
			if (updatedView == null) {
				throw new BaseArgumentNullException("view");
			}
			// The replacement must carry the same ViewGuid, so the object's identity is kept while
			// its view instance is swapped.
			if (updatedView.ViewGuid != this.viewGuid) {
				throw new BaseInvalidOperationException(
					"view cannot be assigned. ViewGuid mismatch!");
			}

			view = updatedView;
		} // ChangeViewObject

		/// <summary>
		/// This method copies all necessary objects from the plan view to this view foil.
		/// This is required for an level increase of a ViewMan. The content of the ViewMaps must
		/// be rebuilt in this case from the ViewFoil objects. In case of Plandrawings the ViewFoil
		/// refers to BPlanChild objects. Due to the lack of serialization and deserialization
		/// these objects are still cloned.
		/// </summary>
		/// <param name="planview">Referenced BViewPlan.</param>
		void AscBaseObjects(BView planview) {
			if (planview == null) {
				return;
			}

			// Originals and their clones, kept at matching positions.
			System.Collections.Generic.List<IBaseObject> orgObjects = new System.Collections.Generic.List<IBaseObject>();
			System.Collections.Generic.List<IBaseObject> clonedObjects = new System.Collections.Generic.List<IBaseObject>();

			// first, copy view specific stuff into bview
			foreach (IBaseObject childObj in planview.BaseObjectList) {
				// A non-BaseObject entry makes this cast throw. Null entries are skipped by the
				// check below.
				BaseObject obj = (BaseObject)childObj;

				if (obj != null && obj.IsViewSpecific) {
					// A failed clone is logged and skipped, and the remaining objects are still
					// copied.
					try {
						BaseObject clonedObj = (BaseObject)obj.Clone();
						if (clonedObj != null) {
							AddBaseObject(clonedObj);
							orgObjects.Add(obj);
							clonedObjects.Add(clonedObj);

							// Check special reference problems: dependent on ... section text, text parent, ...
							BChildText clonedChild = clonedObj as BChildText;
							if (clonedChild != null) {
								// At this point the cloned text still points to its parent in the
								// plan view. Section texts are re-pointed in the second pass.
								clonedChild.Parent = ((BChildText)obj).Parent;
							}
						}
					}
					catch (Exception e) {
						Logging.Log(this, "CopyViewspecificObjects", e.Message, LoggingType.Error);
					}
				}
			}

			// now we have to re-create cross-refs between the created clones
			foreach (IBaseObject childObj in BaseObjectList) {
				BaseObject bo = (BaseObject)childObj;

				// take care of section cutt text
				BSectionText bst = bo as BSectionText;

				if (bst != null) {
					BaseObject orgParent = bst.Parent;

					int idx = orgObjects.IndexOf(orgParent);
					// When the original parent was not copied into this view, the clone keeps its
					// old parent reference.
					if (idx >= 0) {
						bst.Parent = (BaseObject)clonedObjects[idx];
					}
				}
				else {
					// take care of measure
					BMeasureLine bml = bo as BMeasureLine;
					if (bml != null) {
						BaseObject orgParent = bml.Parent as BaseObject;
						int idx = orgObjects.IndexOf(orgParent);
						if (idx >= 0) {
							BMeasure meas = clonedObjects[idx] as BMeasure;
							if (meas != null) {
								// The measure line is both given its new parent and added to that
								// measure's Lines, so the link holds in both directions.
								bml.SetParent(meas);
								meas.Lines.Add(bml);
							}
						}
					} // if measure line
					else {
						// take care of measure text
						BMeasureText bmt = bo as BMeasureText;
						if (bmt != null) {
							BaseObject orgParent = bmt.Parent;
							int idx = orgObjects.IndexOf(orgParent);
							if (idx >= 0) {
								bmt.Parent = (BaseObject)clonedObjects[idx];
							}
						} // if measure text
					} // if measure
				}
			} // foreach
		} // AscBaseObjects

		/// <summary>
		/// Gets the viewplane from the 2d content store.
		/// </summary>
		public Plane ChildViewPlane {
			get {
				// Without a plan child, or when its 2D view manager is not a ViewMan2D, a default
				// Plane is returned.
				if (planChild != null) {
					ViewMan2D viewMan = planChild.ChildViewMan as ViewMan2D;
					if (viewMan == null) {
						return new Plane();
					}
					return viewMan.ViewPlane;
				}
				return new Plane();
			}
		}
	} // BViewPlanChild
} // Torvolio.PlugIns.PlanComposition.PlanChild
