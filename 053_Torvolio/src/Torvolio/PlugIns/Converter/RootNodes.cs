/*
 * Defines four named root choices with fixed integer values from 0 to 3.
 */
using System;
using System.Drawing.Design;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Converter
{
    public enum RootNodes
    {
        Desktop = 0,
        ObjectCatalog = 1,
        UserObjects = 2,
        Root = 3,
    }
}
