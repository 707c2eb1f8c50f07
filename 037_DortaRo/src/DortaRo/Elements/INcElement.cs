/*
 * Contract for elements holding an NcNode and a GUID list of diff elements, with hooks for
 * cloning, change notification and setting ComponentManuelFlags.
 */
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyNcStruct;

namespace DortaRo.Elements
{
  public interface INcElement
  {
    void SetManuel(ComponentManuelFlags flag);
    void CallUpdateModifiedObjectChanged();
    void RemoveDiffElementReferences(Document doc);
    void OnInitClonedElement(BaseObject srcObj);
    NcNode Bough { get; set; }
    GuidCollList DiffElementGuids { get; }
  }
}
