/*
 * Groups the entries of one category of the update info file under the category's type.
 */
#region Using Directives

using System;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// One category of an update info file (updates, plug-ins or add-ons) with its entries.
    /// </summary>
    public class UpdateCategory
    {
        #region Construct/initialize/dispose

        public UpdateCategory(UpdateCategoryType categoryType)
        {
            this.mCategoryType = categoryType;
            this.mInfos = new UpdateInfoCollection();
            // Linking the collection back to this category lets each UpdateInfo, whose Parent is
            // set by InsertItem, find its category through Parent.Parent; InfoType and the
            // installed-version lookup depend on that link.
            this.mInfos.Parent = this;
        }

        #endregion

        #region Properties

        public UpdateCategoryType CategoryType
        {
            get { return this.mCategoryType; }
        }

        public UpdateInfoCollection Infos
        {
            get { return this.mInfos; }
        }

        #endregion

        #region Members

        private readonly UpdateCategoryType mCategoryType;
        private readonly UpdateInfoCollection mInfos;

        #endregion
    }
}
