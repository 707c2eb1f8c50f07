using System;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;



namespace Torvolio.CyCore {
    /// <summary>
    /// static class for managing mutation 
    /// </summary>
    public sealed class Mutation {
        // --- constructor ---
        private Mutation() {}

        /// <summary>
        /// Adds mutator object references to all target object in the same document
        /// </summary>
        /// <param name="mutatorObject">mutator object that is added to all mutator targets in scope</param>
        public static void AddMutatorReferences(IMutatorObject mutatorObject) {
            // Null mutators and mutators without a document are ignored silently.
            if (ReferenceEquals(mutatorObject, null)) {
                return;
            }
            //
            Document document = mutatorObject.Document;
            if (document == null) {
                return;
            }
            // Scans every foil's objects in the document group. Null foils are skipped.
            foreach (BFoil foil in document.DocumentGroup.BaseObjectList) {
                if (foil != null) {
                    foreach (BaseObject baseObject in foil.BaseObjectList) {
                        // real baseobjects lack the mutator functionalities
                        IMutatorTarget target = baseObject as IMutatorTarget;
                        // check if target is a valid mutator target (object type -> IMutatorTarget Interface)
						// and if it is in the scope of the mutator object
                        if (target != null && mutatorObject.IsObjectInScope(target)) {
                            // exists -> set new mutator object reference
							// target stores reference to mutator object
                            target.AddMutatorReference(mutatorObject);
                        }
                    } // inner foreach
                }
            } // outer foreach
        }

        /// <summary>
        /// Removes the mutator object reference from all targets in the same document
        /// </summary>
        /// <param name="mutatorObject">mutator object that is removed from all mutator targets</param>
        public static void RemoveMutatorReferences(IMutatorObject mutatorObject) {
			if ( ReferenceEquals( mutatorObject, null ) ) {
				return;
			}
			//
			Document document = mutatorObject.Document;
			if (document == null) {
              return;
            }
			foreach (BFoil foil in document.DocumentGroup.BaseObjectList) {
				if (foil != null) {
					// Removal is not limited by scope. Every target is asked to drop the
					// reference, so targets that were in scope earlier are cleared too.
					foreach (BaseObject baseObject in foil.BaseObjectList) {
						// real baseobjects lack the mutator functionalities
						IMutatorTarget target = baseObject as IMutatorTarget;
						// check if target is a valid mutator target (object type -> IMutatorTarget Interface)
						if (target != null ) {
							// exists -> remove mutator object reference
							target.RemoveMutatorReference(mutatorObject);
						}
					} // inner foreach
				}
			} // outer foreach
		}

        /// <summary>
        /// Adds references of the given mutator objects to the given targets in their scope
        /// </summary>
        /// <param name="mutatorObjects">list of mutator objects</param>
        /// <param name="mutatorTargets">list of possible mutator targets</param>
        public static void UpdateMutatorReferences(BaseObjectCollList mutatorObjects, BaseObjectCollList mutatorTargets) {
          // A null list on either side does nothing.
          if (mutatorObjects == null || mutatorTargets == null) {
            return;
          }
          //
          foreach (IMutatorObject mutatorObject in mutatorObjects) {
            foreach (IBaseObject baseObject in mutatorTargets) {
              // real baseobjects lack the mutator functionalities
              IMutatorTarget target = baseObject as IMutatorTarget;
              // check if target is a valid mutator target (object type -> IMutatorTarget Interface)
              // and if it is in the scope of the mutator object
              if (target != null && mutatorObject.IsObjectInScope(target)) {
                // exists -> set new mutator object reference
                target.AddMutatorReference(mutatorObject);
              }
            } // inner foreach
          } // outer foreach
        }

        /// <summary>
        /// Collects list of all mutator objects in active document
        /// </summary>
        /// <param name="document"></param>
        /// <returns></returns>
        public static BaseObjectCollList CollectMutatorObjects(Document document) {
            // Returns null rather than an empty list when there is no document.
            if (document == null) {
                return null;
            }
            //
            BaseObjectCollList mutatorObjectList = null;

            foreach (BFoil foil in document.DocumentGroup.BaseObjectList) {
                if (foil != null) {
                    foreach (BaseObject baseObject in foil.BaseObjectList) {
                        // real baseobjects lack the mutator functionalities
                        IMutatorObject mutatorObject = baseObject as IMutatorObject;
                        // check if object is a valid mutator object (object type -> IMutatorObject Interface)
                        if (mutatorObject != null) {
                            // add it to the target list
                            if (mutatorObjectList == null) {
                                // The list is created lazily, so null also means no mutator
                                // objects were found.
                                mutatorObjectList = new BaseObjectCollList();
                            }
                            mutatorObjectList.Add(mutatorObject);
                        }
                    } // inner foreach
                }
            } // outer foreach

            return mutatorObjectList;
        }

        /// <summary>
        /// Collects list of all mutator targets from active document
        /// </summary>
        /// <param name="mutatorObject"></param>
        /// <returns></returns>
        public static BaseObjectCollList CollectMutatorTargets(IMutatorObject mutatorObject) {
            if (ReferenceEquals(mutatorObject, null)) {
                return null;
            }
            //
            Document document = mutatorObject.Document;
            if (document == null) {
                return null;
            }
            //
            BaseObjectCollList mutatorTargetList = null;

            foreach (BFoil foil in document.DocumentGroup.BaseObjectList) {
                if (foil != null) {
                    foreach (BaseObject baseObject in foil.BaseObjectList) {
                        // real baseobjects lack the mutator functionalities
                        IMutatorTarget target = baseObject as IMutatorTarget;
                        // check if target is a valid mutator target (object=type -> IMutatorTarget Interface)
                        if (target != null && target.MutatorReferences != null && target.MutatorReferences.Contains(mutatorObject)) {
                            // add it to the target list
                            if (mutatorTargetList == null) {
                                // Created lazily, so null means no targets reference this mutator.
                                mutatorTargetList = new BaseObjectCollList();
                            }
                            mutatorTargetList.Add(target);
                        }
                    } // inner foreach
                }
            } // outer foreach

            return mutatorTargetList;
        }
    }

    /// <summary>
    /// event data for a reshaped base object
    /// </summary>
    public class BaseObjectEventDataReshaped {
      public IGeo3D oldGeo;
      public IGeo3D newGeo;
      // constructor, sets data members
      public BaseObjectEventDataReshaped(IGeo3D geoDataOld, IGeo3D geoDataNew) {
        this.oldGeo = geoDataOld;
        this.newGeo = geoDataNew;
      }
    }

    /// <summary>
    /// event data for a base object that changed its foil
    /// </summary>
    public class BaseObjectEventDataChangedFoil {
      public Guid oldFoilGuid;
      public Guid newFoilGuid;
      // constructor, sets data members
      public BaseObjectEventDataChangedFoil(Guid oldFoilGuid, Guid newFoilGuid) {
        this.oldFoilGuid = oldFoilGuid;
        this.newFoilGuid = newFoilGuid;
      }
    }

}
