namespace DortaRo.Elements.SlabElements {
  /// <summary>
  /// Which face or mid layer of the slab sits on the reference plane.
  /// </summary>
  public enum eSlabLocation { bottom, middle, top };

  /// <summary>
  /// specifies the direction for the extrusion/generation of the slab
  /// </summary>
  public enum eSlabSweepDirection { local_angled, global_verticalmiddle };
}
