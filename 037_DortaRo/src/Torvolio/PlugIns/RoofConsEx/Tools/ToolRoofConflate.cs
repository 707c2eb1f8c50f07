/*
 * Merges two roofs picked by a selection tool into one roof merge group and records the change for
 * undo. OnDataReceived reads the first two roofs from the ToolSelectRoofs result and passes them
 * to ConflateRoofs. ConflateRoofs looks for a merge-group ancestor of each roof and picks a
 * branch. If neither roof has one, it builds a new group from clones of both roofs. If exactly one
 * has one, it clones that group and adds a clone of the other roof. The document is only changed
 * when RebuildSurfaces succeeds on the new group: the originals are then put in an undo entry,
 * removed, and replaced by the group on this tool's foil, while view managers stay disabled.
 */
using System;
using System.Linq;
using Torvolio.CyCore;

using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.PlugIns;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements.Roof;
using DortaRo.Common.Tools.Roof;

namespace Torvolio.PlugIns.RoofConsEx.Tools
{
    public class ToolRoofConflate : Tool
    {
        public string statusText = "TODO !";

        public ToolRoofConflate(Document doc, BFoil foil, string undoText,
            Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            // Dummy constructor, so that base-class constructor is called
        }

        /// <summary>
        /// The roofs are taken from resultingObject, not from the result argument, and any other
        /// resultingObject type is ignored. Errors from indexing roofList or from ConflateRoofs are
        /// logged by stack trace and not rethrown.
        /// </summary>
        public override void OnDataReceived(Tool.Result result)
        {
            base.OnDataReceived(result);
            try
            {
                ToolSelectRoofs tool = this.resultingObject as ToolSelectRoofs;
                if (tool != null)
                {
                    // The bool from ConflateRoofs is discarded, so a failure shows only in the
                    // log.
                    ConflateRoofs(tool.roofList[0], tool.roofList[1]);
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Returns false only when an exception is caught. It also returns true when
        /// RebuildSurfaces fails and the document is left unchanged.
        /// </summary>
        private bool ConflateRoofs(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof1, FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof2)
        {
            // Temporarily disable ViewMans to avoid concurrency problems...
            bool viewManDisableFlag = base.Document.DisableAllViewMans(ViewManEnableToggleFlags.Visualization);
            try
            {
                // Add one roof to the other. Always in the MergeGroup-container...
                var group1 = roof1.FindParent(typeof(BaseRoofMergeGroup)) as BaseRoofMergeGroup;
                var group2 = roof2.FindParent(typeof(BaseRoofMergeGroup)) as BaseRoofMergeGroup;
                // Stays null unless a branch below builds or clones a group.
                BaseRoofMergeGroup group = null;
                // A null from FindParent for both roofs sends them down the branch that builds a
                // fresh group.
                if (group1 == null && group2 == null)
                {
                    // Create new roof from both roofs...
                    var newRoof1 = roof1.CloneWithChildren() as BaseRoofShape;
                    var newRoof2 = roof2.CloneWithChildren() as BaseRoofShape;

                    // The new group is built on roof1's story, whichever story roof2 is on.
                    group = new BaseRoofMergeGroup(this.Document, roof1.ParentStory);
                    // The |= 1 sets the lowest bit of IsMergeGroupElement and keeps any other bits
                    // already set.
                    newRoof1.ShapeProps.IsMergeGroupElement |= 1;
                    newRoof2.ShapeProps.IsMergeGroupElement |= 1;
                    group.AddChildElement(newRoof1, false);
                    group.AddChildElement(newRoof2, false);
                    if (group.RebuildSurfaces(true, true))
                    {
                        this.undoText = ResourceHelper.GetString("strAddRoofToConflateGroup"); ;
                        // The originals are added to the undo entry before they are removed from
                        // the document below.
                        Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Undo, undoText);
                        Document.DocUndoManager.AddElement(roof1);
                        Document.DocUndoManager.AddElement(roof2);
                        Document.DocUndoManager.CloseEntry();

                        roof1.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                        roof2.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

                        // Each roof window under each grouped roof is re-parented to its roof and
                        // its solid geometry rebuilt between InitializeUpdate and FinalizeUpdate,
                        // with the flag from InitializeUpdate passed back. No other branch does
                        // this.
                        foreach (var r in group.Children.OfType<BaseRoofShape>())
                        {
                            foreach (var o in r.Children.OfType<BaseRoofWindow>())
                            {
                                bool updateFlag = o.InitializeUpdate();
                                o.Parent = r;
                                o.OnParentChanged();
                                o.ConstructSolidGeometry();
                                o.FinalizeUpdate(updateFlag);
                            }
                        }

                        // The group's geometry is built and its own add-element undo entry
                        // recorded before the group is inserted into the document.
                        group.ConstructSolidGeometryEx(true);
                        group.AddUndoEntry(Document.UndoMode.AddElement, UndoManager.UndoType.Normal);

                        group.InsertTreeToDocument(TreeArgs.defaultTreeArgs, this.foil, true);
                        AECManager.EnableClipping();
                        // ChangeElement is given roof1, which was removed from the document above.
                        AECManager.ChangeElement(roof1, false);
                    }
                }
                else
                {
                    if (group1 != null && group2 != null)
                    {
                    }
                    else
                    {
                        // Only roof2 is ungrouped here. group1 is cloned with its children and a
                        // clone of roof2 is added, so group1 itself is not changed unless the
                        // rebuild succeeds.
                        if (group1 != null)
                        {
                            var newRoof2 = roof2.CloneWithChildren() as BaseRoofShape;

                            // Add roof2 to group1
                            newRoof2.ShapeProps.IsMergeGroupElement |= 1;

                            group = group1.CloneWithChildren() as BaseRoofMergeGroup;
                            group.AddChildElement(newRoof2, false);

                            if (group.RebuildSurfaces(true, true))
                            {
                                this.undoText = ResourceHelper.GetString("strAddRoofToConflateGroup"); ;
                                Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Undo, undoText);
                                // The old group and roof2 are recorded together in one undo entry
                                // before both are removed.
                                Document.DocUndoManager.AddElement(group1);
                                Document.DocUndoManager.AddElement(roof2);
                                Document.DocUndoManager.CloseEntry();

                                roof2.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                                // Removing the old group1 takes its member roofs with it; the
                                // cloned group inserted below carries copies of them.
                                group1.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

                                group.ConstructSolidGeometryEx(true);
                                group.AddUndoEntry(Document.UndoMode.AddElement, UndoManager.UndoType.Normal);

                                group.InsertTreeToDocument(TreeArgs.defaultTreeArgs, this.foil, true);
                                AECManager.EnableClipping();
                                AECManager.ChangeElement(roof2, false);
                            }
                        }
                        else if (group2 != null)
                        {
                            // Mirror of the branch above, with the roles swapped: roof1 joins a
                            // clone of group2.
                            var newRoof1 = roof1.CloneWithChildren() as BaseRoofShape;

                            // Add roof1 to group2
                            newRoof1.ShapeProps.IsMergeGroupElement |= 1;

                            group = group2.CloneWithChildren() as BaseRoofMergeGroup;
                            group.AddChildElement(newRoof1, false);

                            if (group.RebuildSurfaces(true, true))
                            {
                                this.undoText = ResourceHelper.GetString("strAddRoofToConflateGroup"); ;
                                Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Undo, undoText);
                                Document.DocUndoManager.AddElement(group2);
                                Document.DocUndoManager.AddElement(roof1);
                                Document.DocUndoManager.CloseEntry();

                                roof1.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                                group2.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

                                group.ConstructSolidGeometryEx(true);
                                group.AddUndoEntry(Document.UndoMode.AddElement, UndoManager.UndoType.Normal);

                                group.InsertTreeToDocument(TreeArgs.defaultTreeArgs, this.foil, true);
                                AECManager.EnableClipping();
                                AECManager.ChangeElement(roof1, false);
                            }
                        }
                    }
                }

                // Reached on success, on a failed rebuild, and when both roofs already have a
                // merge group.
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                // Only the stack trace is logged, not the exception message.
                return false;
            }
            finally
            {
                if (viewManDisableFlag)
                {
                    Document.EnableAllViewMans(true);
                }
            }
        }

    }
}
