/*
 * Event data reporting which item state's image changed, fixed at construction and read through
 * State.
 */
using System;

namespace Torvolio.CyGUI.Base
{
    public class ImageChangedEventArgs:EventArgs
    {
        private ListBarItemState state;
        /// <summary>
        /// Defaults to the Normal state when no state is given.
        /// </summary>
        public ImageChangedEventArgs()
        {
            this.state = ListBarItemState.Normal;
        }

        public ImageChangedEventArgs(ListBarItemState itemState)
        {
            this.state = itemState;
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
