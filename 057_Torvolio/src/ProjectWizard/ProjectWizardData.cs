/*
 * Holds the project number, the customer number and the owner, site and planner address data that
 * the project wizard page works with. A new instance starts with empty address objects. When a
 * document is open, it takes over the owner and site values stored in that document. Clone and
 * CopyValuesTo both go through the private Copy, which transfers address contents into the
 * destination's own objects instead of handing over the source's objects.
 */
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.PlugIns.StartWizard;

namespace ProjectWizard
{
    partial class ProjectWizardData : CyDialogData, ICyWizardPageProvider, ICyDialogDefaultsProvider
    {
        private string number;
        private string customer;
        private ProjectOwnerAdressData ownerData;
        private ProjectSiteAdressData siteData;
        private ProjectPlannerAdressData plannerData;

        /// <summary>
        /// The three address objects are created first because Copy writes into the destination's
        /// existing ones.
        /// </summary>
        public ProjectWizardData(ProjectWizardData source)
        {
            ownerData = new ProjectOwnerAdressData();
            PlannerData = new ProjectPlannerAdressData();
            siteData = new ProjectSiteAdressData();
            Copy(source, this);
        }
        public ProjectWizardData()
        {
            ownerData = new ProjectOwnerAdressData();
            siteData = new ProjectSiteAdressData();
            PlannerData = new ProjectPlannerAdressData();
            // Without an active document the defaults stay empty; planner data is not read from
            // the document here.
            if (Application.ActiveDocument == null)
                return;
            ProjectOwnerAdressData oldOwner = Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectOwnerAdressData)) as ProjectOwnerAdressData;
            if (oldOwner != null)
                oldOwner.CopyValuesTo(ownerData);
            ProjectSiteAdressData oldSite = Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectSiteAdressData)) as ProjectSiteAdressData;
            if (oldSite != null)
                oldSite.CopyValuesTo(siteData);
        }
        /// <summary>
        /// A setter call replaces the object itself, and Copy then reads or writes whatever object
        /// is assigned, so it must not be null when copying.
        /// </summary>
        public ProjectSiteAdressData SideData
        {
            get
            {
                return siteData;
            }
            set
            {
                siteData = value;
            }
        }
        public ProjectOwnerAdressData OwnerData
        {
            get
            {
                return ownerData;
            }
            set
            {
                ownerData = value;
            }
        }
        public string ProjectNumber
        {
            get
            {
                return number;
            }
            set
            {
                number = value;
            }
        }
        public string CustomerNumber
        {
            get
            {
                return customer;
            }
            set
            {
                customer = value;
            }
        }
        public ProjectPlannerAdressData PlannerData
        {
            get
            {
                return plannerData;
            }
            set
            {
                plannerData = value;
            }
        }
        public override void CopyValuesTo(CyDialogData destination)
        {
            ProjectWizardData data = destination as ProjectWizardData;
            // A destination of any other type is ignored silently.
            if (data != null)
                Copy(this, data);
        }
        public override object Clone()
        {
            return new ProjectWizardData(this);
        }
        public bool AddWizardPages(CyWizardPageArgs args)
        {
            if (args == null)
                return false;
            // A null args yields false and adds nothing; otherwise a single base page that
            // receives this instance is added.
            ProjectBaseWizardPage newPage = new ProjectBaseWizardPage();
            newPage.SetDataReference(this);
            args.WizardDialog.AddWizardPage(newPage);
            return true;
        }
        private static void Copy(ProjectWizardData source, ProjectWizardData destination)
        {
            // The two number strings are assigned directly; each address object transfers its
            // values through its own CopyValuesTo.
            source.ownerData.CopyValuesTo(destination.ownerData);
            destination.number = source.number;
            destination.customer = source.customer;
            source.siteData.CopyValuesTo(destination.siteData);
            source.plannerData.CopyValuesTo(destination.plannerData);
        }
    }
}
