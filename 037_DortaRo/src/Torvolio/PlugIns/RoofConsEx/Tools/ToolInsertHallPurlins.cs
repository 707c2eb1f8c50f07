/*
 * Edits the hall purlin settings of a roof once a surface-selection tool hands back its result.
 * With one surface selected, it climbs from the surface to its crease, section and roof. It finds
 * the crease and section by their position among their siblings and opens the purlin dialog on the
 * roof's shape properties at those positions. Accepted values are copied back onto the picked
 * crease. When CntMaxFaces is 99999, the dialog edits the default section instead, and the result
 * goes to every non-verge crease under the roof. In both cases an undo entry is added before the
 * dialog, and UpdateRoof rebuilds the roof afterwards.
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
  public class ToolInsertHallPurlins : Tool {
    public string statusText = "TODO !";

    public ToolInsertHallPurlins(
      Document doc, BFoil foil, string undoText, Cursor cursor,
      Tool.ExclusiveMode exclusiveMode) :
      base(doc, foil, undoText, cursor, exclusiveMode) { }

    /// <summary>
    /// Runs after the base handler and acts only when resultingObject is a ToolSelectRoofSurfaces.
    /// Any exception thrown inside the try, during the walk, the dialog or the rebuild, is
    /// swallowed by the empty catch.
    /// </summary>
    public override void OnDataReceived(Result result) {
      base.OnDataReceived(result);
      try {
        if (resultingObject is ToolSelectRoofSurfaces) {
          ToolSelectRoofSurfaces temp = resultingObject as ToolSelectRoofSurfaces;
          int tmpCnt = temp.CntMaxFaces;
          switch (tmpCnt) {
            case 1:
              BaseRoofCrease crease = (temp.CurrRoofSurface.Tag as BaseRoofSurface).
                FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;

              BaseRoofSection section = (crease as AECElement).
                FindParent(typeof(BaseRoofSection)) as BaseRoofSection;

              AECRoofElement obj = (section as AECElement).
                FindParent(typeof(AECRoofElement)) as AECRoofElement;

              // FindChildren with false searches direct children only, so IndexOf gives the
              // crease's position within its section; the third crease yields 2. The later lookup
              // in ShapeProps.RoofSections[...].RoofCreases[...] depends on the same order.
              int indexCrease = (section as AECElement).FindChildren(
                typeof(BaseRoofCrease), false).IndexOf(crease);
              int indexSection = (obj as AECElement).FindChildren(
                typeof(BaseRoofSection), false).IndexOf(section);

              BaseRoofShape roof = obj as BaseRoofShape;
              if (roof != null) {
                // A clone of the roof and its children is stored in TheRoofBuffer only when none
                // exists yet, so a buffer left from an earlier edit is kept rather than
                // overwritten.
                if (roof.ShapeProps.TheRoofBuffer == null) {
                  roof.ShapeProps.TheRoofBuffer = (roof as AECElement).
                    CloneWithChildren(null, true, null, true) as BaseRoofShape;
                }
                // The undo entry is added before the dialog runs, so it comes before any change
                // the dialog makes to ShapeProps.
                roof.AddUndoEntry(Document.UndoMode.KeepUndo, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.TreeMutation);
              }

              // The dialog edits the crease held in ShapeProps. On true, that crease is read back
              // at the same indices and its HallPurlins are copied into the picked crease's own
              // data.
              if (HallPurlinsForm.CallHallPurlinDialog(roof.ShapeProps, indexSection, indexCrease)) {
                Crease cre = (roof.ShapeProps.RoofSections[indexSection].RoofCreases[indexCrease]) as Crease;
                crease.CreaseProperties.Data.HallPurlins.CopyValues(cre.HallPurlins);
                UpdateRoof(obj);
              }
              break;
            // Here the buffer is cleared instead of filled, and the dialog gets section -1 and
            // crease 0; the edited values are then read from DefaultSection.RoofCreases[0].
            case (int)99999:
              AECRoofElement roofX = (((((temp.CurrRoofSurface.Tag as BaseRoofSurface).
                FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease) as AECElement).
                FindParent(typeof(BaseRoofSection)) as BaseRoofSection) as AECElement).
                FindParent(typeof(AECRoofElement)) as AECRoofElement;

              BaseRoofShape rootRoof = roofX as BaseRoofShape;
              if (rootRoof != null) {
                rootRoof.ShapeProps.TheRoofBuffer = null;
                rootRoof.AddUndoEntry(Document.UndoMode.KeepUndo, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.TreeMutation);
                if (HallPurlinsForm.CallHallPurlinDialog(rootRoof.ShapeProps, -1, 0)) {
                  Crease cre = rootRoof.ShapeProps.DefaultSection.RoofCreases[0] as Crease;
                  // The true argument makes the search recursive, so it reaches creases in every
                  // section of the roof. Verge creases are skipped and keep their purlin settings.
                  foreach (IBaseObject tempObj in (roofX as AECElement).FindChildren(typeof(BaseRoofCrease), true)) {
                    BaseRoofCrease tempCrease = (BaseRoofCrease)tempObj;
                    if (!(tempCrease.CreaseProperties.Data.IsVerge)) {
                      tempCrease.CreaseProperties.Data.HallPurlins.CopyValues(cre.HallPurlins);
                    }
                  }
                  rootRoof.ShapeProps.ClearBuffer();
                  UpdateRoof(roofX);
                }
              }
              break;
          }
        }
      }
      catch { }
    }
    /// <summary>
    /// Rebuilds the roof tree with views disabled (the roof's undo entry is added before its dialog),
    /// and re-enables the views only if this call disabled them.
    /// </summary>
    private void UpdateRoof(AECRoofElement roof) {
      bool viewMansEnabled = false;
      try {
        viewMansEnabled = document.DisableAllViewMans(ViewManEnableToggleFlags.AddShowFreezeAndFlip);

        BaseRoofShape baseObj = roof as BaseRoofShape;
        if (baseObj != null) {
          // Only a BaseRoofShape gets its buffer cleared and its section properties written into
          // the shape structure before UpdateTree. Other roof elements go straight to UpdateTree.
          baseObj.ShapeProps.ClearBuffer();
          baseObj.CopySectionPropertiesToTheRoofShapeStructure(baseObj.ShapeProps);
        }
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
