/*
 * Beam orientation modes valued 0 to 4. The enum has no access modifier, so it is internal to this
 * assembly.
 */
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements.Roof.RoofStructures
{
    enum eBeamOrientation
    {
        global,
        right_angeled,
        vertikal_full_cut,
        vertikal_middle_cut,
        vertikal_not_cut
    }
}
