/*
 * Wizard data for changing a wall layout: on top of the shared WallLayoutData values it carries
 * one layer index. It registers two change-layout pages that both work on this same object, and it
 * keeps the index when cloned or when values are copied into another instance of this type.
 */
using System;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    public class EditWallLayoutData : WallLayoutData, ICloneable
    {
        #region Fields
        #region private
        /// <summary>
        /// Starts at -1 and is stored exactly as set; nothing here checks its range.
        /// </summary>
        private int m_nFixedLayerIdx = -1;
        #endregion
        #endregion

        #region Constructors
        public EditWallLayoutData(ItemListSearchOptions searchOptions) : base(searchOptions)
        {
        }

        public EditWallLayoutData(EditWallLayoutData source) : base(source)
        {
            m_nFixedLayerIdx = source.m_nFixedLayerIdx;
        }
        #endregion

        #region Properties
        #region public
        public int FixedLayer
        {
            get
            { return m_nFixedLayerIdx; }
            set
            { m_nFixedLayerIdx = value; }
        }
        #endregion
        #endregion

        #region Overrides
        #region public
        /// <summary>
        /// With null args no page is added and false is returned; the two page titles differ only
        /// in the number put into the format string.
        /// </summary>
        public override bool AddWizardPages(CyWizardPageArgs args)
        {
            if (args == null)
            {
                return false;
            }

            WallChangeLayoutWizardPage1 page1 = new WallChangeLayoutWizardPage1();
            page1.SetDataReference(this);
            page1.Text = string.Format(Resources.Strings.strEditLayout, "1");
            args.WizardDialog.AddWizardPage(page1);

            WallChangeLayoutWizardPage2 page2 = new WallChangeLayoutWizardPage2();
            page2.SetDataReference(this);
            page2.Text = string.Format(Resources.Strings.strEditLayout, "2");
            args.WizardDialog.AddWizardPage(page2);
            return true;
        }

        public override object Clone()
        {
            return new EditWallLayoutData(this);
        }

        /// <summary>
        /// The base copy runs first. The index is copied only when the destination is also an
        /// EditWallLayoutData, so any other WallLayoutData target gets the shared values alone.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            base.CopyValuesTo(destination);

            if (destination is EditWallLayoutData typedDestination)
            {
                CopyValuesTo(typedDestination);
            }
        }

        private void CopyValuesTo(EditWallLayoutData destination)
        {
            destination.m_nFixedLayerIdx = m_nFixedLayerIdx;
        }

        #endregion
        #endregion
    }
}
