/*
 * Extends the object-choosing cursor for solids: it labels at the centre, can outline a solid's
 * world bounds in 3D, and in 3D views passes its visualization object to the view for drawing.
 */
namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  public class CursorChooseSolid : Torvolio.CyCore.Cursors.CursorChooseObject
  {
    public CursorChooseSolid (Torvolio.CyCore.Tools.Tool tool)
      : base (tool)
    {
      if (tool == null)
        throw new Torvolio.PrilaZo.BaseArgumentNullException ("tool");

      this.drawFlags = Torvolio.CyCore.Cursors.CursorDrawingFlags.LabelCenter;
      this.CreateDefaultCursor3D ();
    }

    public void AddSolidBounds (Torvolio.CaltaRa.Elements.BaseSolidConstruction solid)
    {
      if (null == solid)
        return;

      // Solids without a scene node get no outline.
      Torvolio.CyVisu.Public.ISceneNode node = solid.GetVisualizationObject ();
      if (null != node)
        this.DrawBounds3D (node.WorldBounds);
    }

    public override void Draw3D (Torvolio.CyCore.IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
    {
      if (null == this.visuObject)
        return;

      // Other view maps, such as 2D ones, are skipped, so nothing is drawn there.
      Torvolio.CyCore.ViewMap3D viewMap3D = viewMap as Torvolio.CyCore.ViewMap3D;

      if (null != viewMap3D)
        viewMap3D.AddVisuObject (this.visuObject);
    }
  }
}
