/*
 * Event data that carries an item index, fixed at construction, and an item name that handlers may
 * reassign.
 */
using System;

namespace Torvolio.CyGUI.Controls
{
    public class CarouselItemClickedEventArgs : EventArgs
    {
        #region --- Construction and Destruction ---
        /// <summary>
        /// Index and name are stored exactly as passed, with no range or null check.
        /// </summary>
        public CarouselItemClickedEventArgs(int index,string itemName )
        {
            this._itemIndex = index;
            this._itemName = itemName;
        }
        #endregion

        #region --- Properties ---
        public string ItemName
        {
            get { return this._itemName; }
            set { this._itemName = value; }
        }
        public int Index
        {
            get
            {
                return this._itemIndex;
            }
        }
        #endregion
        #region --- Class Variables ---
        private int _itemIndex;
        private string _itemName;
        #endregion


    }
}
