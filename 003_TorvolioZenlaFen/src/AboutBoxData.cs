/*
 * Supplies the data object for the About dialog and builds that dialog's pages. AddDialogPages
 * creates three pages in a fixed order: product information, support, then version. It points each
 * page back at this object, gives each a list image, and hands it to the args. The class declares
 * no fields of its own, so cloning and copying only check their input.
 */
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Infragistics.Win.UltraWinTabbedMdi;
using System.Net.NetworkInformation;
using System.Windows;

namespace Torvolio.ZenlaFen
{
    public class AboutBoxData : CyDialogData, ICyDialogPageProvider
    {
        public AboutBoxData()
        {
        }

        public AboutBoxData(AboutBoxData source)
            : base(source)
        {
        }

        public override object Clone()
        {
            return new AboutBoxData(this);
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            if (object.ReferenceEquals(destination, this))
                return;
            // The destination must be an AboutBoxData. With nothing to copy, this type check is
            // the method's only real work.
            AboutBoxData data = destination as AboutBoxData;
            if (null == data)
                throw new BaseArgumentException("Parameter has not type 'AboutBoxData'.", "destination");
        }

        #region ICyDialogPageProvider Members

        public override string DialogTitle
        {
            get { return Torvolio.PrilaZo.VersionResources.AboutDialogCaption; }
        }

        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // A null args adds no pages and reports false.
            if (null == args)
                return false;

            AboutTorvolioPage page = new AboutTorvolioPage();
            page.SetDataReference(this);
            page.ListImage = Torvolio.PrilaZo.VersionResources.AboutPageIcon;
            // Only this first page gets its Text set here. The other two keep whatever caption
            // they set themselves.
            page.Text = Torvolio.PrilaZo.VersionResources.AboutPageCaption;
            args.AddDialogPage(page);


            AboutSupportPage page1 = new AboutSupportPage(true);
            page1.SetDataReference(this);
            page1.ListImage = ResourceHelper.LoadBitmap("imgAboutSupport32");
            args.AddDialogPage(page1);
          
            AboutVersionPage page2 = new AboutVersionPage(true);
            page2.SetDataReference(this);
            page2.ListImage = ResourceHelper.LoadBitmap("imgAboutVersionPage");
            args.AddDialogPage(page2);
            // Returning true tells the caller that pages were added.
            return true;
        }

        #endregion
    }
}
