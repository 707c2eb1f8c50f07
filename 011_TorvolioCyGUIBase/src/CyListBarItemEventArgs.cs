/*
 * Read-only event data naming the list bar item an event concerns, set once through the
 * constructor.
 */
using System;

namespace Torvolio.CyGUI.Base
{
    public class CyListBarItemEventArgs:EventArgs
    {
        private CyListBarItem listBarItem;
        /// <summary>
        /// Leaves ListBarItem null, so a handler may receive no item.
        /// </summary>
        public CyListBarItemEventArgs()
        {
            this.listBarItem = null;
        }

        public CyListBarItemEventArgs(CyListBarItem listBarItem)
        {
            this.listBarItem = listBarItem;
        }
        public CyListBarItem ListBarItem
        {
            get
            {
                return listBarItem;
            }
        }
    }
}
