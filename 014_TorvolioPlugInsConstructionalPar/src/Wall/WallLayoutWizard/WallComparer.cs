/*
 * Treats two walls as equal when wall type, thickness (within 1e-05) and layer count match and the
 * layer widths agree position by position within the same tolerance.
 */
using System.Collections.Generic;
using Torvolio.CaltaRa.Elements;
using System.Linq;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using System;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    /// <summary>
    /// Compares walls with thickness, wallType and layouts and returns if they are all the same
    /// </summary>
    public class WallComparer : IEqualityComparer<BaseWall>
    {
        public bool Equals(BaseWall x, BaseWall y)
        {
            // Either null, even both, gives false.
            if (x == null || y == null)
                return false;

            if (x.Props.WallType != y.Props.WallType)
                return false;

            if (Math.Abs(x.Thickness - y.Thickness) > 1e-05)
                return false;

            if (x.LayoutProps.Layers.Count != y.LayoutProps.Layers.Count)
                return false;

            // Counts matched above, so index i is valid for y.
            if (x.LayoutProps.Layers.Cast<BaseLayer>().Where((t, i) => Math.Abs(t.Width - y.LayoutProps.Layers[i].Width) > 1e-05).Any())
                return false;

            return true;
        }

        public int GetHashCode(BaseWall baseWall)
        {
            // A constant hash leaves every comparison to Equals.
            return 0;
        }
    }

}
