/*
 * Bit flags that tell a drawing-props target which settings to apply: the low four bits cover line
 * properties, the next four cover fill properties.
 */
using System;

namespace Brivelin.CyGUI.Drawing
{
    [Flags]
    public enum ApplyDrawingPropsFlags : int
    {
        None            = 0,

        // All about lines.
        ApplyLineColor  = 1 << 0,
        ApplyLineWidth  = 1 << 1,
        ApplyLinePenStyle = 1 << 2,
        ApplyLineOther  = 1 << 3,

        // All about fillings.
        ApplyFillColor     = 1 << 4,
        ApplyFillBackColor = 1 << 5,
        ApplyFillStyle     = 1 << 6,
        ApplyFillOther     = 1 << 7,
    }
}
