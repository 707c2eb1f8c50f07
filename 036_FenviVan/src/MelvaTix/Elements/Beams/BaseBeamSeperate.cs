/*
 * Splits selected beams into separate pieces in one undoable operation, driven by a dialog over a
 * BeamSeperateProperties object. CutObjects shows the dialog and, if no pieces are buffered yet,
 * has the properties cut the beams. It then groups the buffered pieces by the element each came
 * from. It records a delete undo entry for the originals and an insert undo entry for the extra
 * pieces. The first piece of each group takes over the original element, and the other pieces are
 * hung under the original's parent. The element's own solid geometry is the sum of the buffered
 * pieces' solids.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CySolid;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Common;
using static Torvolio.CyMath.Constants;
using FenviVan.MelvaTix.Elements.Beams;
using System.Windows.Forms;

namespace FenviVan.MelvaTix.Elements.Beams
{
    public class BaseBeamSeperate : AECElement
    {
        #region constructors
        /// <summary>
        /// With no document, geometry is built at once from the buffered pieces.
        /// </summary>
        public BaseBeamSeperate(BeamSeperateProperties props)
            : base((Document)null)
        {
            objectProps.Add(props);
            this.ConstructSolidGeometry();
        }
        /// <summary>
        /// With a document, no geometry is built here; CutObjects only uses this instance to show
        /// the dialog and read its properties back.
        /// </summary>
        public BaseBeamSeperate(Document doc, BeamSeperateProperties props)
            : base(doc)
        {
            objectProps.Add(props);
        }
        public BaseBeamSeperate(BaseBeamSeperate source)
            : base(source)
        { }

        #endregion
        #region methods
        public override object Clone()
        {
            return new BaseBeamSeperate(this);
        }
        /// <summary>
        /// Geometry is rebuilt only when the event args or their inner EventArgs are null; any
        /// other applied change leaves the solids as they are.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                this.ConstructSolidGeometry();
            }
        }
        public override object CloneUndo()
        {
            return new BaseBeamSeperate(this);
        }

        /// <summary>
        /// View-manager updates are suspended for the whole run and turned back on in the finally
        /// block, and only if this call is the one that suspended them. Any exception is logged
        /// with just its stack trace and not passed on to the caller.
        /// </summary>
        public static void CutObjects(Tool theTool, BeamSeperateProperties properties)
        {
            Document doc = theTool.Document;

            bool visMode = doc.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
            try
            {
                BaseBeamSeperate seperatedNcBeam = new BaseBeamSeperate(doc, properties);

                if (DialogResult.OK == seperatedNcBeam.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window))
                {
                    BeamSeperateProperties seperatedProperties = seperatedNcBeam.SeperateProps;
                    // Nothing happens when the dialog is confirmed with no objects selected.
                    if (seperatedProperties.Objects.Count > 0)
                    {
                        // The dialog may already have filled the buffer, for example for its
                        // preview; the cut is only run here when the buffer is still empty.
                        if (seperatedProperties.ObjectsBuffer.Count < 1)
                        {
                            // Perform NC-StructCut
                            seperatedProperties.CutBeams();
                        }
                        if (seperatedProperties.ObjectsBuffer.Count > 0)
                        {
                            List<SeperateInfo> arrangeList = new List<SeperateInfo>();

                            // Groups pieces by original element. For a buffer holding pieces A1
                            // and A2 cut from A, and B1 cut from B, the result is two groups, [A1,
                            // A2] and [B1]. Within a group, the first piece keeps the buffer's
                            // order.
                            foreach (SeperatedNcBeam sep in seperatedProperties.ObjectsBuffer)
                            {
                                SeperateInfo found = null;
                                foreach (SeperateInfo seperateInfo in arrangeList)
                                {
                                    if (seperateInfo.list[0].theSeperatedElement.Equals(sep.theSeperatedElement))
                                    {
                                        seperateInfo.list.Add(sep);
                                        found = seperateInfo;
                                    }
                                }
                                if (found == null)
                                {
                                    found = new SeperateInfo();
                                    found.list.Add(sep);
                                    arrangeList.Add(found);
                                }
                            }

                            //remove old Beams/ Create OLD BEAMS UNDO
                            String strSeperate1 = ResourceHelper.GetString("strSeperate") + " 1";
                            // The delete entry takes one element per group: the original beam,
                            // read from the group's first piece.
                            TreeUndoEntry oldTreeUndo = new TreeUndoEntry(doc, UndoManager.UndoType.DeleteAElement, strSeperate1);

                            foreach (SeperateInfo seperateInfo in arrangeList)
                            {
                                if (seperateInfo.list.Count > 0)
                                {
                                    oldTreeUndo.AddUndoElement(seperateInfo.list[0].theSeperatedElement);
                                }
                            }
                            oldTreeUndo.CloseEntry();

                            // Whole trees are taken out of the document through each original's
                            // root, not just the beam itself.
                            foreach (AECElement erase in oldTreeUndo.AECElementList)
                            {
                                AECElement root = erase.GetRoot();
                                if(root != null)
                                    root.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                            }


                            //add new Beams and CHILDREN/ create NEW/CHILD UNDO
                            String strSeperate2 = ResourceHelper.GetString("strSeperate") + " 2";
                            TreeUndoEntry newNcItemUndoEntry = new TreeUndoEntry(doc, UndoManager.UndoType.InsertAElement, strSeperate2);

                            foreach (SeperateInfo seperateInfo in arrangeList)
                            {
                                // Only pieces after the first get an insert entry, since the first
                                // piece reuses the original element. Groups whose original is not
                                // a tree root get no insert entries here.
                                if (seperateInfo.list.Count > 1 && seperateInfo.list[0].theSeperatedElement.IsRootOfTree)
                                {
                                    for (int i = 1; i < seperateInfo.list.Count; i++)
                                    {
                                        newNcItemUndoEntry.AddUndoElement(seperateInfo.list[i].theNewElement);
                                    }
                                }
                            }
                            // Both undo entries are closed before any element below is changed.
                            newNcItemUndoEntry.CloseEntry();

                            



                            foreach (SeperateInfo seperateInfo in arrangeList)
                            {
                                for (int i = 0; i < seperateInfo.list.Count; i++)
                                {
                                    SeperatedNcBeam sep = seperateInfo.list[i];
                                    AECNcNodeElement seperatedItem = sep.theSeperatedElement as AECNcNodeElement;
                                    // The first piece's bough is placed under the root of a new
                                    // NcTree and handed to the original element, which then
                                    // rebuilds its solids. The original object stays in place,
                                    // carrying the first piece's shape.
                                    if (i == 0)
                                    {
                                        //Schutt alte Beams
                                        NcTree fakeTree = new NcTree();
                                        seperatedItem.Bough = fakeTree.Root.InsertBough(sep.theNewElement.Bough);
                                        seperatedItem.ConstructSolidGeometry();

                                    }
                                    else
                                    {
                                        //make children of old Beam child to new beams
                                        if (seperatedItem.Parent != null)
                                            seperatedItem.Parent.AddChildElement(sep.theNewElement, false);

                                        // From here on the new piece, not the original, gets the
                                        // manual flag and the area lookup.
                                        seperatedItem = sep.theNewElement;
                                    }

                                    // Marks the beam, and the nearest enclosing BaseBeamArea if
                                    // there is one, as geometrically manual.
                                    seperatedItem.SetManuel(ComponentManuelFlags.geometrical);
                                    BaseBeamArea area = seperatedItem.FindParent(typeof(BaseBeamArea)) as BaseBeamArea;

                                    if (area != null)
                                    {
                                        area.SetManuel(ComponentManuelFlags.geometrical);
                                    }
                                }
                            }

                            // The originals' trees go back into the document first, on the tool's
                            // foil, now with their changed geometry. The trees of the new pieces
                            // follow.
                            foreach (AECElement insert in oldTreeUndo.AECElementList)
                            {
                                AECElement root = insert.GetRoot();
                                if (root != null)
                                    root.InsertTreeToDocument(TreeArgs.defaultTreeArgs, theTool.Foil, true);
                            }

                            foreach (AECElement insert in newNcItemUndoEntry.AECElementList)
                            {
                                AECElement root = insert.GetRoot();
                                if (root != null)
                                    root.InsertTreeToDocument(TreeArgs.defaultTreeArgs, theTool.Foil, true);
                            }
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
            }
            finally
            {
                if (visMode == true)
                {
                    doc.EnableAllViewMans(true);
                }
            }
        }
        #endregion
        #region AEC_ElementBase Members

        /// <summary>
        /// Every name case, including unknown ones, returns the same resource string.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                default:
                case TypeNameCase.PreserveName:
                    return ResourceHelper.GetString("strSeperate");

                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strSeperate");

                case TypeNameCase.Singular:
                    return ResourceHelper.GetString("strSeperate");
            }
        }



        /// <summary>
        /// Builds this element's solids as the collection of every buffered piece's solids,
        /// rebuilding each piece first. With an empty buffer the element ends up with no solids.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            // remove the created visualizationObject
            if (visualizationObject != null)
                DisposeVisualizationObject(false);

            base.ClearSolidGeometry();

            foreach (SeperatedNcBeam sep in SeperateProps.ObjectsBuffer)
            {
                sep.theNewElement.ConstructSolidGeometry();
                Solids.AddRange(sep.theNewElement.Solids);
            }
        }

        /// <summary>
        /// Looked up by type in objectProps; the as-cast yields null when no BeamSeperateProperties
        /// entry is stored.
        /// </summary>
        public BeamSeperateProperties SeperateProps
        {
            get
            {
                return objectProps.GetTypedObject(typeof(BeamSeperateProperties)) as BeamSeperateProperties;
            }
        }
        #endregion
    }
}
