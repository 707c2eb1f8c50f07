/*
 * Holds the section modeler's conversion mode, which starts as none until a caller assigns another
 * value.
 */
namespace MelviZa.Ifc {
  public class IfcSectionModelerProperties {
    eIfcConvertModus convertModus;

    public IfcSectionModelerProperties() {
      this.ConvertModus = eIfcConvertModus.none;
    }

    public eIfcConvertModus ConvertModus {
      get { return(convertModus); }
      set { convertModus = value; }
    }
  }
}
