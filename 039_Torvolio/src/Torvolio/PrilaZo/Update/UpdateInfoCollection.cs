#region Using Directives

using System;
using System.Collections.ObjectModel;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// The entries of one update category. An entry added here gets this collection as parent,
    /// through which it knows its category.
    /// </summary>
    public class UpdateInfoCollection : Collection<UpdateInfo>
    {
        #region Properties

        public UpdateCategory Parent
        {
            get { return this.mParent; }
            set { this.mParent = value; }
        }

        #endregion

        #region Overrides

        protected override void InsertItem(int index, UpdateInfo item)
        {
            base.InsertItem(index, item);

            if (item != null)
            {
                item.Parent = this;
            }
        }

        #endregion

        #region Members

        private UpdateCategory mParent;

        #endregion
    }
}
