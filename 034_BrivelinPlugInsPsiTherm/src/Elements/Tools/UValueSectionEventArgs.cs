/*
 * Event data that pairs a set of u-value section properties with the form that raised the event.
 * Both are set once in the constructor and cannot be changed from outside, because their setters
 * are private.
 */
using System;
using Torvolio.CyCore;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
    public class UValueSectionEventArgs : EventArgs
    {
        private System.Windows.Forms.Form owner;
        private UValueSectionProperties uValueProps;

        public UValueSectionEventArgs(UValueSectionProperties uValueProps, System.Windows.Forms.Form parentForm)
        {
            this.ParentForm = parentForm;
            this.UValueProps = uValueProps;
        }

        public System.Windows.Forms.Form ParentForm
        {
            get { return owner; }
            private set { owner = value; }
        }

        public UValueSectionProperties UValueProps
        {
            get { return uValueProps; }
            private set { uValueProps = value; }
        }
    }
}
