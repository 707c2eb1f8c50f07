using System;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.Graphics2D;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;


namespace Brivelin.PlugIns.PsiThermIFC
{
    /// <summary>
    /// The constructor discards its string, so applying this attribute records nothing that can be
    /// read at run time.
    /// </summary>
    internal class AssemblyInfoAttribute : System.Attribute
    {
        // ctor
        public AssemblyInfoAttribute(string str)
        {
        }

    }
}
