/*
 * Internal attribute taking one string argument, which its constructor ignores, so it stores no
 * value.
 */
using System;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;


namespace Brivelin.PlugIns.PsiThermIFC
{
    internal class AssemblyInfoAttribute : System.Attribute
    {
        // ctor
        public AssemblyInfoAttribute(string str)
        {
        }

    }
}
