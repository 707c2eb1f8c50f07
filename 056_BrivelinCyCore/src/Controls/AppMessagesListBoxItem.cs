namespace Torvolio.CyCore.Controls
{
    using System;

    /// <summary>
    /// One entry of an <see cref="AppMessagesListBox"/>: the name of an application message and
    /// its on/off state; the list shows the name.
    /// </summary>
    public class AppMessagesListBoxItem
    {
        #region Member variables
        string p_strKey;
        bool p_bState;
        #endregion // Member variables


        #region Construction, destruction, initialization

        public AppMessagesListBoxItem(string key, bool state)
        {
            this.p_strKey = key;
            this.p_bState = state;
        }
        #endregion // Construction, destruction, initialization


        #region Properties

        public string Key
        {
            get
            {
                return this.p_strKey;
            }
        }

        public bool State
        {
            get
            {
                return this.p_bState;
            }
            set
            {
                this.p_bState = value;
            }
        }
        #endregion // Properties


        #region Overridden methods

        public override string ToString()
        {
            return this.p_strKey;
        }
        #endregion // Overridden methods
    }
}
