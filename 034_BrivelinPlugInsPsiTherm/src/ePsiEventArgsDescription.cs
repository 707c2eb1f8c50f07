namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// What a PsiEventArgs tells its listeners: a calculation option was clicked (eClick before the
  /// dialog data is stored, eClicked after), the mesh is to be cleared, the FEM file written, the
  /// printout made, the isotherm distance or the heat flow arrows changed. An event made without a
  /// description carries the first value.
  /// </summary>
  public enum ePsiEventArgsDescription
  {
    eClick,
    eClicked,
    eClickedAndClearMesh,
    eCleckedCreateFEMFile,
    eClickedPrintOut,
    eClickedChangeIsoThermDistance,
    eClickedChangeHeatFlowArrows
  }
}
