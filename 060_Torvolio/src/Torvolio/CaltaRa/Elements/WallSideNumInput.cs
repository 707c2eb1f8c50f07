/*
 * Wall side that a numeric input refers to: None = 0, Left = 1, Axis = 2, Right = 3. Center = 4
 * and NULL = 5 have their own values, so they do not equal Axis or None.
 */
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;

using System.Windows.Forms;



using System.Drawing.Design;

using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Elements
{
    public enum WallSideNumInput
    {
        None,
        Left,
        Axis,
        Right,
        // The callers name these; each has its own value.
        Center, NULL,
    }
}
