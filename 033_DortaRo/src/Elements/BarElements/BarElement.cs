/*
 * Enums for bar elements: the cross-section shape, which is one of rect, ellipse or doubleT, and
 * how a bar is represented.
 */
using System;
using Brivelin.CyCore;
using Brivelin.CyCore.Elements;
using Brivelin.CyCore.Visitors;
using Brivelin.CyCore.Collections;
using Brivelin.CyMath;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.NodeExtensions;
using Brivelin.AECPlus;
using Brivelin.AECPlus.NodeComponents;
using Brivelin.AECPlus.Elements.Common;
using Brivelin.CyAEC.Elements.BarElements;
using Brivelin.PrilaZo;
using Brivelin.BridaRen;
using Brivelin.BridaRen.NcNodeExtensions;
using Brivelin.BridaRen.NcNodeCompositeValue;

namespace DortaRo.Elements.BarElements
{
    public enum eBarCrossSectionType { rect, ellipse, doubleT };

    /// <summary>
    /// A flags enum whose members are single bits, so a bar can show, for example, its solid and
    /// its system axis together (0x1 | 0x2 = 0x3).
    /// </summary>
    [System.Flags]
    public enum eBarRepresentationType
    {
        noDetailSolid       = /* 2^ 0 */ 0x00000001,
        systemAxis          = /* 2^ 1 */ 0x00000002,
        placeAxis           = /* 2^ 2 */ 0x00000004,
    }
}
