/*
 * Splits a solid by a plane the user chooses through the inherited plane-choosing steps.
 * TransferPoint waits until the base reports an object while a plane is chosen and a subject is
 * known, then calls PlaneSplitOperation, which SolidToolSplit2D also uses. The subject can be
 * replaced through OnDataReceived.
 */
namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  public class SolidToolSplit3D : Torvolio.CyCore.Tools.ToolChoosePlane
  {
    private Torvolio.CaltaRa.Elements.BaseSolidConstruction subject;


    public SolidToolSplit3D (Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, Torvolio.CaltaRa.Elements.BaseSolidConstruction subject)
      : base (doc, foil, ResourceHelper.GetString ("strEditObjectsSplit"))
    {
      this.exclusivityMode = Torvolio.CyCore.Tools.Tool.ExclusiveMode.NoExclusivity;
      this.restrictToWorkingPlane = false;
      this.restrictToStartViewMap = true;
      this.subject = subject;
    }

    public override void SetStatusbarText ()
    {
      Torvolio.CyCore.Application.StatusbarText =
        string.Format ("{0}: {1}", this.undoText, ResourceHelper.GetString ("strStatusTextSplit3D"));
    }

    protected override Torvolio.CyCore.Tools.Tool.Result TransferPoint (Torvolio.CyMath.Vector3 point)
    {
      // Until a plane is chosen and a subject exists, each point keeps the tool processing mouse
      // input.
      if (Torvolio.CyCore.Tools.Tool.Result.Object == base.TransferPoint (point) &&
          null != this.ChosenPlane && null != this.subject)
      {
        SolidToolSplit3D.PlaneSplitOperation (
          this.subject, this.ChosenPlane, this.undoText);
        return Torvolio.CyCore.Tools.Tool.Result.Finished;
      }

      return Torvolio.CyCore.Tools.Tool.Result.ProcessMouse;
    }

    public override void OnDataReceived (Torvolio.CyCore.Tools.Tool.Result result)
    {
      this.subject = this.resultingObject as Torvolio.CaltaRa.Elements.BaseSolidConstruction;
      base.OnDataReceived (result);
    }

    public override Torvolio.CyCore.Tools.Tool.Result TransferObject ()
    {
      if (null == this.subject)
        return Torvolio.CyCore.Tools.Tool.Result.Abort;

      return base.TransferObject ();
    }

    // Ersetzt den Körper durch den an der übergebenen Ebene geteilten Körper.
    internal static void PlaneSplitOperation (
      Torvolio.CaltaRa.Elements.BaseSolidConstruction grundKoerper, Torvolio.CyMath.Plane akSchnittEbene, string zzBezeichnungUndo)
    {
      if (null == grundKoerper)
        return;

      // The new solid goes onto the original's foil; a solid without document or foil is left
      // alone.
      Torvolio.CyCore.Document doc = grundKoerper.Document;
      Torvolio.CyCore.BFoil foil = grundKoerper.Foil;
      if (null == doc || null == foil)
        return;

      // Ansichtenaktualisierung verhindern.
      bool bMustEnable = doc.DisableAllViewMans (
        Torvolio.CyCore.ViewManEnableToggleFlags.ViewManEnableClientNotification |
        Torvolio.CyCore.ViewManEnableToggleFlags.ViewManEnableSceneNotification);

      try
      {
        // Neue Körperelemente erzeugen.
        Torvolio.CaltaRa.Elements.BaseSolidConstruction sckKoerper =
          new Torvolio.CaltaRa.Elements.BaseSolidConstruction (doc, grundKoerper, akSchnittEbene);

        sckKoerper.ConstructSolidGeometry ();

        string zzToolStep = ResourceHelper.GetString ("strToolStep");

        // Two undo entries, removal then insertion; with undo text "X" and step text "S" they read
        // "X (S 1/2)" and "X (S 2/2)".
        string zzArbeitsschrittUndo =
          string.Format ("{0} ({1} 1/2)", zzBezeichnungUndo, zzToolStep);
        doc.DocUndoManager.OpenEntry (Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Remove, zzArbeitsschrittUndo);

        doc.Remove (grundKoerper, Torvolio.CyCore.Document.UndoMode.UseParentUndoEntry);

        doc.DocUndoManager.CloseEntry ();

        doc.DocUndoManager.OpenEntry (
          Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Insert,
          string.Format ("{0} ({1} 2/2)", zzBezeichnungUndo, zzToolStep));

        doc.Insert (sckKoerper, foil, Torvolio.CyCore.Document.UndoMode.UseParentUndoEntry);
        doc.DocUndoManager.CloseEntry ();
      }
      finally
      {
        if (bMustEnable)
          doc.EnableAllViewMans (true);
      }
    }
  }
}
