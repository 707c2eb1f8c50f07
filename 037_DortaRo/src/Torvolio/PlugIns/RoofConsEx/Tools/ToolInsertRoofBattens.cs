/*
 * Edits batten and eaves-board settings on a roof or a dormer after a surface-selection tool
 * returns. With one surface selected, it climbs from the surface to its crease, section and owning
 * roof element, and finds the crease and section by their position among their siblings. It passes
 * the surface, together with the matching properties, to RoofBattensForm, and copies the accepted
 * Battens and EavesBoard values onto the picked crease. A dormer is edited through its own
 * DormerShapeProperties, while the buffering, undo and rebuild go through the roof shape that
 * contains it. When CntMaxFaces is 99999, the default section is edited and its values are spread
 * to every non-verge crease of the roof.
 */
using System;

using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;

using Torvolio.CyRoof;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using DortaRo.Common.Tools.Roof;

using Torvolio.PlugIns.RoofConsEx.RoofProfile;

namespace Torvolio.PlugIns.RoofConsEx.Tools {
  public class ToolInsertRoofBattens : Tool {
    public string statusText = "TODO !";

    public ToolInsertRoofBattens(
      Document doc, BFoil foil, string undoText, Cursor cursor,
      Tool.ExclusiveMode exclusiveMode) :
      base(doc, foil, undoText, cursor, exclusiveMode) { }

