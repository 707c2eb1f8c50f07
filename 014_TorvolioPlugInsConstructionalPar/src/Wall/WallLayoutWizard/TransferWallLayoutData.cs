/*
 * Wizard data for transferring a wall layout to other walls: it adds an internal SourceIndex to
 * the shared WallLayoutData values. It registers a transfer page and a details page that share
 * this object, and it can be built from any WallLayoutData.
 */
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using System;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    public class TransferWallLayoutData : WallLayoutData, ICloneable
    {
        #region Constructors
        public TransferWallLayoutData(ItemListSearchOptions searchOptions) : base(searchOptions)
        {
        }

        /// <summary>
        /// CopyValuesTo is virtual and runs the override for the source's type. From another
        /// TransferWallLayoutData, SourceIndex comes along; from an EditWallLayoutData only the
        /// shared values arrive, because its own field is copied only to an EditWallLayoutData
        /// target.
        /// </summary>
        public TransferWallLayoutData(WallLayoutData source) : base(source)
        {
            source.CopyValuesTo(this);
        }
        #endregion

        #region Properties
        #region internal
        internal int SourceIndex { get; set; }
        #endregion
        #endregion

        #region Overrides
        #region public
        /// <summary>
        /// Returns false without adding pages when args is null; both titles come from one format
        /// string with 1 or 2 put in.
        /// </summary>
        public override bool AddWizardPages(CyWizardPageArgs args)
        {
            if (args == null)
            {
                return false;
            }

            WallTransferLayoutWizardPage page1 = new WallTransferLayoutWizardPage();
            page1.SetDataReference(this);
            page1.Text = string.Format(Strings.strTransferWallLayoutRepWizard, "1");
            args.WizardDialog.AddWizardPage(page1);

            WallTransferLayoutDetailsWizardPage page2 = new WallTransferLayoutDetailsWizardPage();
            page2.SetDataReference(this);
            page2.Text = string.Format(Strings.strTransferWallLayoutRepWizard, "2");
            args.WizardDialog.AddWizardPage(page2);
            return true;
        }

        public override object Clone()
        {
            return new TransferWallLayoutData(this);
        }

        /// <summary>
        /// Throws BaseArgumentNullException for null. Copying onto itself stops after the base
        /// copy, and SourceIndex is copied only to another TransferWallLayoutData.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            base.CopyValuesTo(destination);

            if (destination == null)
            {
                throw new BaseArgumentNullException(nameof(destination));
            }

            if (ReferenceEquals(destination, this))
            {
                return;
            }

            if (destination is TransferWallLayoutData typedDestination)
            {
                CopyValuesTo(typedDestination);
            }
        }

        private void CopyValuesTo(TransferWallLayoutData destination)
        {
            destination.SourceIndex = SourceIndex;
        }
        #endregion
        #endregion
    }
}
