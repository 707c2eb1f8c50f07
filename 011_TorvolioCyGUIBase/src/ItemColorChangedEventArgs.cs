/*
 * Event data reporting which kind of item color changed, fixed at construction and read through
 * Color.
 */
using System;

namespace Torvolio.CyGUI.Base
{
    public class ItemColorChangedEventArgs:EventArgs
    {
        private ListItemColorType color;
        /// <summary>
        /// Defaults to the Background color type when none is given.
        /// </summary>
        public ItemColorChangedEventArgs()
        {
            this.color = ListItemColorType.Background;
        }
        public ItemColorChangedEventArgs(ListItemColorType color)
        {
            this.color = color;
        }

        public ListItemColorType Color
        {
            get
            {
                return color;
            }
        }
    }
}
