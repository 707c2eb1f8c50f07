/*
 * Event data that carries only a settable Tool reference, which stays null until it is assigned.
 */
using System;
using Torvolio.CyCore.Tools;
using System.Windows.Forms;

namespace FenviVan.MelvaTix.Elements.Roof
{
    public class DormerObjectEventArgs : EventArgs
    {
        #region KeyEventArgs

        public DormerObjectEventArgs() : base()
        {
        }

        #endregion

        public Tool Tool {get; set;}
    }
}
