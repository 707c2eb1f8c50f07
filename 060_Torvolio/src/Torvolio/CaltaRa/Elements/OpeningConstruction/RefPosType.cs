using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo;
using System.Drawing.Design;

using Torvolio.CyCore;
using Torvolio.CyCore.Data;
using Torvolio.CyCore.Changes;
using Torvolio.CyCore.TorvolioObjects;
using Torvolio.CyCore.DocInterface;
using Torvolio.CyCore.Document;
using Torvolio.CyCore.GdiPlus;
using Torvolio.CyCore.Undo;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.Utility;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.TransactionMatrix;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Data;
using Torvolio.CaltaRa.GdiPlus;
using Torvolio.CaltaRa.Properties;
using Torvolio.CaltaRa.References;
using Torvolio.CaltaRa.Undo;
using Torvolio.CaltaRa.Util;
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    /// <summary>
    /// Reference point on a rectangle. The first eight go counter-clockwise from the lower left
    /// corner; the centre comes last, so its value is 8.
    /// </summary>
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
