/*
 * Event data that carries one arbitrary object, passed in through the constructor and readable or
 * replaceable through Arguments.
 */
using System;
using Torvolio.CyCore;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
    public class ObjectEventArgs : EventArgs
    {
        private object args;

        public ObjectEventArgs(object arguments)
        {
            this.Arguments = arguments;
        }

        public object Arguments
        {
            get { return args; }
            set { args = value; }
        }
    }
}
