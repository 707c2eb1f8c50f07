using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.UndoRedo
{
    /**********************************************************************/

    /// <summary>
	/// An UndoManager manages two stacks of UndoRedoEntries, an Undo stack and a Redo stack
	/// </summary>
    public class UndoManager
	{
		/// <summary>
		/// An undo event is defined by:
		///		- Inserted (one or more objects are inserted into the document base)
		///		- Deleted (one or more objects are deleted from the document base)
		///		- GroupObjects (one or more objects are merged into a BGroup base object)
		///		- UngroupObjects (one or more objects are deleted from a BGroup base object)
		///		- Replace (one or more objects are replaced)
		///		- MaterialDropped (one or more objects receive a replaced material)
		///		- TextureDropped (one or more objects receive a replaced texture)
		///		- Moved (one or more objects are moved)
		///		- Rotated (one or more objects are rotated)
		///		- Mirrored (one or more objects are mirrored)
		///		- Transformed (one or more objects are transformed)
		///		- Resized (one or object is resized)
		/// </summary>
		public enum UndoType
		{
			/// <summary>
			/// Element(s) were inserted
			/// </summary>
			Inserted,
			/// <summary>
			/// This marks an undo event as deletion, an undo therefore represents an insertion
			/// </summary>
			Deleted,
			/// <summary>
			/// This marks an undo event as a grouping, an undo therefore represents the ungrouping
			/// </summary>
			GroupObjects,
			/// <summary>
			/// This marks an undo event as an ungrouping, an undo therefore represents the grouping
			/// </summary>
			UngroupObjects,
			/// <summary>
			/// This marks an undo event as a replacement, an undo therefore represents a reinsertion
			/// </summary>
			Changed,
			/// <summary>
			/// This marks an undo event as a full replacement of an mobile hose base object
			/// </summary>
			Replace,
			/// <summary>
			/// This marks an undo event as the replacement of a material from the texture library onto an object
			/// </summary>
			MaterialDropped,
			/// <summary>
			/// This marks an undo event as the replacement of a texture from the texture library onto an object
			/// </summary>
			TextureDropped,
			/// <summary>
			/// This marks an undo event as a movement
			/// </summary>
			Moved,
			/// <summary>
			/// This marks an undo event as a rotation
			/// </summary>
			Rotated,
			/// <summary>
			/// This marks an undo event as a reflection
			/// </summary>
			Mirrored,
			/// <summary>
			/// This marks an undo event as a transformation (scaling + moving)
			/// </summary>
			Transformed,
			/// <summary>
			/// This marks an undo event as resize
			/// </summary>
			Resized,
			// named by the callers that open undo entries, each its own (an entry is replayed as the kind KindOf gives)
			Add, Additive, AddObject, CreateNewObjects, Delete, DeleteAElement, DeleteBObject, Deletion, Edit,
			Element, Enclosed, eRegisterExecution, eRestoreElement, eTransformed, GeometryModification, grouping,
			Insert, InsertAElement, Insertion, Modification, Modified, ModifyObject, Move, None, none,
			Normal, NormalUndo, normalUndoEntry, Object, ObjectCreation, ObjectRedim, PropertyChange, Remove, Replay, Reshape,
			SingleCommand, Standard, Transform, treeList, TreeMutation, UndoRedo, Update, User, UserData,
			UTUpdateObjects, WriteAccessOpened, CHANGE,
			/// <summary>The wall removal (060 CaltaRa/AECManager.FoilCopyAndWallClipping.cs:699) tests the current entry for (UndoType)4, Changed, where its twin for strip foundations (AECManager.WallFoundationAndBearerJoins.cs:354) tests Modify, before the same DeleteWall(wall, !isUndoing).</summary>
			Modify = Changed,
			/// <summary>The twin copies of ToolPlaceProfile (060 Torvolio/CaltaRa/Elements/Profile/ToolPlaceProfile.cs:83 and Brivelin/CyAEC/Elements/Profile/ToolPlaceProfile.cs:109) open the same entry before inserting the placed profile, one as SingleCommand, the other as Undo.</summary>
			Undo = SingleCommand,
		}

		/// <summary>
		/// The kind an entry opened under a caller's name is replayed as: the objects that the callers add
		/// to it are inserted, deleted, changed, moved, transformed or grouped ones.
		/// </summary>
		public static UndoType KindOf(UndoType type)
		{
			switch (type)
			{
				case UndoType.Add: case UndoType.AddObject: case UndoType.CreateNewObjects: case UndoType.Insert:
				case UndoType.InsertAElement: case UndoType.Insertion: case UndoType.None: case UndoType.none:
				case UndoType.Normal: case UndoType.NormalUndo: case UndoType.ObjectCreation: case UndoType.Replay: case UndoType.treeList:
				case UndoType.SingleCommand: case UndoType.Standard: case UndoType.User:
					return UndoType.Inserted;
				case UndoType.Delete: case UndoType.DeleteAElement: case UndoType.DeleteBObject: case UndoType.Deletion:
				case UndoType.eRestoreElement: case UndoType.Enclosed: case UndoType.Remove: case UndoType.UndoRedo:
					return UndoType.Deleted;
				case UndoType.Additive: case UndoType.Edit: case UndoType.Element:
				case UndoType.eRegisterExecution: case UndoType.GeometryModification: case UndoType.Modification:
				case UndoType.Modified: case UndoType.ModifyObject: case UndoType.normalUndoEntry:
				case UndoType.Object: case UndoType.ObjectRedim: case UndoType.PropertyChange: case UndoType.Reshape:
				case UndoType.TreeMutation: case UndoType.Update:
				case UndoType.UserData: case UndoType.UTUpdateObjects: case UndoType.WriteAccessOpened: case UndoType.CHANGE:
					return UndoType.Changed;
				case UndoType.grouping:
					return UndoType.GroupObjects;
				case UndoType.Move:
					return UndoType.Moved;
				case UndoType.eTransformed: case UndoType.Transform:
					return UndoType.Transformed;
				default:
					return type;
			}
		}
		
		#region Members
        /// <summary>
        /// The manager only reads this through the Document property and for modification status
        /// updates; UndoRedoEntry uses it to perform the actual undo or redo operations.
        /// </summary>
        private Document document;
        /// <summary>
        /// Non-generic stack of UndoRedoEntry objects; the top is the most recent step and matches
        /// index 0 of the undo list box.
        /// </summary>
        private Stack UndoStack;
        /// <summary>
        /// Filled only by Undo and emptied when a new step is recorded after an undo; the top
        /// matches index 0 of the redo list box.
        /// </summary>
        private Stack RedoStack;

		// The current entry that is in the process of being filled
		private UndoRedoEntry currentEntry;
		// The number of steps that are stored
		private int undoDepth = 0;
		#endregion
		
		#region Constructors
		/// <summary>
		/// Constructor for the undo manager
		/// </summary>
		public UndoManager(Document doc)
		{
            document = doc;
			// Create a new stack for the undo list
			UndoStack = new Stack();
			// Create a new stack for the redo list
			RedoStack = new Stack();
		   
			// No current entry
            currentEntry = null;
			 
			// Setup the unlimited undo depth 
			undoDepth = 0;
		}

		/// <summary>
		/// Constructor for the undo manager allowing to restrict the undo depth
		/// </summary>
		/// <param name="doc">Refering document</param>
		/// <param name="maxCnt">Maximal count of possible undo steps</param>
		public UndoManager(Document doc, int maxCnt) : this(doc)
		{
			// Setup the undo depth
			undoDepth = maxCnt;
		}
		#endregion

		#region Properties
        public Document Document
        {
            get { return document; }
        }

		/// <summary>
		/// The current undo/redo entry that is in between Open/Close
		/// </summary>
		public UndoRedoEntry CurrentEntry
		{
			get { return currentEntry; }
		}

		/// <summary>
		/// True while Undo or Redo replays an entry, so handlers of the objects it inserts and
		/// removes can tell a replay from a user's edit.
		/// </summary>
		public bool IsReplaying
		{
			get { return isReplaying; }
		}
		#endregion

		#region Control functions
		/// <summary>
		/// Activates the undo manager for recording, the undo/redo lists are also updated
		/// </summary>
		public void Activate()
		{
            Application.ClearUndoListBox();
            Application.ClearRedoListBox();

            if (UndoStack.Count > 0)
            {
                // Stack.CopyTo writes the top of the stack at index 0, so walking the copy from
                // the end adds the oldest entry first and the newest last.
                Array arr = Array.CreateInstance(typeof(object), UndoStack.Count);
                UndoStack.CopyTo(arr, 0);
                for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                {
                    Application.AddToUndoListBox(((UndoRedoEntry)arr.GetValue(i)).Description);
                }
            }
            if (RedoStack.Count > 0)
            {
                Array arr = Array.CreateInstance(typeof(object), RedoStack.Count);
                RedoStack.CopyTo(arr, 0);
                for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                {
                    Application.AddToRedoListBox(((UndoRedoEntry)arr.GetValue(i)).Description);
                }
            }
        }

		/// <summary>
		/// Deactivates the undo manager for recording
		/// </summary>
		public void Deactivate()
		{
            // Only the list boxes are cleared; both stacks keep their entries so a later Activate
            // can show them again.
            Application.ClearUndoListBox();
            Application.ClearRedoListBox();
		}

		/// <summary>
		/// Clears both stacks
		/// </summary>
		public void ClearStacks()
		{
            // Each entry is cleared before the stacks are emptied so the entries drop their
            // references to stored objects.
            System.Collections.IEnumerator Enum = UndoStack.GetEnumerator();

			while(Enum.MoveNext())
			{
				(Enum.Current as UndoRedoEntry).Clear();
			}

			Enum = RedoStack.GetEnumerator();
			while(Enum.MoveNext())
			{
				(Enum.Current as UndoRedoEntry).Clear();
			}

			UndoStack.Clear();
			RedoStack.Clear();
		}
		#endregion
 
		#region Entry functions
		/// <summary>
		/// Opens/Creates a single UndoRedoEntry 
		/// </summary>
		/// <param name="type">Type of entry to create (=description)</param>
		/// <param name="desc">Description text</param>
		/// <returns>TRUE, if successful, FALSE otherwise</returns>
		public bool OpenEntry(UndoType type, string desc, object data, bool addUndoTypeText)
		{
			type = KindOf(type);
			// First clean possible old entry
            if (currentEntry != null)
            {
                // An entry left open without CloseEntry is discarded here; its elements are never
                // pushed onto the undo stack.
                currentEntry.Clear();
                currentEntry = null;
            }

			if (desc == null || desc.Length == 0)
			{
                // An empty or null description falls back to a generic resource string, and the
                // type text below is appended to it.
                desc = ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1369_Undo);
			}

			if (addUndoTypeText)
			{
				switch (type)
				{
					case UndoType.Changed:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1303_Changing);
						break;
                    case UndoType.Deleted:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1321_Deleting);
						break;
                    case UndoType.Inserted:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1339_Inserting);
						break;
                    case UndoType.Moved:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1363_Moving);
						break;
                    case UndoType.Resized:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1351_Resizing);
						break;
                    case UndoType.Rotated:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1357_Rotating);
						break;
                    case UndoType.Mirrored:
                        // Mirrored and Transformed reuse the rotating text, so these three types
                        // show the same suffix in the list box.
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1357_Rotating);
						break;
                    case UndoType.Transformed:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1357_Rotating);
						break;
                    case UndoType.MaterialDropped:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1381_MaterialDropped);
						break;
                    case UndoType.TextureDropped:
                        desc += ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1381_TextureDropped);
						break;
				}
			}
            
            currentEntry = new UndoRedoEntry(this, type, desc, data);
            // A constructor never returns null, so this branch cannot be taken and the method
            // always returns true.
            if (currentEntry == null)
            {
                return false;
            }
			return true;
		}

		public bool OpenEntry(UndoType type, string desc, object data)
		{
			return this.OpenEntry(type, desc, data, true);
		}

		public bool OpenEntry(UndoType type, string desc)
		{
			return this.OpenEntry(type, desc, null);
		}

		/// <summary>
		/// Adds one UndoRedoElement to the current entry, depending on the undo type of the entry 
		/// the relevant information about the object is stored accordingly
		/// </summary>
		/// <param name="obj">Object for which to store the relevant information</param>
		/// <returns>TRUE, if successful, FALSE otherwise</returns>
		public bool AddElement(BaseObject obj)
		{
			// First check whether or not an entry has been filled
			if (currentEntry == null)
			{
				// With no open entry the element is dropped and false is returned; the throw below
				// is therefore never reached.
				return false;
			}

			// If there's no entry opened then throw an exception
			if (currentEntry == null)
			{
				throw new BaseInvalidOperationException(string.Format(ResourceHelper.GetString(Torvolio.CyGUI.Res.String.IDS_1312_CurrentEntryIsNull), Torvolio.CyGUI.Res.String.IDS_1312_CurrentEntryIsNull));
			}

			// If the entry is to store a deletion then make additional backups
			if(currentEntry.TheType == UndoType.Deleted)
			{
				// Delete all undo entries containing a reference to the matching entry
				DeleteAllReferencedUndoEntries(obj);
			}

			// Store the element to the current entry
			currentEntry.AddElement(obj);
			
			// The first element recorded after an undo starts a new branch of history, so every
			// remaining redo step is discarded.
			if(isJustUndone == true)
			{
				DeleteAllRedoEntries();
			}
			// Reset the flag
			isJustUndone = false;

			return true;
		}

		/// <summary>
		/// Closes an UndoRedoEntry and adds it to the undo stack. If the stack is full, the oldest entry is deleted.
		/// </summary>
		public void CloseEntry()
		{
			// Nothing to do if no entry has been recorded or if the entry doesn't contain any element
            if (currentEntry == null || currentEntry.ObjStack.Count == 0)
            {
                // An entry with no elements is dropped without touching the stacks, the list box
                // or the modification status.
                currentEntry = null;
                return;
            }

			// If the undo stack is full then delete the oldest entry
			if (IsStackFull(UndoStack))
			{
				// At the depth limit the bottom entry is removed before pushing, so the stack
				// never holds more than undoDepth entries when a limit is set.
				DeleteOldestUndoEntry(UndoStack, true);
			}

			// Now push the entry onto the stack
			UndoStack.Push(currentEntry);
            // The list box is filled in the same order as the stack, so its index 0 stays in step
            // with the top of the stack.
            Application.AddToUndoListBox(currentEntry.Description);

			// Clear the current entry variable so that a new entry can be created
			currentEntry = null;
            if (document != null)
            {
                document.SetDirtyFlag(true);
            }
		}

		/// <summary>
		/// Convenience function: Creates a new undo entry, adds an element to it and closes it.
		/// </summary>
		/// <param name="type">Type of undo event</param>
		/// <param name="obj">Elemet to store</param>
		/// <returns>TRUE, if operation was successful, FALSE otherwise</returns>
		public bool AddOneEntry(UndoType type, BaseObject obj)
		{
			// Dereferences obj before any checks, so a null obj throws here instead of returning
			// false.
			return AddOneEntry(type, obj, obj.GetTypeName(Torvolio.CyGUI.Base.TypeNameCase.Singular));
		}

		/// <summary>
		/// Convenience function: Creates a new undo entry, adds an element to it and closes it.
		/// </summary>
		/// <param name="type">Type of undo event</param>
		/// <param name="obj">Elemet to store</param>
		/// <param name="desc">Description for the undo entry</param>
		/// <returns>TRUE, if operation was successful, FALSE otherwise</returns>
		public bool AddOneEntry(UndoType type, BaseObject obj, string desc)
		{
			if (!this.OpenEntry(type, desc))
			{
				return false;
			}
			// If AddElement fails the entry stays open; the next OpenEntry clears it.
			if (!this.AddElement(obj))
			{
				return false;
			}
			this.CloseEntry();
			return true;
		}

		/// <summary>
		/// Cancels recording the current undo redo entry without storing it to one of the stacks
		/// </summary>
		/// <returns>TRUE, if successful, FALSE otherwise</returns>
		public bool ClearElements()
		{
			// Nothing to clear
			if (this.currentEntry == null)
			{
				return false;
			}
			// The entry stays current but empty, so a later CloseEntry discards it instead of
			// pushing it.
			this.currentEntry.Clear();

			return true;
		}

		/// <summary>
		/// Removes one undo entry from the stacks, used to remove undo entries after inserting a new objects fails
		/// </summary>
		public void RemoveOneEntry()
        {
            // Pops without checking the count, so calling this on an empty undo stack throws
            // InvalidOperationException.
            Application.RemoveFromUndoListBox(0);
            ((UndoRedoEntry)UndoStack.Pop()).Clear();
		}

		/// <summary>
		/// Removes a number of undo entries from the stacks, used to remove undo entries after inserting a new objects fails
		/// </summary>
		public void RemoveEntries(int cnt)
		{
			for(int i=0;i<cnt;i++)
			{
				RemoveOneEntry();
			}
		}
		#endregion

		#region Undo/Redo functions
		/// <summary>
		/// Does an undo for the first undo + redo entries
		/// </summary>
		public void Undo()
		{
			if (this.CanDoUndo())
			{
                // Pop the current undo entry
                currentEntry = (UndoRedoEntry)UndoStack.Pop();
                Application.RemoveFromUndoListBox(0);
				// The reverse step swaps Inserted and Deleted; every other type keeps its type,
				// because Data tells the entry which direction to apply.
				UndoType s = currentEntry.TheType;
				if (currentEntry.TheType == UndoType.Inserted)
				{
					s = UndoType.Deleted;
				}
				if (currentEntry.TheType == UndoType.Deleted)
				{
					s = UndoType.Inserted;
				}
                UndoRedoEntry entry = new UndoRedoEntry(this, s, currentEntry.Description, currentEntry.Data);

                // For most types the new entry receives the two stacks swapped, so what was the
                // clone side becomes the object side of the reverse step.
                Stack stack = entry.ClonedObjStack;
                Stack clonedStack = entry.ObjStack;

                // Inserted and Deleted keep the stacks in their original places because the type
                // itself has already been swapped.
                if (currentEntry.TheType == UndoType.Deleted || currentEntry.TheType == UndoType.Inserted)
                {
                    stack = entry.ObjStack;
                    clonedStack = entry.ClonedObjStack;
                }

                if (currentEntry.TheType == UndoType.MaterialDropped ||
                    currentEntry.TheType == UndoType.TextureDropped)
                {
                    // CopyTo puts the top first, so walking from the end pushes the bottom first
                    // and keeps the original stack order in the new entry.
                    Array arr = Array.CreateInstance(typeof(object), currentEntry.ObjStack.Count);
                    currentEntry.ObjStack.CopyTo(arr, 0);
                    for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject obj = arr.GetValue(i) as BaseObject;
                        // References are detached from the current objects before the snapshot, so
                        // the clone pushed below carries the state as it was before the undo.
                        obj.DetachReferences();
                        entry.AddOneElement((BaseObject)obj.CloneUndo(), stack);
                    }

                    Array arr2 = Array.CreateInstance(typeof(object), currentEntry.ClonedObjStack.Count);
                    currentEntry.ClonedObjStack.CopyTo(arr2, 0);
                    for (int i = arr2.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject undoObj = arr2.GetValue(i) as BaseObject;
                        entry.AddOneElement(undoObj, clonedStack);
                    }
                }
                else if (currentEntry.TheType < UndoType.MaterialDropped) // All in the scene have an undo element in the first stack
                {
                    Array arr = Array.CreateInstance(typeof(object), currentEntry.ObjStack.Count);
                    currentEntry.ObjStack.CopyTo(arr, 0);
                    for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject obj = arr.GetValue(i) as BaseObject;
                        entry.AddOneElement(obj, stack);
                    }

                    Array arr2 = Array.CreateInstance(typeof(object), currentEntry.ClonedObjStack.Count);
                    currentEntry.ClonedObjStack.CopyTo(arr2, 0);
                    for (int i = arr2.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject undoObj = arr2.GetValue(i) as BaseObject;
                        entry.AddOneElement(undoObj, clonedStack);
                    }
                }
                else
                {
                    Array arr = Array.CreateInstance(typeof(object), currentEntry.ObjStack.Count);
                    currentEntry.ObjStack.CopyTo(arr, 0);

                    // Only the clone stack is read; both stacks hold the same Guid per element, so
                    // the same Guid is pushed to both sides.
                    Array newIDs = Array.CreateInstance(typeof(object), currentEntry.ClonedObjStack.Count);
                    currentEntry.ClonedObjStack.CopyTo(newIDs, 0);

                    for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                    {
                        Guid id = (Guid)newIDs.GetValue(i);
                        entry.AddOneElement(id, stack);
                        entry.AddOneElement(id, clonedStack);
                    }
                }

				// If the redo stack is already full then delete the old redo entries
				if (IsStackFull(RedoStack))
				{
					// The oldest redo step is dropped so the redo stack stays within the same
					// depth limit as the undo stack.
					DeleteOldestUndoEntry(RedoStack, false);
				}
				
				// Now store the (new redo entry) to the redo stack
                RedoStack.Push(entry);
                Application.AddToRedoListBox(entry.Description);

                // Do the actual undo operation
                isReplaying = true;
                BaseObjectCollList affectedObjs;
                try { affectedObjs = currentEntry.UndoRedo(true); } finally { isReplaying = false; }
                new UndoRedoData(currentEntry, true).Notify(document);

				// Now clean up the original entry
				currentEntry.Clear();
				currentEntry = null;
                Application.MDIParent.UpdateModificationHowButtons(true);


                // Entries still on the undo stack may hold objects that this undo replaced; they
                // are swapped for the new instances matched by Guid.
                ChangeOjbectsOnStack(UndoStack, affectedObjs);

                if (document != null)
                {
                    document.SetDirtyFlag(true);
                }
                
				// Marks that the next recorded element must discard the redo stack; Redo leaves
				// this flag as it is.
				isJustUndone = true;			
			}
		}
		/// <summary>
		/// Does an redo for the first undo + redo entries
		/// </summary>
		public void Redo()
		{
			if (this.CanDoRedo())
			{
                // Pop the current redo entry
                currentEntry = (UndoRedoEntry)RedoStack.Pop();
                Application.RemoveFromRedoListBox(0);
				UndoType s = currentEntry.TheType;
				if (currentEntry.TheType == UndoType.Inserted)
				{
					s = UndoType.Deleted;
				}
				if (currentEntry.TheType == UndoType.Deleted)
				{
					s = UndoType.Inserted;
				}
                UndoRedoEntry entry = new UndoRedoEntry(this, s, currentEntry.Description, currentEntry.Data);

                Stack stack = entry.ClonedObjStack;
                Stack clonedStack = entry.ObjStack;

                if (currentEntry.TheType == UndoType.Deleted || currentEntry.TheType == UndoType.Inserted)
                {
                    stack = entry.ObjStack;
                    clonedStack = entry.ClonedObjStack;
                }


                if (currentEntry.TheType == UndoType.MaterialDropped ||
                    currentEntry.TheType == UndoType.TextureDropped)
                {
                    Array arr = Array.CreateInstance(typeof(object), currentEntry.ObjStack.Count);
                    currentEntry.ObjStack.CopyTo(arr, 0);
                    for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject obj = arr.GetValue(i) as BaseObject;
                        // The Redo counterpart of the detach in Undo, so references are restored
                        // before the cloned snapshot is taken.
                        obj.ReAttachReferences();
                        entry.AddOneElement((BaseObject)obj.CloneUndo(), stack);
                    }

                    Array arr2 = Array.CreateInstance(typeof(object), currentEntry.ClonedObjStack.Count);
                    currentEntry.ClonedObjStack.CopyTo(arr2, 0);
                    for (int i = arr2.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject redoObj = arr2.GetValue(i) as BaseObject;
                        entry.AddOneElement(redoObj, clonedStack);
                    }
                }
                else if (currentEntry.TheType < UndoType.MaterialDropped) // All in the scene have an undo element in the first stack
                {
                    Array arr = Array.CreateInstance(typeof(object), currentEntry.ObjStack.Count);
                    currentEntry.ObjStack.CopyTo(arr, 0);
                    for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject obj = arr.GetValue(i) as BaseObject;
                        entry.AddOneElement(obj, stack);
                    }

                    Array arr2 = Array.CreateInstance(typeof(object), currentEntry.ClonedObjStack.Count);
                    currentEntry.ClonedObjStack.CopyTo(arr2, 0);
                    for (int i = arr2.GetLength(0) - 1; i >= 0; i--)
                    {
                        BaseObject redoObj = arr2.GetValue(i) as BaseObject;
                        entry.AddOneElement(redoObj, clonedStack);
                    }
                }
                else
                {
                    Array arr = Array.CreateInstance(typeof(object), currentEntry.ObjStack.Count);
                    currentEntry.ObjStack.CopyTo(arr, 0);

                    Array newIDs = Array.CreateInstance(typeof(object), currentEntry.ClonedObjStack.Count);
                    currentEntry.ClonedObjStack.CopyTo(newIDs, 0);

                    for (int i = arr.GetLength(0) - 1; i >= 0; i--)
                    {
                        Guid id = (Guid)newIDs.GetValue(i);
                        entry.AddOneElement(id, stack);
                        entry.AddOneElement(id, clonedStack);
                    }
                }

				// If the undo stack is already full then delete the old undo entry

				if (IsStackFull(UndoStack))
				{
					DeleteOldestUndoEntry(UndoStack, true);
				}
				
				// Now store the (new undo entry) to the undo stack
                UndoStack.Push(entry);
                Application.AddToUndoListBox(entry.Description);

                // Do the actual redo operation
                isReplaying = true;
                BaseObjectCollList affectedObjs;
                try { affectedObjs = currentEntry.UndoRedo(false); } finally { isReplaying = false; }
                new UndoRedoData(currentEntry, false).Notify(document);

				// Now clean up the original entry
				currentEntry.Clear();
				currentEntry = null;
                Application.MDIParent.UpdateModificationHowButtons(true);

                ChangeOjbectsOnStack(UndoStack, affectedObjs);
                
                if (document != null)
                {
                    document.SetDirtyFlag(true);
                }
            }
		}

		/// <summary>
		/// Checks whether or not an undo can be done
		/// </summary>
		/// <returns>TRUE, if undo can be done, FALSE otherwise</returns>
		public bool CanDoUndo()
		{
            return (UndoStack.Count > 0);
		}
		/// <summary>
		/// Checks whether or not an redo can be done
		/// </summary>
		/// <returns>TRUE, if redo can be done, FALSE otherwise</returns>
		public bool CanDoRedo()
		{
            return (RedoStack.Count > 0);
		}
		#endregion
		#region Private methods
		/// <summary>
		/// Deletes the last undo entry on a given stack
		/// </summary>
		/// <param name="stack">Stack that includes undo entries</param>
		private void DeleteOldestUndoEntry(Stack stack, bool undoRedo)
		{
			// The bottom of the stack is the last element in the CopyTo array, so this index is
			// both the oldest entry and its row in the list box.
			int deleteDex = stack.Count - 1;

			Array arr = Array.CreateInstance(typeof(object), stack.Count);
			stack.CopyTo(arr, 0); 
			stack.Clear();
			
			// Pushing the copies back from index deleteDex - 1 down to 0 rebuilds the stack in its
			// old order, without its bottom entry.
			for (int n = deleteDex - 1; n >= 0; n--)
			{
				stack.Push(arr.GetValue(n) as UndoRedoEntry);
			}

			if( undoRedo == true )
			{
                Application.RemoveFromUndoListBox(deleteDex);
			}else{
                Application.RemoveFromRedoListBox(deleteDex);
			}
		}

		/// <summary>
		/// Checks whether or not the redo depth has already been exceeded. If this is the case then a value of TRUE 
		/// is returned, FALSE otherwise.
		/// </summary>
		/// <param name="stack"> Stack that includes undo entried</param>
		/// <returns>TRUE if the redo depth has been exceeded, FALSE otherwise</returns>
		private bool IsStackFull(Stack stack)
		{
			if(undoDepth > 0)
			{
				// The depth check applies to both stacks; a depth of zero or less means no limit.
				return (stack.Count >= undoDepth);
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Deletes all possible redo entries
		/// </summary>
		private void DeleteAllRedoEntries()
		{
            Array arr = Array.CreateInstance(typeof(object), RedoStack.Count);
            RedoStack.CopyTo(arr, 0); 
            RedoStack.Clear();

            System.Collections.IEnumerator Enum = arr.GetEnumerator();
            while(Enum.MoveNext())
            {
                (Enum.Current as UndoRedoEntry).Clear();
            }
            Application.ClearRedoListBox();
        }

		/// <summary>
		/// Deletes all undo/redo entries that contain an reference to a given object. This is necessary when recording deletion
		/// undo entries as in such entries the information about deleted objects is stored, the undo manager keeps this information
		/// as long as no other change is detected.
		/// </summary>
		/// <param name="obj">obj Object for which to delete any reference</param>
		private void DeleteAllReferencedUndoEntries(BaseObject obj)
		{
            Array arr = Array.CreateInstance(typeof(object), RedoStack.Count);
            RedoStack.CopyTo(arr, 0); 
			// The redo stack is rebuilt from the top down; entries that become empty are dropped
			// and removed from the redo list box.
			RedoStack.Clear();
            
			System.Collections.IEnumerator Enum = arr.GetEnumerator();
			int n=0;
			while(Enum.MoveNext())
			{
				bool bEmpty = false;
                (Enum.Current as UndoRedoEntry).DeleteAllReferencedEntries(obj, out bEmpty);
				if(bEmpty == false)
				{
                    // This pushes the surviving entries in reverse order, so the order of the redo
                    // stack is inverted after every pruning.
                    RedoStack.Push(Enum.Current as UndoRedoEntry);
					n++;
				}
				else
				{
                    // n counts only the entries kept so far, so it gives the current row of this
                    // entry once earlier rows are removed.
                    Application.RemoveFromRedoListBox(n);
				}
			}
		}
		/// <summary>
		/// Change the affected / changed objects after any undo / redo operations so possible following operations like undoing deletion will 
		/// contain the new objects instead of old ones that don't exist any more
		/// </summary>
		/// <param name="stack">Stack of undoredo entried that need to be modified</param>
		/// <param name="affectedObjects">List of new objects / attributes that replace the old values/ changed objects in undo / redo operations</param>
        void ChangeOjbectsOnStack(Stack stack, BaseObjectCollList affectedObjects)
		{
            System.Collections.IEnumerator e = stack.GetEnumerator();
            while (e.MoveNext())
            {
                (e.Current as UndoRedoEntry).ChangeAffectedObjects(affectedObjects);
            }
		}
        #endregion
        private bool isJustUndone = false;
        private bool isReplaying = false;
	}	// End of class UndoManager
}
