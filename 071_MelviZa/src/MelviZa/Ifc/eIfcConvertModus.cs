/*
 * Conversion modes for IFC data: none, or conversion to solids.
 */
namespace MelviZa.Ifc
{
  public enum eIfcConvertModus
  {
    none,
    IfcToSolids
  }
}
