using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore.UndoRedo
{
    /**********************************************************************/

    /// <summary>
	/// An UndoRedoEntry contains undo / redo information about any set of objects
	/// </summary>
	public class UndoRedoEntry
	{
		#region Members
        /// <summary>
        /// Used to reach the document and its operations while undoing or redoing this entry.
        /// </summary>
        private readonly UndoManager undoMan;
        /// <summary>
        /// A stack containing the objects in their original state. 
        /// </summary>
		private readonly Stack ObjsStack;
		/// <summary>
		/// Stack containing the objects currently changed by the the undo / redo operations so the states of these objects 
		/// don't contain the values before an operation, but the values after it. This stack is used, when undo / redo operations 
		/// are repeated and contains the objects required for them.
		/// </summary>
		private readonly Stack CloneProperties;
        /// <summary>
        /// Decides whether the stacks hold object references or Guids; see AddElement.
        /// </summary>
        private readonly UndoManager.UndoType theType;
        private readonly string desc;
        private readonly Object data;
        #endregion
        #region Constructors
        /// <summary>
		/// UndoRedoEntry constructor
		/// </summary>
		/// <param name="m"></param>
        public UndoRedoEntry(UndoManager m, UndoManager.UndoType type, string desc, object data)
		{
            this.undoMan = m;
            this.theType = UndoManager.KindOf(type);
            this.desc = desc;
            this.data = data;
            this.ObjsStack = new Stack();
            this.CloneProperties= new Stack();
		}
		#endregion
		#region Properties
            public Stack ObjStack { get { return ObjsStack; } }
        
        public Stack ClonedObjStack { get { return this.CloneProperties; } }

		/// <summary>
		/// Type of undoable action
		/// </summary>
		public UndoManager.UndoType TheType { get {return theType;}}
		/// <summary>
		/// Description 
		/// </summary>
		public string Description { get {return desc;}}
		/// <summary>
		/// May contain any additional information, e.g. rotating angle or transformation matrix
		/// </summary>
		public object Data { get {return data;}}
		#endregion
		#region Methods
		private BaseObjectCollList CollectObjsList()
		{
			BaseObjectCollList lst = new BaseObjectCollList();

			System.Array arr = Array.CreateInstance(typeof(object), ObjsStack.Count);
			ObjsStack.CopyTo(arr, 0); 
			// The stack is emptied and refilled from the top entry down, which inverts its order.
			// The order is only restored when this method is called an even number of times.
			ObjsStack.Clear();
			
			System.Collections.IEnumerator Enum = arr.GetEnumerator();
			while(Enum.MoveNext())
			{
				BaseObject bObj = Enum.Current as BaseObject;
				if(bObj != null)
				if (bObj.Foil != null)
				{
					// Each Foil is listed once, even when several stored objects share it.
					if(lst.Contains(bObj.Foil) == false)
					{
						int n = lst.Add(bObj.Foil);
					}
				}
				ObjsStack.Push(bObj);
			}
			return lst;
		}

		private void DeallocateReferencedUndoOpenGlEntries(BaseObject aObjref)
		{
            // Disposes the object only when it is not null; this method is not called from the
            // code shown here.
            System.IDisposable s2 = aObjref;
            if (s2 != null)
            {
                s2.Dispose();
            }
			return;
		}

		/// <summary>
		/// Deletes all undo objects from a given stack that are identical to a certain object
		/// </summary>
		/// <param name="stack">The stack to parse</param>
		/// <param name="obj">The object to delete from the stack </param>
		/// <param name="empty">Set to TRUE if the Undo Redo entry should be removed from the respective stack</param>
		private void DeleteAllReferencedEntries(Stack stack, BaseObject obj,out bool empty)
		{
			empty=false;
			System.Array arr = Array.CreateInstance(typeof(object), stack.Count);
			stack.CopyTo(arr, 0); 
			stack.Clear();
			
			System.Collections.IEnumerator Enum = arr.GetEnumerator();
			while(Enum.MoveNext())
			{
				BaseObject bObj = Enum.Current as BaseObject;
				if(bObj != null)
				{
					// Matching is by ObjectGuid, not reference, so stored clones of the object are
					// removed as well.
					if(bObj.ObjectGuid != obj.ObjectGuid)
					{
						stack.Push(bObj);
					}
				}
				else
				{
					// Any element that is not a BaseObject is assumed to be a boxed Guid; any
					// other type makes this cast throw.
					System.Guid guid = (System.Guid)Enum.Current;
					if(guid != obj.ObjectGuid)
					{
						stack.Push(guid);
					}
				}
			}
			empty = stack.Count == 0;
		}
		/// <summary>
		/// Clears the undo redo entry, all undo objects are deallocated and any reference to the undo object is removed
		/// </summary>
		public void Clear()
		{
			// Both stacks are emptied without disposing the objects they held.
			CloneProperties.Clear();
			ObjsStack.Clear();			
		}
		/// <summary>
		/// Deletes all undo objects referencing / identical to a given object from the respective stacks
		/// </summary>
		/// <param name="obj">Object to delete</param>
		public void DeleteAllReferencedEntries(BaseObject obj, out bool empty)
		{
			empty = false;
			bool bEmpty = false;	// the object stack
			bool bEmpty2 = false;	// the cloned object stack
			this.DeleteAllReferencedEntries(ObjsStack, obj, out bEmpty);
			this.DeleteAllReferencedEntries(CloneProperties, obj, out bEmpty2);
			// The entry counts as empty only when both of its stacks end up empty.
			empty = bEmpty & bEmpty2;
		}
		/// <summary>
		/// Replaces the objects in the object stack by the matching objects of a given list
		/// </summary>
		/// <param name="affectedObjects">List of objects that replace the stored objects with the same guid</param>
        public void ChangeAffectedObjects(BaseObjectCollList affectedObjects)
		{
			if(affectedObjects == null)
				return;
			if(affectedObjects.Count == 0)
				return;

			// Only the object stack is updated; the clone stack keeps its stored snapshots.
			System.Array arr = Array.CreateInstance(typeof(object), ObjsStack.Count);
			ObjsStack.CopyTo(arr, 0); 
			ObjsStack.Clear();

			ArrayList lst = new ArrayList();

			System.Collections.IEnumerator Enum = arr.GetEnumerator();

			while(Enum.MoveNext())
			{
                BaseObject bObj = Enum.Current as BaseObject;
				if(bObj != null)
				{
					Torvolio.CyCore.Collections.IIBaseObjectEnumerator listEnum = affectedObjects.GetEnumerator();

					try
					{
						while(listEnum.MoveNext())
						{
                            BaseObject item = (BaseObject)(object)listEnum.Current;
							if(bObj.ObjectGuid == item.ObjectGuid)
							{
								// The first object in the list with the same Guid replaces the
								// stored one; objects that have no match are kept unchanged.
								bObj = item;
								break;
							}
						}
					}
					finally
					{
						IDisposable listEnumAsDisposable = listEnum as IDisposable;
						if (listEnumAsDisposable != null)
						{
							listEnumAsDisposable.Dispose();
						}
					}

					int n = lst.Add(bObj);
				}
				else
				{
					Guid _guid = (Guid)Enum.Current;
					// Guid.Empty elements are dropped instead of being kept.
					if(_guid != Guid.Empty)
					{
						lst.Add(_guid);
					}
				}
			}
			// Pushing from the end of the list back to index 0 restores the original stack order.
			for(int i = lst.Count - 1; i >= 0 ; i--)
			{
				BaseObject bObj = lst[i] as BaseObject;
				if(bObj != null)
				{
					ObjsStack.Push(bObj);
				}
				else
				{
					if((lst[i] != null) && (lst[i] is Guid))
					{
						System.Guid guid = (System.Guid)lst[i];
						if(guid != Guid.Empty)
						{
							ObjsStack.Push(guid);
						}
					}
				}
			}
		}
		/// <summary>
		/// Performs the undo or redo operation on all objects (descendants) stored in the stacks. 
		/// 
		/// The function is able to undo / redo basically all modification possible to a document base object such as:
		///		- Insert (the objects are deleted)
		///		- Move (the objects are inversely moved by there movement already stored)
		///		- Rotate (the objects are inversely rotated by their rotation angle already stored)
		///		- Mirror (the objects are mirrored again)
		///		- Transform (the objects are inversely transformed by there transformation already stored)
		///		- Resizing (the elements have their old size restored)
		///		- Textures (texture / material replacement is undone as well)
		///		
		/// </summary>
		/// <param name="isUndo">
		///	If true then an undo operation, otherwise a redo operation is performed
		/// </param>
		/// <returns>
		/// Returns a list of object that have different attributes, e.g. a routed vee whose path is different after
		/// removing another vee that before was part of its bend area.
		/// </returns>
        public BaseObjectCollList UndoRedo(bool isUndo)
		{
            BaseObjectCollList returnList = new BaseObjectCollList();	// list of changed / added objects that are returned for the changed objects 
			// The stacks are read in pop order and kept, so the objects and documents told of the
			// undo or redo afterwards (OnDocumentUndoRedo) still find its objects in them.
			int cnt = ObjsStack.Count;
			object[] objs = ObjsStack.ToArray(), clones = CloneProperties.ToArray();
			// This index runs from the end of a per-object data list, because elements are popped
			// in the reverse order in which they were added; for example with 3 objects the first
			// pop uses index 2.
			int loopDec = cnt - 1;
            BaseObject obj = null, stackObj = null;
            BaseObject sceneObj = null;
			
			BaseObjectCollList insertObjs = new BaseObjectCollList();		// List of objects to insert
			BaseObjectCollList removeObjs = new BaseObjectCollList();		// List of objects to remove
			BaseObjectCollList transObjs  = new BaseObjectCollList();		// List of objects to transform
			Vector3List vecs     = new Vector3List();
			List<BaseObjectEventDataResized> resizeObjs = new List<BaseObjectEventDataResized>();	// List of objects to resize, this also have a replacement object stored
			BaseObjectEventDataRotated rotObj = null;
			if(theType == UndoManager.UndoType.Rotated)
			{
				rotObj = data as BaseObjectEventDataRotated;
			}
			BaseObjectEventDataMirrored mirrorObj = null;
			if(theType == UndoManager.UndoType.Mirrored)
			{
				mirrorObj = data as BaseObjectEventDataMirrored;
			}
			Matrix4 transMat = null;
			if(theType == UndoManager.UndoType.Transformed)
			{
				transMat = data as Matrix4;
			}
			BaseObjectCollList redomanObjs = null;

            // View updates are accumulated during the batch and turned back on in finally, but
            // only if this call was the one that disabled them.
            bool viewMansDisabled = undoMan.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
            try
            {
                // Changed entries call CollectObjsList and InitializeUndoReplaceObjects before the
                // loop, then FinalizeUndoReplaceObjects after it.
                if(theType == UndoManager.UndoType.Changed)
                {
                    BaseObjectCollList undoList = CollectObjsList();
                    redomanObjs = undoMan.Document.InitializeUndoReplaceObjects(undoList);
                }

                // now loop through all stored objects
                for (int i = 0; i < cnt; i++)
                {
                    // This is done to find the object.  All object in the above switch should be of the same type.
                    if (theType == UndoManager.UndoType.Moved ||
                        theType == UndoManager.UndoType.Rotated ||
                        theType == UndoManager.UndoType.Mirrored ||
                        theType == UndoManager.UndoType.Resized ||
                        theType == UndoManager.UndoType.Transformed)
                    {
                        Guid undoGuid;
                        Guid menuGuid;

                        undoGuid = (Guid)objs[i];
                        menuGuid = (Guid)clones[i];
                        // The object in the scene is looked up by Guid, so an object that no
                        // longer exists is skipped without error.
                        sceneObj = undoMan.Document.FindBaseObjectByGuid(menuGuid) as BaseObject;
                        if (sceneObj == null)
                        {
                            continue;
                        }
                    }
                    else
                    {
                        obj = (BaseObject)objs[i];
                        stackObj = (BaseObject)clones[i];
                            
                        // stackObj is a clone for Changed entries, but for Inserted and Deleted it
                        // is the recorded object itself.
                        sceneObj = undoMan.Document.FindBaseObjectByGuid(stackObj.ObjectGuid) as BaseObject;
                    }

                    switch (theType)
                    {
                        case UndoManager.UndoType.Moved:
                        {
                            if (data == null)
                            {
                                continue;
                            }
                            Vector3 moveVec = data as Vector3;

                            // if the current undo entry only stores one movement then the transfomration is stored in order to
                            // be done in the next step
                            if (moveVec != null)
                            {
                                if (isUndo)
                                {
                                    undoMan.Document.MoveObject(sceneObj, moveVec.Inverted(), false);
                                }
                                else
                                {
                                    undoMan.Document.MoveObject(sceneObj, moveVec, false);
                                }
                            }
                            else
                            {
                                // otherwise all object in the undo redo list are moved conversely accordingly to the stored
                                // changes (this is necessary as a node in between can't be moved individually)
                                Vector3List moveVecs = data as Vector3List;
                                if ((moveVecs == null) || (loopDec < 0))
                                {
                                    continue;
                                }
                                // Objects and their vectors are collected in matching order and
                                // moved together after the loop, because connected nodes cannot be
                                // moved one at a time.
                                transObjs.Add(sceneObj);
                                if (isUndo)
                                {
                                    vecs.Add(moveVecs[loopDec].Inverted());
                                }
                                else
                                {
                                    vecs.Add(moveVecs[loopDec]);
                                }
                                loopDec--;
                            }
                        }
                            break;
                        case UndoManager.UndoType.Rotated:
                        {
                            if (rotObj == null)
                            {
                                continue;
                            }

                            if (isUndo)
                            {
                                sceneObj.ReAttachReferences();
                            }
                            transObjs.Add(sceneObj);
                        }
                            break;
                        case UndoManager.UndoType.Resized:
                        {
                            if (data == null)
                            {
                                continue;
                            }
                            // In this case only one object was in the undo list, otherwise the object stored the changes
                            BaseObjectEventDataResized dataResized = data as BaseObjectEventDataResized;
                            if (dataResized != null)
                            {
                                if (isUndo)
                                {
                                    // For an undo, newGeo and oldGeo are swapped so the resize
                                    // applies in reverse.
                                    BaseObjectEventDataResized resizeEvtData = new BaseObjectEventDataResized(
                                        dataResized.newGeo, dataResized.oldGeo);
                                    undoMan.Document.ResizeObject(sceneObj, resizeEvtData, false);
                                }
                                else
                                {
                                    undoMan.Document.ResizeObject(sceneObj, dataResized, false);
                                }
                            }
                            else
                            {
                                // Otherwise for all object in the undo list the change is reverted
                                List<BaseObjectEventDataResized> resizeData = data as List<BaseObjectEventDataResized>;
                                if ((resizeData == null) || (loopDec < 0))
                                {
                                    continue;
                                }

                                transObjs.Add(sceneObj);
                                if (isUndo)
                                {
                                    BaseObjectEventDataResized resizeEvtData =
                                        new BaseObjectEventDataResized(resizeData[loopDec].newGeo,
                                            resizeData[loopDec].oldGeo);
                                    resizeObjs.Add(resizeEvtData);
                                }
                                else
                                {
                                    resizeObjs.Add(resizeData[loopDec]);
                                }

                                loopDec--;
                            }
                        }
                            break;
                        case UndoManager.UndoType.Mirrored:
                        {
                            if (mirrorObj == null)
                            {
                                continue;
                            }

                            transObjs.Add(sceneObj);

                            // Reset the attributes here
                            if (isUndo)
                            {
                                sceneObj.ReAttachReferences();
                            }
                        }
                            break;
                        case UndoManager.UndoType.Transformed:
                        {
                            if (transMat == (Matrix4)null)
                            {
                                continue;
                            }
                            transObjs.Add(sceneObj);

                            if (isUndo)
                            {
                                sceneObj.ReAttachReferences();
                            }
                        }
                            break;
                        case UndoManager.UndoType.MaterialDropped:
                            if ((data != null) && (data is BaseObjectEventDroppedMaterial))
                            {
                                undoMan.Document.UndoReplaceMaterialOnBaseObject(sceneObj,
                                    data as BaseObjectEventDroppedMaterial, isUndo);
                                if (isUndo)
                                {
                                    stackObj.ReAttachReferences();
                                }
                                stackObj.GetUndoRedoObjects(returnList);
                            }

                            break;
                        case UndoManager.UndoType.TextureDropped:
                            if ((data != null) && (data is BaseObjectEventDroppedMaterial))
                            {
                                undoMan.Document.UndoReplaceTextureOnBaseObject(sceneObj,
                                    data as BaseObjectEventDroppedMaterial, isUndo);
                                if (isUndo)
                                {
                                    stackObj.ReAttachReferences();
                                }
                                stackObj.GetUndoRedoObjects(returnList);
                            }

                            break;
                        case UndoManager.UndoType.GroupObjects:
                        {
                    
                            // in this case a group of objects needs to be removed or re-added
                            if (!(obj is BGroup))
                            {
                                continue;
                            }
                            BGroup group = obj as BGroup;
                            if (isUndo)
                            {
                                undoMan.Document.UngroupObjects(group, true, Document.UndoMode.None);
                            }
                            else
                            {
                                // The group is rebuilt on its foil (found by its guid once the group
                                // was taken out of it) from its own member list, with
                                // UndoMode.None so that nothing new is recorded.
                                undoMan.Document.GroupObjects(obj.Foil ?? undoMan.Document.FindBaseObjectByGuid(obj.FoilGuid) as BFoil, group.BaseObjectList, true, Document.UndoMode.None);
                            }
                        }
                            break;
                        case UndoManager.UndoType.UngroupObjects:
                        {
                            if (!(obj is BGroup))
                            {
                                continue;
                            }
                            BGroup group = obj as BGroup;
                            if (isUndo)
                            {
                                undoMan.Document.GroupObjects(obj.Foil ?? undoMan.Document.FindBaseObjectByGuid(obj.FoilGuid) as BFoil, group.BaseObjectList, true, Document.UndoMode.None);
                            }
                            else
                            {
                                undoMan.Document.UngroupObjects(group, true, Document.UndoMode.None);
                            }
                        }
                            break;
                        case UndoManager.UndoType.Inserted: // One or serveral objects were added to the data base, remove the object
                        case UndoManager.UndoType.Deleted: // One or serveral objects were deleted from the data base, re-insert the object
                            // An entry that a caller opened under another name may also hold objects that were
                            // removed after they were recorded (or, replayed the other way, put back): what is
                            // in the document is taken out, and the stored object itself is re-inserted.
                            if (sceneObj != null)
                            {
                                removeObjs.Add(sceneObj);
                            }
                            else
                            {
                                insertObjs.Add(obj);
                            }
                            break;
                        default: // One or serveral objects were modified, the object is replaced by the original object
                        {
                            // A changed entry's object that was removed after it was recorded is put back by Undo,
                            // and Redo, which finds that same object in the document again, takes it out.
                            if (theType == UndoManager.UndoType.Changed && (sceneObj == null || sceneObj == stackObj))
                            {
                                (sceneObj == null ? insertObjs : removeObjs).Add(sceneObj ?? obj);
                                break;
                            }
                            if (sceneObj != null)
                            {
                                undoMan.Document.UndoChangeReplaceObject(sceneObj, stackObj);
                            }
                            // The restored clone supplies the objects that ChangeOjbectsOnStack
                            // uses to update the remaining entries.
                            stackObj.GetUndoRedoObjects(returnList);
                        }
                            break;
                    }
                }
                switch (theType)
                {
                    case UndoManager.UndoType.Changed:
                        if (redomanObjs != null)
                        {
                            undoMan.Document.FinalizeUndoReplaceObjects(redomanObjs);
                        }
                        if (removeObjs.Count > 0)
                        {
                            undoMan.Document.UndoRemove(removeObjs);
                        }
                        if (insertObjs.Count > 0)
                        {
                            undoMan.Document.ReInsertDeletedObjects(insertObjs);
                        }

                        break;
                    case UndoManager.UndoType.Moved:
                        // The lists were filled in pop order, which is the reverse of recording
                        // order; reversing them restores the recorded order.
                        transObjs.Reverse();
                        vecs.Reverse();
                        undoMan.Document.MoveObjects(transObjs, vecs, false);
                        break;
                    case UndoManager.UndoType.Rotated:
                        transObjs.Reverse();
                        if (rotObj != null)
                        {
                            if (isUndo)
                            {
                                // The rotation is undone by negating the angle about the same
                                // center and axis.
                                undoMan.Document.RotateObjects(transObjs, rotObj.Center, rotObj.Axis, -rotObj.Angle, false);
                            }
                            else
                            {
                                undoMan.Document.RotateObjects(transObjs, rotObj.Center, rotObj.Axis, rotObj.Angle, false);
                            }
                        }

                        break;
                    case UndoManager.UndoType.Resized:
                        undoMan.Document.ResizeObjects(transObjs, resizeObjs, false);
                        break;
                    case UndoManager.UndoType.Mirrored:
                        transObjs.Reverse();
                        if (mirrorObj != null)
                        {
                            // Mirroring undoes itself, so undo and redo apply the same call.
                            undoMan.Document.MirrorObjects(transObjs, mirrorObj.Center, mirrorObj.Axis, false);
                        }

                        break;
                    case UndoManager.UndoType.Transformed:
                        transObjs.Reverse();
                        if (transMat != (Matrix4)null)
                        {
                            if (isUndo)
                            {
                                // The undo applies the inverse matrix of the recorded
                                // transformation.
                                undoMan.Document.TransformObjects(transObjs, transMat.Inverse(), false);
                           }
                            else
                            {
                                undoMan.Document.TransformObjects(transObjs, transMat, false);
                            }
                        }

                        break;
                    case UndoManager.UndoType.Deleted:
                    case UndoManager.UndoType.Inserted:
                        if (removeObjs.Count > 0)
                        {
                            undoMan.Document.UndoRemove(removeObjs);
                        }
                        if (insertObjs.Count > 0)
                        {
                            undoMan.Document.ReInsertDeletedObjects(insertObjs);
                        }
                        break;
                }
            }
            finally
            {
                if (viewMansDisabled)
                {
                    undoMan.Document.EnableAllViewMans(true);
                }
            }
            

			return returnList;
        }
		/// <summary>
		/// Adds an object to both stacks, in the undo redo entry.
		/// </summary>
		/// <param name="obj"></param>
		public void AddElement(BaseObject obj)
		{
			// Stays null for types that keep live objects, so that the object itself is pushed to
			// both stacks.
			BaseObject clone = null;

			switch (theType)
			{
				case UndoManager.UndoType.Moved:
				case UndoManager.UndoType.Rotated:
				case UndoManager.UndoType.Mirrored:
				case UndoManager.UndoType.Transformed:
				case UndoManager.UndoType.Resized:
					// Geometric types store only the Guid, and the change itself is kept in Data,
					// so no snapshot is needed.
					ObjsStack.Push(obj.ObjectGuid);
					CloneProperties.Push(obj.ObjectGuid);
					return;
				case UndoManager.UndoType.Inserted:
				case UndoManager.UndoType.Deleted:
				case UndoManager.UndoType.MaterialDropped:
				case UndoManager.UndoType.TextureDropped:
					break;
				default:
                    // For all other types a detached clone keeps the state before the change,
                    // marked with drawing priority 1 and with the same selection state as the
                    // object.
                    clone = (BaseObject)obj.CloneUndo();
                    clone.DrawingPriority = 1;
                    clone.DetachReferences();
					clone.IsSelected = obj.IsSelected;
					break;
			}
			ObjsStack.Push(obj);
			CloneProperties.Push(clone != null ? clone : obj);
		}

		/// <summary>
		/// Convenience function to directly insert an objects into a undo stack 
		/// </summary>
		/// <param name="obj">Object to be stored</param>
		/// <param name="stack">Stack that stors the obj</param>
		public void AddOneElement(BaseObject obj, System.Collections.Stack stack)
		{
			stack.Push(obj);
		}
		/// <summary>
		/// Convenience function to directly insert an guid into a undo stack 
		/// </summary>
		/// <param name="guid">Guid to be stored</param>
		/// <param name="stack">Stack that stors the obj</param>
		public void AddOneElement(System.Guid guid, System.Collections.Stack stack)
		{
			stack.Push(guid);
		}
		#endregion
	}	// End of class UndoRedoEntry
}
