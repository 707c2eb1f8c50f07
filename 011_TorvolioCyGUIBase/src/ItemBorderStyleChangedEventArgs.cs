/*
 * Event data reporting which item state's border style changed, fixed at construction and read
 * through State.
 */
using System;

namespace Torvolio.CyGUI.Base
{
    public class ItemBorderStyleChangedEventArgs:EventArgs
    {
        private ListBarItemState state;
        /// <summary>
        /// Defaults to the Normal state when no state is given.
        /// </summary>
        public ItemBorderStyleChangedEventArgs()
        {
            this.state = ListBarItemState.Normal;
        }
        public ItemBorderStyleChangedEventArgs(ListBarItemState state)
        {
            this.state = state;
        }
        public ListBarItemState State
        {
            get
            {
                return state;
            }
        }
    }
}
