using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;

using System.Windows.Forms;

using Torvolio.CyCore.DocInterface;


using System.Drawing.Design;

using Torvolio.CyCore.Data;
using Torvolio.CyCore.Document;
using Torvolio.CyCore.GdiPlus;
using Torvolio.CyCore.Undo;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.Utility;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.TransactionMatrix;
using Torvolio.PrilaZo;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Data;
using Torvolio.CaltaRa.GdiPlus;
using Torvolio.CaltaRa.Properties;
using Torvolio.CaltaRa.References;
using Torvolio.CaltaRa.Undo;
using Torvolio.CaltaRa.Util;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// None is the default value 0, meaning no wall side is chosen for numeric input.
    /// </summary>
    public enum WallSideNumInput
    {
        None,
        Left,
        Axis,
        Right,
    }
}
