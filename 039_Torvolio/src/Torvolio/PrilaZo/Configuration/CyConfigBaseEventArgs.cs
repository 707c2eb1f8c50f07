/*
 * Carries the configuration item a change concerns and the kind of action, and both stay settable
 * after construction. The shared Empty instance holds a fresh item and the None action; because
 * its properties are settable, any change made to it is seen by every user.
 */
using System;

namespace Torvolio.PrilaZo.Configuration
{
    public class CyConfigBaseEventArgs : EventArgs
    {

        public CyConfigBaseEventArgs(CyConfigBase item, CyConfigBaseAction action)
        {
            this.item = item;
            this.action = action;
        }

        // Properties

        public CyConfigBase Item
        {
            get
            {
                return item;
            }
            set
            {
                item = value;
            }
        }

        public CyConfigBaseAction Action
        {
            get
            {
                return action;
            }
            set
            {
                action = value;
            }
        }

        // static member

        public static readonly CyConfigBaseEventArgs Empty = new CyConfigBaseEventArgs(new CyConfigBase(), CyConfigBaseAction.None);

        private CyConfigBase item;

        private CyConfigBaseAction action;
    }
}
