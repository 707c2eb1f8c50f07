/*
 * Contract for elements that carry an NcNode called Bough, a wireframe switch, and GUIDs of
 * related diff elements, with hooks for manual flags, updates, reference removal and clone setup.
 */
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.AECPlus.Elements.Common;
using Brivelin.BridaRen;

namespace DortaRo.Elements
{
    public interface INcElement
    {
        NcNode Bough { get; set; }
        bool IsWireFrame { get; set; }
        GuidCollList DiffElementGuids { get; }
        void SetManuel(ComponentManuelFlags flag);
        void CallUpdateModifiedObjectChanged();
        void RemoveDiffElementReferences(Document doc);
        void OnInitClonedElement(BaseObject srcObj);
    }

}
