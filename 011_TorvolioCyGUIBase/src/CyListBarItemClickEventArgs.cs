/*
 * Immutable event data carrying which list bar item was clicked and with which mouse button; both
 * values are fixed at construction and exposed read-only.
 */
using System;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
    public class CyListBarItemClickEventArgs:EventArgs
    {
        private CyListBarItem listBarItem;
        private MouseButtons button;
        /// <summary>
        /// The parameterless form leaves ListBarItem null and reports the left button, so a handler
        /// reading ListBarItem may get null.
        /// </summary>
        public CyListBarItemClickEventArgs()
        {
            this.listBarItem = null;
            this.button = MouseButtons.Left;
        }

        public CyListBarItemClickEventArgs(CyListBarItem listBarItem,MouseButtons button)
        {
            this.listBarItem = listBarItem;
            this.button = button;
        }
        public CyListBarItem ListBarItem
        {
            get
            {
                return listBarItem;
            }
        }
        public MouseButtons Button
        {
            get
            {
                return button;
            }
        }
    }
}
