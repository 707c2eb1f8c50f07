/*
 * Provides a roof edge element that carries no geometry of its own: rebuilding it only disposes
 * its visualization and clears its solids, logging any failure. Clone gives the copy a fresh GUID,
 * while CloneUndo keeps the identity for undo. GetNodeUnderEdge passes a roof edge to the static
 * structure lookup.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Roof {
   public class BaseRoofEdge : AECRoofPartialElement {
      
      /// <summary>
      /// Created with no document attached.
      /// </summary>
      public BaseRoofEdge()
         : base((Document)null) {
      }

      public BaseRoofEdge( BaseRoofEdge src)
         : base(src) {
      }

      public override object Clone() {
         BaseRoofEdge newObj = new BaseRoofEdge(this);
         newObj.objectGuid = Guid.NewGuid();
         return newObj;
      }
      public override object CloneUndo() {
         return new BaseRoofEdge(this);
      }

      /// <summary>
      /// Notifications are passed to the base class unchanged.
      /// </summary>
      protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs) {
         base.OnBaseObjectNotification(eventArgs);
      }

      /// <summary>
      /// Nothing is built after the clear, so the element stays without solids.
      /// </summary>
      public override void ConstructSolidGeometry() {
         try {
            if ((object)this.visualizationObject != null) {
               this.DisposeVisualizationObject(false);
            }

            this.ClearSolidGeometry();
         }
         catch (Exception e) {
            Logging.Log(this, e.StackTrace, LoggingType.Error);
         }
      }

      /// <summary>
      /// Forwards the edge to GetPitchFacedEdge and returns its node unchanged.
      /// </summary>
      public static NcNode GetNodeUnderEdge(Torvolio.CyRoof.CyRoofEdge edge) {
         return FenviVan.MelvaTix.IxreTia.RoofStaticalStructure.GetPitchFacedEdge(edge);
      }
   }
}
