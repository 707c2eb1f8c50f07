/*
 * Keeps element trees consistent when objects are inserted into or removed from a document. The
 * pre-change handlers call RebuildElements, which takes the tree elements out of ResultList1 and
 * splits them into elements to detach (ResultList2) and owners whose trees must be rebuilt
 * (ResultList3). The post-change handlers then remove the owners' trees, detach or reattach each
 * element from its parent, record it for undo on removal, and finally rebuild each owner's tree
 * and put it back on its foil. A further handler adds the opening and roof panel pages to a chunk
 * edit dialog.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

namespace Torvolio.CaltaRa
{
    public sealed partial class AECManager
    {
        /// <summary>
        /// Members carry explicit numbers, so reordering them keeps each member's numeric value.
        /// </summary>
        public enum ClipObjectType
        {
            Roof = 0,
            Ceiling = 1,
            Wall = 2,
            Bearer = 3,
            Chimney = 4,
            Support = 5,
        }

        #region Event Handling

        private sealed partial class AECManagerDocumentHandling
        {
            /// <summary>
            /// Works in place on the three lists. E.g. with ResultList1 = {A, B, X}, where A and B
            /// are tree elements, B is collected by the parent search, and A's tree names R as its
            /// rebuild element, the result is ResultList1 = {X}, ResultList2 = {A}, ResultList3 =
            /// {R}.
            /// </summary>
            private static void RebuildElements(object sender,
                BaseObjectCollList resultList1, BaseObjectCollList resultList2,
                BaseObjectCollList resultList3, bool insert)
            {
                // Null or single-object lists are skipped, and ResultList2 and ResultList3 are
                // left as they were, not cleared.
                if (resultList1 == null || resultList1.Count <= 1)
                {
                    return;
                }

                resultList2.Clear();
                resultList3.Clear();

                var treeElements = new BaseObjectCollList();
                var parents = new BaseObjectCollList();
                var elementsToRebuild = new BaseObjectCollList();
                // On removal, everything originally in ResultList1 is excluded from rebuilding,
                // copied before the tree elements are taken out; on insert nothing is excluded.
                var notToRebuildElements = insert ? new BaseObjectCollList() : new BaseObjectCollList(resultList1);

                foreach (BaseObject baseObj in resultList1)
                {
                    var elem = baseObj as AECElement;
                    if (elem is { IsTreeElement: true, IsPartOfTree: true })
                    {
                        treeElements.Add(elem);
                    }
                }

                // ResultList2 and ResultList3 are already cleared here, so a batch without tree
                // elements ends with both empty.
                if (treeElements.Count == 0)
                {
                    return;
                }

                // remove first all elements to rebuild from the result list 1
                // otherwise they will be interpreted as elements, and not as references in this elementtrees
                foreach (BaseObject elem in treeElements)
                {
                    resultList1.Remove(elem);
                }

                // find all elements which are children of an element to update
                foreach (AECElement elem1 in treeElements)
                {
                    // Every ordered pair is checked, including an element with itself, so the cost
                    // is quadratic. An element is collected when FindParent, called with the other
                    // element, returns an AECElement other than itself.
                    foreach (AECElement elem22 in treeElements)
                    {
                        var parentElem = elem22.FindParent(elem1) as AECElement;
                        if (parentElem != null && !parentElem.Equals(elem22) &&
                            parents.IndexOf(elem22) < 0)
                        {
                            parents.Add(elem22);
                        }
                    }
                }

                // Collected elements are neither put into ResultList2 nor asked for a rebuild
                // element.
                foreach (BaseObject parent in parents)
                {
                    treeElements.Remove(parent);
                }

                foreach (AECElement aecElement in treeElements)
                {
                    // The tree is asked with reason Removed for both insert and removal; a null or
                    // non-AECElement result schedules nothing.
                    if (aecElement.Tree.GetRebuildElement(TreeMutationReason.Removed) is AECElement elem2)
                    {
                        if (!aecElement.Equals(elem2))
                        {
                            if (!elementsToRebuild.Contains(elem2) && !notToRebuildElements.Contains(elem2))
                            {
                                elementsToRebuild.Add(elem2);
                            }
                        }
                        else
                        {
                            // When the element is itself its tree's rebuild element, its parent is
                            // scheduled instead, if it has one that is not excluded.
                            if (aecElement.Parent != null &&
                                !notToRebuildElements.Contains(aecElement.Parent) &&
                                !elementsToRebuild.Contains(aecElement.Parent))
                            {
                                elementsToRebuild.Add(aecElement.Parent);
                            }
                        }
                    }
                }

                resultList2.AddRange(treeElements);
                resultList3.AddRange(elementsToRebuild);
            }

            private static void Document_OnRemoveObjects(object sender, RemoveObjectsEventArgs eventArgs)
            {
                // insert is false, so nothing from the removed batch is scheduled for rebuilding.
                RebuildElements(sender,
                    eventArgs.ResultList1, eventArgs.ResultList2,
                    eventArgs.ResultList3, false);
            }

            private static void Document_OnRemovedObjects(object sender, RemoveObjectsEventArgs eventArgs)
            {
                // now reconnect all affected elements after they are removed
                if (eventArgs.ResultList3 != null && eventArgs.ResultList3.Count > 0)
                {
                    // Owners' trees come out of the document first, before any child is detached
                    // or rebuilt.
                    foreach (AECElement element in eventArgs.ResultList3)
                    {
                        element.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                    }
                }

                if (eventArgs.ResultList2 != null && eventArgs.ResultList2.Count > 0)
                {
                    foreach (AECElement element2 in eventArgs.ResultList2)
                    {
                        var element = element2;
                        if (!eventArgs.IsUndo)
                        {
                            // Undo recording happens only outside undo and only while an undo
                            // entry is open.
                            if (element.Document.DocUndoManager.CurrentEntry != null)
                            {
                                element.Document.DocUndoManager.AddElement(element);
                            }
                        }

                        if (element.Parent is AECElement aecElement)
                        {
                            // The child is detached from its parent, then its Parent reference is
                            // set back, so the insert handler can later read the old parent from
                            // the element and reattach it there.
                            aecElement.RemoveChildElement(element, false);
                            element.Parent = aecElement;
                        }
                        else if (element.IsRootOfTree && !eventArgs.ResultList3.Contains(element))
                        {
                            element.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                        }
                    }
                }

                // we have to first remove all elements from other elements
                // before we can rebuild the elements
                if (eventArgs.ResultList3 != null && eventArgs.ResultList3.Count > 0)
                {
                    foreach (AECElement element in eventArgs.ResultList3)
                    {
                        if (element is IAECTreeElement treeElement)
                        {
                            var data = element.GetUpdateData(TreeMutationReason.Removed);

                            treeElement.RebuildTree(element, data);
                            // set the update data
                            var foilRef = element.Document.FindBaseObjectByGuid(element.FoilGuid) as BFoil;
                            element.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foilRef, true);
                        }
                    }
                }
            }

            private static void Document_OnInsertObjects(object sender, InsertObjectsEventArgs eventArgs)
            {
                // create a list with all elements that references one of the inserted objects (result list 1)
                // before they get inserted
                RebuildElements(sender,
                    eventArgs.ResultList1, eventArgs.ResultList2,
                    eventArgs.ResultList3, true);
            }

            private static void Document_OnInsertedObjects(object sender, InsertObjectsEventArgs eventArgs)
            {
                // Index-aligned with ResultList2: the old parent of each element, or null, sits at
                // the same index, which the reattach loop below relies on.
                var oldParents = new List<AECElement>();
                if (eventArgs.ResultList2 is { Count: > 0 })
                {
                    foreach (BaseObject element in eventArgs.ResultList2)
                    {
                        if (((AECElement)element).Parent is AECElement aecElement)
                        {
                            if (aecElement.Foil == null)
                            {
                                // A parent without a foil is replaced by the document object with
                                // the same ObjectGuid; if none is found, null is stored and the
                                // element is treated as parentless.
                                aecElement = aecElement.Document.FindBaseObjectByGuid(aecElement.ObjectGuid) as AECElement;
                            }

                            oldParents.Add(aecElement);
                        }
                        else
                        {
                            Trace.Write("Document_OnInsertedObjects: parent object form Resultlist2 is null");
                            // Null keeps the index alignment for an element without an AECElement
                            // parent.
                            oldParents.Add(null);
                        }
                    }
                }

                if (eventArgs.ResultList3 is { Count: > 0 })
                {
                    foreach (AECElement element in eventArgs.ResultList3)
                    {
                        element.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                    }
                }

                if (eventArgs.ResultList2 is { Count: > 0 })
                {
                    for (var i = 0; i < eventArgs.ResultList2.Count; i++)
                    {
                        var element = eventArgs.ResultList2[i] as AECElement;
                        var oldParent = oldParents[i];

                        if (oldParent != null)
                        {
                            // The child goes back under its old parent before any owner tree is
                            // rebuilt, and the parent's delegates are reinitialised with reason
                            // Inserted.
                            oldParent.AddChildElement(element, false);
                            oldParent.InitDelegates(TreeMutationReason.Inserted);
                        }
                        else if (eventArgs.ResultList3 != null && element is { IsRootOfTree: true } &&
                                 !eventArgs.ResultList3.Contains(element))
                        {
                            // element needs a tree and it was not already inserted by a parent element insert procedure
                            var foilRef = element.Foil;
                            // A root element without a foil is left without a tree.
                            if (foilRef != null)
                            {
                                element.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foilRef, true);
                            }
                        }
                    }
                }

                // we have to first remove all elements from other elements
                // before we can rebuild the elements
                if (eventArgs.ResultList3 != null && eventArgs.ResultList3.Count > 0)
                {
                    foreach (AECElement element in eventArgs.ResultList3)
                    {
                        if (element is IAECTreeElement treeElement)
                        {
                            // Unlike the removal path, the update data returned here is discarded
                            // and RebuildTree gets null.
                            element.GetUpdateData(TreeMutationReason.Removed);
                            treeElement.RebuildTree(element, null);
                            var foilRef = element.Document.FindBaseObjectByGuid(element.FoilGuid) as BFoil;
                            element.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foilRef, true);
                        }
                    }
                }
            }

            private static void Document_OnModifiedState(object sender, EventArgs eventArgs)
            {
                // Senders other than a ChunkEditDialog are ignored; for a dialog, both element
                // chunk pages are added on each call.
                if (sender is not ChunkEditDialog dialog)
                {
                    return;
                }

                // Page for Element chunks
                dialog.AddChunkDataPage(new OpeningElementChunkPage(dialog));
                dialog.AddChunkDataPage(new RoofPanelChunkPage(dialog));
            }
        }

        #endregion
    }
}
