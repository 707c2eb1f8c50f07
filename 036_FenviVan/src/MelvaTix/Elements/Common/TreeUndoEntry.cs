using System.Collections.Generic;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;

namespace FenviVan.MelvaTix.Elements.Common
{
    /// <summary>
    /// Arranges opening and closing UndoEntry,
    /// finds parent roots of elements and adds them to undoEntry
    /// </summary>
    public class TreeUndoEntry
    {
        /// <summary>
        /// Elements collect in undoList and reach the undo manager only when CloseEntry runs.
        /// </summary>
        Document undoDoc;
        List<BaseObject> undoList = new List<BaseObject>();
        bool closed = false;

        /// <summary>
        /// Saves Doc to undoDoc and opens new entry for UndoRedo
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="undoType"></param>
        /// <param name="undoText"></param>
        public TreeUndoEntry(Document doc, UndoManager.UndoType undoType, string undoText)
        {
            undoDoc = doc;
            // The entry is opened immediately. Callers must call CloseEntry, otherwise only the
            // finalizer closes it, at a time set by garbage collection.
            undoDoc.DocUndoManager.OpenEntry(undoType, undoText);
        }

        /// <summary>
        /// Destructor closes UndoEntry if there was not called CloseEntry method before
        /// </summary>
        ~TreeUndoEntry()
        {
            if (!closed)
                CloseEntry();
        }

        /// <summary>
        /// Adds undoElement to undoList. If same element is found twice
        /// it is added to list only once
        /// </summary>
        /// <param name="ele"></param>
        public void AddUndoElement(BaseObject ele)
        {
            AECElement aecEle = ele as AECElement;
            if (aecEle != null)
            {
                // An AEC element is replaced by its root, so the whole tree is recorded. Two beams
                // under one root give one list item.
                AECElement parent = aecEle.GetRoot();
                if (parent != null)
                {
                    if (!undoList.Contains(parent))
                        undoList.Add(parent);
                }
                else
                    undoList.Add(aecEle);
            }
            else
                undoList.Add(ele);
        }

        /// <summary>
        /// Adds list of undo elements to undoList
        /// </summary>
        /// <param name="objList"></param>
        public void AddUndoElementList(BaseObjectCollList objList)
        {
            foreach (BaseObject undoElement in objList)
            {
                AddUndoElement(undoElement);
            }
        }

        /// <summary>
        /// Closes UndoEntry. If closed flag is true, 
        /// Method was called earlier and so it is 
        /// ignored and CloseEntry call is not called on undoDoc.DocUndoManager    
        /// </summary>
        public void CloseEntry()
        {
            if (!closed)
            {
                // Elements are handed over in insertion order, just before the entry closes.
                foreach (BaseObject undoElement in undoList)
                {
                    undoDoc.DocUndoManager.AddElement(undoElement);
                }
                undoDoc.DocUndoManager.CloseEntry();
            }
            // Set after closing, so any later call, including the finalizer's, does nothing.
            closed = true;
        }

        /// <summary>
        /// Returns list of undo AECElements
        /// </summary>
        public List<AECElement> AECElementList
        {
            get
            {
                // A new list is built on each access. Objects that are not AECElement are skipped.
                List<AECElement> ret = new List<AECElement>();
                foreach (BaseObject obj in undoList)
                {
                    AECElement aecEle = obj as AECElement;
                    if (aecEle != null)
                        ret.Add(aecEle);
                }
                return ret;
            }
        }
    }
}
