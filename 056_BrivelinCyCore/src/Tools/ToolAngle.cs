/*
 * An N-point tool for angle input. It turns off the working-plane restriction and updates the
 * status bar hint according to how many points have been picked so far.
 */
using System.Windows.Forms;

using Torvolio.CyGUI;

using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;


namespace Torvolio.CyCore.Tools {
  public class ToolAngle : ToolNPoints {

    // --- constructor ---
    public ToolAngle(Document doc, BFoil foil, string undoText, Cursors.Cursor cursor, int numberOfPoints)
      : base(doc, foil, undoText, cursor, ExclusiveMode.Exclusive, numberOfPoints) {
        this.restrictToWorkingPlane = false;
    }

    //--- Statusbar ---
    public override void SetStatusbarText() {
      // The hint asks for the first point with no points, for the reference line with one, and for
      // the target with two or more.
      if (Points.Count == 0) {
        Application.StatusbarText = ResourceHelper.GetString("strStatusToolAngle") +
          ": " + ResourceHelper.GetString("strStatusHintPoint") + ".";
      } else if (Points.Count == 1) {
        Application.StatusbarText = ResourceHelper.GetString("strStatusToolAngle") +
          ": " + ResourceHelper.GetString("strStatusAngleReferenceLine") + ".";
      } else {
        Application.StatusbarText = ResourceHelper.GetString("strStatusToolAngle") +
          ": " + ResourceHelper.GetString("strStatusAngleTarget") + ".";
      }
    }
  }
}
