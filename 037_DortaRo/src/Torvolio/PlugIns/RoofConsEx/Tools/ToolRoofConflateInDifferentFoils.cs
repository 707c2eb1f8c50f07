/*
 * Merges two roofs chosen by ToolSelectRoofsInDifferentFoils into one roof merge group, with undo
 * support. OnDataReceived hands the first two selected roofs to ConflateRoofFromDifferentFoils.
 * That method finds each roof's merge-group ancestor. With none, it builds a group from clones of
 * both roofs; with exactly one, it clones that group and adds a clone of the other roof. Only
 * after RebuildSurfaces succeeds are the originals put in an undo entry, removed, and replaced by
 * the group, which is always inserted on this tool's foil whatever foils the roofs came from. View
 * managers are disabled throughout and re-enabled in a finally block.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Tools;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa;
using Torvolio.CyCore.Collections;
using System.Runtime.Remoting.Contexts;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Roof;
using DortaRo.Common.Tools.Roof;

namespace Torvolio.PlugIns.RoofConsEx.Tools
{
    public class ToolRoofConflateInDifferentFoils : Tool
    {
        public string statusText = "TODO !";

        public ToolRoofConflateInDifferentFoils(Document doc, BFoil foil, string undoText,
            Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            // Dummy constructor, so that base-class constructor is called
        }

        /// <summary>
        /// Roofs come from resultingObject; when it is not a ToolSelectRoofsInDifferentFoils,
        /// nothing happens. Errors from indexing roofList or merging are logged and swallowed.
        /// </summary>
        public override void OnDataReceived(Tool.Result result)
        {
            base.OnDataReceived(result);
            try
            {
                ToolSelectRoofsInDifferentFoils tool = this.resultingObject as ToolSelectRoofsInDifferentFoils;
                if (tool != null)
                {
                    // The merge result is ignored here; a failed merge leaves only a log entry.
                    ConflateRoofFromDifferentFoils(tool.roofList[0], tool.roofList[1]);
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Returns false only after a caught exception. A failed RebuildSurfaces still returns true
        /// with nothing changed.
        /// </summary>
        private bool ConflateRoofFromDifferentFoils(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof1, FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof2)
        {
            // Temporarily disable ViewMans to avoid concurrency problems...
            bool viewManDisableFlag = base.Document.DisableAllViewMans(ViewManEnableToggleFlags.Visualization);
            try
            {
                // Add one roof to the other. Always in the MergeGroup-container...
                var group1 = roof1.FindParent(typeof(BaseRoofMergeGroup)) as BaseRoofMergeGroup;
                var group2 = roof2.FindParent(typeof(BaseRoofMergeGroup)) as BaseRoofMergeGroup;
                BaseRoofMergeGroup group = null;
                // Both roofs ungrouped: a new group is built from clones, keeping the originals
                // intact until the rebuild succeeds.
                if (group1 == null && group2 == null)
                {
                    // Create new roof from both roofs...
                    var newRoof1 = roof1.CloneWithChildren() as BaseRoofShape;
                    var newRoof2 = roof2.CloneWithChildren() as BaseRoofShape;

                    // The group is placed on roof1's story, even if roof2 sits on another story.
                    group = new BaseRoofMergeGroup(this.Document, roof1.ParentStory);
                    // ORing with 1 sets the lowest bit and leaves the other bits of
                    // IsMergeGroupElement as they were.
                    newRoof1.ShapeProps.IsMergeGroupElement |= 1;
                    newRoof2.ShapeProps.IsMergeGroupElement |= 1;
                    group.AddChildElement(newRoof1, false);
                    group.AddChildElement(newRoof2, false);
                    if (group.RebuildSurfaces(true, true))
                    {
                        this.undoText = ResourceHelper.GetString("strAddRoofToConflateGroup"); ;
                        // Both originals go into one undo entry before they are removed.
                        Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Undo, undoText);
                        Document.DocUndoManager.AddElement(roof1);
                        Document.DocUndoManager.AddElement(roof2);
                        Document.DocUndoManager.CloseEntry();

                        roof1.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                        roof2.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

                        // Unlike ToolRoofConflate, roof windows under the cloned roofs are not
                        // re-parented or rebuilt before the group geometry is built.
                        group.ConstructSolidGeometryEx(true);
                        group.AddUndoEntry(Document.UndoMode.AddElement, UndoManager.UndoType.Normal);

                        // The group goes onto this tool's foil, not onto either roof's own foil.
                        group.InsertTreeToDocument(TreeArgs.defaultTreeArgs, this.foil, true);
                        AECManager.EnableClipping();
                        // roof1 has already been removed from the document when ChangeElement
                        // receives it.
                        AECManager.ChangeElement(roof1, false);
                    }
                }
                else
                {
                    if (group1 != null && group2 != null)
                    {
                        // Both have mergegroups parent. No way!
                    }
                    else
                    {
                        // Only roof1 is grouped: group1 is cloned with its children and a clone of
                        // roof2 is added, so the original group is untouched if the rebuild fails.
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
                                // The old group and roof2 share one undo entry and are removed
                                // only after it is closed.
                                Document.DocUndoManager.AddElement(group1);
                                Document.DocUndoManager.AddElement(roof2);
                                Document.DocUndoManager.CloseEntry();

                                roof2.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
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
                            // Same steps as the branch above with the roles swapped: roof1's clone
                            // joins a clone of group2.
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

                // Also reached when the rebuild fails or both roofs already have groups, since
                // none of these paths throws.
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                // Logging keeps only the stack trace, so the exception message is lost.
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
