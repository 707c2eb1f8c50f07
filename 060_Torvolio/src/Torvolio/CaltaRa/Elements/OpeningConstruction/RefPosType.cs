/*
 * Nine reference points on a rectangle. The eight edge and corner points run counter-clockwise
 * from LeftBottom = 0 to LeftCenter = 7, and CenterCenter comes last with the value 8. Inserting a
 * member would shift the values after it.
 */
using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo;
using System.Drawing.Design;

using Torvolio.CyCore;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa.Collections;
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    public enum RefPosType
    {
        LeftBottom,
        CenterBottom,
        RightBottom,
        RightCenter,
        RightTop,
        CenterTop,
        LeftTop,
        LeftCenter,
        CenterCenter,
    }
}
