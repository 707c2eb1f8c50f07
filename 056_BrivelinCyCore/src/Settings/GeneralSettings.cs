/*
 * Holds the file-dialog choice and the network licence options: a network flag, a licence file
 * path and a check interval. The setters for the three network values also write the matching
 * static fields of MatrixAPI, so each assignment through those properties takes effect there at
 * once. ReadDefaults goes through the properties for the network values, while WriteDefaults
 * stores the fields and persists the configuration. AddDialogPages puts a GeneralSettingsPage
 * bound to this object into the settings dialog tree.
 */
using CS_NET_Hardlock_Matrix;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings 
{
	/// <summary>
	/// Provides general settings data
	/// </summary>
	public class GeneralSettings : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider 
	{

		#region BeginInit, EndInit
		/// <summary>
		/// Clone constructor. Creates an object of this class AND copies
		/// all values from source to this.
		/// </summary>
		/// <param name="source"></param>
		public GeneralSettings(GeneralSettings source) : base(source) 
		{
			// The copy goes through CopyValuesTo, so during construction the new object's setters
			// push the source's network flag and licence path to MatrixAPI.
			source.CopyValuesTo(this);
		}


		/// <summary>
		/// Default constructor
		/// </summary>
		public GeneralSettings() : base() 
		{
		}
		#endregion


        public bool UseWindowsFileDialog
        {
            get {
                
                return useWindowsFileDialog;
            }
            set
            {
                useWindowsFileDialog = value;
            }
        }

        public bool UseNetwork
        {
            get
            {
                return useNetwork;
            }
            set
            {
                // The chained assignment stores the value in the field and in MatrixAPI.useNetwork
                // in one step.
                MatrixAPI.useNetwork = useNetwork = value;
            }
        }

        public string LicenceNetFilePath
        {
            get {
                return licenceNetFilePath;
            }
            set
            {
                MatrixAPI.licenceNetFilePath = licenceNetFilePath = value;
            }
        }

        public double NetWorkCheckInterval
        {
            get { return netWorkCheckInterval; }
            set { MatrixAPI.netWorkCheckInterval = netWorkCheckInterval = value; }
        }

        #region ICyDialogDatasProvider
        /// <summary>
        /// Copies the values to the given CyDialogData object
        /// </summary>
        /// <param name="destination">Destination for copying</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                // copy not necessary 
                return;
            }

            // check object types
            GeneralSettings generalData = destination as GeneralSettings;
            // A destination that is not a GeneralSettings is left unchanged.
            if (generalData == null)
            {
                return;
            }

            // copy members
            DeepCopyMembersTo(generalData);
        }
        #endregion
        #region ICyDialogPageProvider Members

        /// <summary>
        /// Returns false only when args is null; otherwise one page is created and attached.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
            {
                return false;
            }
            
            GeneralSettingsPage page = new GeneralSettingsPage();

            // The page receives a reference to this object, not a copy, so edits made on the page
            // land on these settings.
            page.SetDataReference(this);
            page.ListImage = ResourceHelper.LoadBitmap ("SHEET0023");
            page.TreeImage = null;

            // With a parent node the page nests under it; otherwise it goes to the top level of
            // the page container.
            if (args.ParentPageNode != null)
            {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else
            {
                args.PageContainer.PageNodes.Add(page);
            }
            return true;
        }
        #endregion

        #region ICyDialogDefaultsProvider Members
        /// <summary>
        /// Liest die Default-Werte aus der Konfigurationsdatei.
        /// </summary>
        /// <param name="eventArgs">Event-Parameter</param>
        /// <returns>Flag, ob Default-Einstellung existieren</returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {		
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
            {
                return false;
            }

            // read the values
            useWindowsFileDialog = category.GetValue<bool>("UseWindowsFileDialog", false);
            // Assigning through the property rather than the field also sets MatrixAPI.useNetwork.
            UseNetwork = category.GetValue<bool>("UseNetwork", false);
            // The fallback is MatrixAPI's current interval. When the key is missing, the interval
            // keeps the value MatrixAPI already has, and the setter writes it to both places.
            NetWorkCheckInterval = category.GetValue<double>("NetWorkCheckInterval", CS_NET_Hardlock_Matrix.MatrixAPI.netWorkCheckInterval);

            string tempPath = string.Empty;
            category.ReadEntry("LicenceNetFilePath", ref tempPath);
            // An empty or missing entry leaves licenceNetFilePath as it was, for example the
            // initial "Lic.NET", and MatrixAPI's path is not assigned in that case.
            if (tempPath != string.Empty)
                LicenceNetFilePath = tempPath;


            return true;
        }

        /// <summary>
        /// Schreibt die Default-Werte in die Konfigurationsdatei
        /// </summary>
        /// <param name="eventArgs">Event-Parameter</param>
        /// <returns>Alles OK?</returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
            {
                return false;
            }

            // write the values
            category.SetValue("UseWindowsFileDialog", useWindowsFileDialog);
            // The fields are written directly, so no MatrixAPI value changes here.
            category.SetValue("UseNetwork", useNetwork);
            category.SetValue("NetWorkCheckInterval", netWorkCheckInterval);
            category.SetValue("LicenceNetFilePath", licenceNetFilePath);

            

            // persist the changes
            return category.Configuration.PersistChanges();
        }
        #endregion

        #region Cloning

        public override object Clone()
        {
            return new GeneralSettings(this);
        }

        /// <summary>
        /// UseNetwork and LicenceNetFilePath go through their properties and so also update
        /// MatrixAPI. The interval goes to the field only, so a copy leaves MatrixAPI's interval
        /// untouched.
        /// </summary>
        private void DeepCopyMembersTo(GeneralSettings destination)
        {
            destination.useWindowsFileDialog = useWindowsFileDialog;
            destination.UseNetwork = useNetwork;
            destination.LicenceNetFilePath = licenceNetFilePath;
            destination.netWorkCheckInterval = netWorkCheckInterval;
        }
        #endregion

        private bool useWindowsFileDialog;
        private bool useNetwork;
        /// <summary>
        /// These initial values hold until ReadDefaults or a setter changes them. Construction
        /// alone does not push them to MatrixAPI.
        /// </summary>
        private string licenceNetFilePath = "Lic.NET";
        private double netWorkCheckInterval = 30.0;



    }
}
