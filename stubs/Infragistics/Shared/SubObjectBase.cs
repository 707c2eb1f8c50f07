// Stand-in for the Infragistics shared sub-object base classes (objects owned by a control that carry a Tag and a Key).
using System;

namespace Infragistics.Shared
{
    public abstract class SubObjectBase
    {
        public object Tag { get; set; }

        /// <summary>Names of properties the form's resources set (kept as given).</summary>
        public string ForceApplyResources { get; set; } = "";
    }

    public abstract class KeyedSubObjectBase : SubObjectBase
    {
        private string key = "";

        public virtual string Key
        {
            get { return key; }
            set { key = value ?? ""; }
        }
    }
}
