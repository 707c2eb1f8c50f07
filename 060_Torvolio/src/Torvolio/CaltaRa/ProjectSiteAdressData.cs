using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;



namespace Torvolio.CaltaRa
{
	/// <summary>
	/// Address data of the project site.
	/// </summary>
	[Serializable]
	[ClassVersionAttribute(4)]
	public class ProjectSiteAdressData : ProjectAdressData
	{
		#region Construction

		/// <summary>
		/// Simple constructor.
		/// </summary>
		public ProjectSiteAdressData() : base()
		{
			// New sites start with an empty project number and preset coordinates.
			projectNumber	= string.Empty;
			latitude		= 52.11;
			longitude		= 9.36;
		}

		/// <summary>
		/// The constructor creating a new project site address object as a copy of another one.
		/// </summary>
		/// <param name="source">A reference to the source object.</param>
		/// <exception cref="BaseArgumentNullException"><b>BaseArgumentNullException</b>
		/// The exception that is thrown when the source argument is a <i>null</i>-reference.</exception>
		public ProjectSiteAdressData(ProjectSiteAdressData source) : base(source)
		{
			// The base constructor has already copied the address fields; this adds the
			// site-specific ones.
			source.AssignTo(this);
		}

		/// <summary>
		/// A protected constructor needed for deserialization.
		/// </summary>
		/// <param name="info">The serialization information object.</param>
		/// <param name="context">The streaming context object.</param>
		protected ProjectSiteAdressData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			try
			{
				// Coordinates and the project number are present from version 3 on, and the owner
				// flag from version 4 on.
				if(DataVersion > 2)
				{
					longitude		= info.GetDouble("Longitude");
					latitude		= info.GetDouble("Latitude");
					projectNumber	= info.GetString("ProjectNumber");
				}
				if(DataVersion > 3)
				{
					siteIsOwner		= info.GetBoolean("SiteIsOwner");
					latitude		= info.GetDouble("Latitude");
					projectNumber	= info.GetString("ProjectNumber");		
				}
			}
			catch(Exception e)
			{
				Logging.Log(this, e.Message);
			}
		}
		#endregion

		#region Serialization

		/// <summary>
		/// Returns serialized object data.
		/// </summary>
		/// <param name="info">The serialization information object.</param>
		/// <param name="context">The streaming context object.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The version is set before the base call so the stream records version 4 for this
			// class.
			DataVersion = 4;

			base.GetObjectData (info, context);

			info.AddValue("Longitude",		longitude);
			info.AddValue("Latitude",		latitude);
			info.AddValue("ProjectNumber",	projectNumber);
			info.AddValue("SiteIsOwner",	siteIsOwner);
		}
		#endregion

		#region Private methods

		private void AssignTo(ProjectSiteAdressData destination)
		{
			destination.projectNumber	= projectNumber;
			destination.longitude		= longitude;
			destination.latitude		= latitude;
			destination.siteIsOwner		= siteIsOwner;
		}

        #endregion

        #region Public methods

        /// <summary>
        /// Adds the dialog pages to the specified queue.
        /// </summary>
        /// <param name="args">The arguments object with the page queue.</param>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
                return false;

            // Site pages reuse the shared address page; only the images and caption differ.
            ProjectAdressDataPage page = new ProjectAdressDataPage();
            page.SetDataReference(this);
            page.ListImage = ResourceHelper.LoadBitmap("imgProjectSite32");
            page.TreeImage = ResourceHelper.LoadBitmap("imgProjectSite16");
            page.Text = ResourceHelper.GetString("strProjectSite");

            // Pages go under the given parent node if there is one, otherwise at the top level of
            // the container.
            CyPageNodeCollection parentNodes = null;
            if (args.ParentPageNode != null)
                parentNodes = args.ParentPageNode.PageNodes;
            else
                parentNodes = args.PageContainer.PageNodes;

            parentNodes.Add(page);

            return true;
		}

		/// <summary>
		/// The Clone method creates a new instance of this object.
		/// </summary>
		/// <returns>A fresh copy of the object.</returns>
		public override object Clone()
		{
			return new ProjectSiteAdressData(this);
		}

        /// <summary>
        /// Copies the values of this object to a desired destination.
        /// </summary>
        /// <param name="destination">The destination object.</param>
        ///<exception cref="BaseArgumentNullException"><b>BaseArgumentNullException</b>
        /// The exception that is thrown when the destination argument is a <i>null</i>-reference.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            // The base copies the address fields; the site fields are copied only when the
            // destination is also a site.
            base.CopyValuesTo(destination);

            ProjectSiteAdressData data = destination as ProjectSiteAdressData;
            if (data == null)
                return;

            this.AssignTo(data);
        }
        #endregion
        #region Private fields

        private string	projectNumber;
		private double	longitude;
		private double	latitude;
		private bool	siteIsOwner;

        private const int curSerializationVersion = 4;
        #endregion
        #region public properties

        /// <summary>
        /// Gets or sets the project number for the project site
        /// </summary>
        public string ProjectNumber
        {
            get { return projectNumber; }
            set { projectNumber = value; }
        }

        /// <summary>
        /// Gets or sets the longitude geodetic position of the project site.
        /// </summary>
        public double Longitude
        {
            get { return longitude; }
            set { longitude = value; }
        }

        /// <summary>
        /// Gets or sets the latitude geodetic position of the project site.
        /// </summary>
        public double Latitude
        {
            get { return latitude; }
            set { latitude = value; }
        }

        /// <summary>
        /// Gets or sets whether the project site is owned by the client.
        /// </summary>
        public bool SiteIsOwner
        {
            get { return siteIsOwner; }
            set { siteIsOwner = value; }
        }

        #endregion
    }
}