    public override void OnDataReceived(Result result) {
      base.OnDataReceived(result);
      try {
        if (resultingObject is ToolSelectRoofSurfaces) {
          ToolSelectRoofSurfaces temp = resultingObject as ToolSelectRoofSurfaces;
          int tmpCnt = temp.CntMaxFaces;
          BaseRoofSurface surface;
          switch (tmpCnt) {
            case 1:
              surface = temp.CurrRoofSurface.Tag as BaseRoofSurface;
              BaseRoofCrease crease = (surface as AECElement).
                FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
              BaseRoofSection section = (crease as AECElement).
                FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
              AECRoofElement obj = (section as AECElement).
                FindParent(typeof(AECRoofElement)) as AECRoofElement;

              // Both positions come from direct children only; the third crease of a section
              // yields 2. They must match the order of RoofSections and RoofCreases in the
              // properties that are later indexed with them.
              int indexCrease = (section as AECElement).FindChildren(typeof(BaseRoofCrease), false).IndexOf(crease);
              int indexSection = (obj as AECElement).FindChildren(typeof(BaseRoofSection), false).IndexOf(section);

              // The owning element is either the roof itself or a dormer. Any other type falls
              // through both branches, and nothing is edited.
              if (obj is BaseRoofShape) {
                BaseRoofShape roof = obj as BaseRoofShape;
                if (roof.ShapeProps.TheRoofBuffer == null) {
                  roof.ShapeProps.TheRoofBuffer = (roof as AECElement).
                    CloneWithChildren(null, true, null, true) as BaseRoofShape;
                }
                roof.AddUndoEntry(Document.UndoMode.KeepUndo, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.TreeMutation);
                if (RoofBattensForm.EditRoofBattens(surface, roof.ShapeProps, indexSection, indexCrease)) {
                  Crease cre = (roof.ShapeProps.RoofSections[indexSection].RoofCreases[indexCrease]) as Crease;
                  crease.CreaseProperties.Data.Battens.CopyValues(cre.Battens);
                  crease.CreaseProperties.Data.EavesBoard.CopyValues(cre.EavesBoard);
                  UpdateRoof(obj);
                }
              } else if (obj is BaseDormerShape) {
                BaseDormerShape dormer = obj as BaseDormerShape;
                // For a dormer, the snapshot and the undo entry are taken on the enclosing
                // BaseRoofShape rather than on the dormer.
                BaseRoofShape roof = (dormer as AECElement).FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (roof.ShapeProps.TheRoofBuffer == null) {
                  roof.ShapeProps.TheRoofBuffer = (roof as AECElement).
                    CloneWithChildren(null, true, null, true) as BaseRoofShape;
                }
                DormerShapeProperties props = dormer.DormerProperties as DormerShapeProperties;
                roof.AddUndoEntry(Document.UndoMode.KeepUndo, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.TreeMutation);
                if (RoofBattensForm.EditRoofBattens(surface, props, indexSection, indexCrease)) {
                  // The indices come from the dormer's own tree, so they index the dormer's
                  // props.RoofSections, not those of the roof.
                  Crease cre = (props.RoofSections[indexSection].RoofCreases[indexCrease]) as Crease;
                  crease.CreaseProperties.Data.Battens.CopyValues(cre.Battens);
                  crease.CreaseProperties.Data.EavesBoard.CopyValues(cre.EavesBoard);
                  // The rebuild targets the enclosing roof, found again from the dormer, so
                  // UpdateRoof takes its BaseRoofShape branch.
                  UpdateRoof((obj as AECElement).FindParent(typeof(BaseRoofShape)) as BaseRoofShape);
                }
              }
              break;
            case (int)99999:
              BaseRoofSurface surf = temp.CurrRoofSurface.Tag as BaseRoofSurface;
              // Unlike the hall purlin tool, this goes straight from the crease to the nearest
              // BaseRoofShape ancestor and skips the section level.
              BaseRoofShape rootRoof = (((surf as AECElement).
                FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease) as AECElement).
                FindParent(typeof(BaseRoofShape)) as BaseRoofShape;

              if (rootRoof != null) {
                rootRoof.ShapeProps.TheRoofBuffer = null;
                rootRoof.AddUndoEntry(Document.UndoMode.KeepUndo, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.TreeMutation);
                // Section -1 and crease 0 make the form edit the default section; the result is
                // then read from DefaultSection.RoofCreases[0].
                if (RoofBattensForm.EditRoofBattens(surf, rootRoof.ShapeProps, -1, 0)) {
                  Crease cre = rootRoof.ShapeProps.DefaultSection.RoofCreases[0] as Crease;
                  // The search is recursive, so it covers creases in all sections. Verge creases
                  // keep their battens and eaves board.
                  foreach (IBaseObject tempObj in (rootRoof as AECElement).FindChildren(typeof(BaseRoofCrease), true)) {
                    BaseRoofCrease tempCrease = (BaseRoofCrease)tempObj;
                    if (!(tempCrease.CreaseProperties.Data.IsVerge)) {
                      // ProjectionAbout is saved before CopyValues and restored after it, so each
                      // crease keeps its own value. A crease with 0.3 still has 0.3 afterwards,
                      // while the rest of the copied batten values come from the default section.
                      double tmp = tempCrease.CreaseProperties.Data.Battens.ProjectionAbout;
                      tempCrease.CreaseProperties.Data.Battens.CopyValues(cre.Battens);
                      tempCrease.CreaseProperties.Data.Battens.ProjectionAbout = tmp;
                      tempCrease.CreaseProperties.Data.EavesBoard.CopyValues(cre.EavesBoard);
                    }
                  }
                  rootRoof.ShapeProps.ClearBuffer();
                  UpdateRoof(rootRoof);
                }
              }
              break;
          }
        }
      }
      catch { }
    }
    /// <summary>
    /// Same rebuild as ToolInsertHallPurlins.UpdateRoof: views are disabled during the update; the
    /// roof's undo entry is added before its dialog.
    /// </summary>
    private void UpdateRoof(AECRoofElement roof) {
      bool viewMansEnabled = false;
      try {
        viewMansEnabled = document.DisableAllViewMans(ViewManEnableToggleFlags.AddShowFreezeAndFlip);

        BaseRoofShape baseObj = roof as BaseRoofShape;
        if (baseObj != null) {
          // ClearBuffer and the section copy run only for a BaseRoofShape. Both dormer paths hand
          // the enclosing roof to this method, so they also run for dormer edits.
          baseObj.ShapeProps.ClearBuffer();
          baseObj.CopySectionPropertiesToTheRoofShapeStructure(baseObj.ShapeProps);
        }
        // UpdateTree adds no undo entries of its own here, and an exception inside it is swallowed
        // while the finally block still restores the views.
        roof.UpdateTree(Document.UndoMode.doNotAddUndoRedoEntries, null, false, true, false);
      }
      catch { }
      finally {
        if (viewMansEnabled) {
          document.EnableAllViewMans(true);
        }
      }
    }
  }
}
