using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// A base class encapsulating project address information.
	/// </summary>
	[Serializable]
	[ClassVersionAttribute(2)]
	public abstract class ProjectAdressData : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region Private fields

		private string title;
		private string name;
		private string street1;
		private string street2;
		private string town;
		private string remarks;
		private string postalcode;
        private string country;
        private string country_name;
        #endregion

        #region Construction

        /// <summary>
        /// A protected constructor.
        /// </summary>
        protected ProjectAdressData()
            : base()
        {
            // New objects are stamped with the current layout version 2, which the deserialization
            // constructor compares against.
            DataVersion = 2;
            title = String.Empty;
            name = String.Empty;
            street1 = String.Empty;
            street2 = String.Empty;
            town = String.Empty;
            remarks = String.Empty;
            postalcode = String.Empty;
            // The default country is the two-letter language code of the current UI culture, so it
            // depends on the machine that creates the object.
            country = Application.CurrentCulture.TwoLetterISOLanguageName;
            country_name = string.Empty;
        }

		/// <summary>
		/// A protected overloaded constructor.
		/// </summary>
		/// <param name="source">A reference to the source object.</param>
		/// <exception cref="BaseArgumentNullException"><b>BaseArgumentNullException</b>
		/// The exception that is thrown when the source argument is a <i>null</i>-reference.</exception>
		protected ProjectAdressData(ProjectAdressData source) 
            : base(source)
        {
			if(source == null)
				throw new BaseArgumentNullException("source", "Trying to initialize a 'ProjectAdressData' object using a null reference.");

            // Copying is delegated to the private helper so that the copy constructor and
            // CopyValuesTo fill exactly the same fields.
            source.AssignTo(this);
		}

		/// <summary>
		/// A protected constructor supporting serialization.
		/// </summary>
		/// <param name="info">The serialization information object.</param>
		/// <param name="context">The streaming context object.</param>
		protected ProjectAdressData(SerializationInfo info, StreamingContext context) 
            : base(info, context)
        {
			title		= (string)info.GetValue("Title",	typeof (string));
			name		= (string)info.GetValue("Name",		typeof (string));
			street1		= (string)info.GetValue("Street1",	typeof (string));
			street2		= (string)info.GetValue("Street2",	typeof (string));
			town		= (string)info.GetValue("Town",		typeof (string));
            // Data saved at version 0 carries no remarks entry, so the field falls back to an
            // empty string instead of failing the lookup.
            if (DataVersion >= 1)
                remarks = (string)info.GetValue("Remarks", typeof(string));
            else
                remarks = string.Empty;
            // Version 2 data is expected to hold the postal code and country entries; if any of
            // them is absent, all three fall back to the constructor defaults together.
            if (DataVersion >= 2)
            {
                try
                {
                    postalcode = (string)info.GetValue("PostalCode", typeof(string));
                    country = (string)info.GetValue("CountryCode", typeof(string));
                    country_name = (string)info.GetValue("CountryName", typeof(string));
                }
                catch
                {
                    postalcode      = string.Empty;
                    country         = Application.CurrentCulture.TwoLetterISOLanguageName;
                    country_name    = string.Empty;
                }
            }
            else
            {
                // Before version 2 the postal code was stored inside the town text, so it is split
                // out here after the defaults are set.
                postalcode      = string.Empty;
                country         = Application.CurrentCulture.TwoLetterISOLanguageName;
                country_name    = string.Empty;
                ParseTownAndPostalCode();
            }       
        }
		#endregion

		#region Public properties

		/// <summary>
		/// Gets and sets the title.
		/// </summary>
		public string Title
		{
			get { return title; }
			set { title = value; }
		}

		/// <summary>
		/// Gets and sets the name.
		/// </summary>
		public string Name
		{
			get { return name; }
			set { name = value; }
		}

		/// <summary>
		/// Gets and sets street name.
		/// </summary>
		public string Street1
		{
			get { return street1; }
			set { street1 = value; }
		}

		/// <summary>
		/// Gets and sets additional street information.
		/// </summary>
		public string Street2
		{
			get { return street2; }
			set { street2 = value; }
		}

		/// <summary>
		/// Gets and sets the town information.
		/// </summary>
		public string Town
		{
			get { return town; }
			set { town = value; }
		}

		/// <summary>
		/// Gets and sets customized remarks to the address. 
		/// </summary>
		public string Remarks
		{
			get { return remarks; }
			set { remarks = value; }
		}

        /// <summary>
        /// Gets and sets the postal code of the town.
        /// </summary>
        public string PostalCode
        {
            get { return postalcode; }
            set { postalcode = value; }
        }

        /// <summary>
        /// Holds the two-letter code taken from the culture's language, not a code looked up from
        /// the address.
        /// </summary>
        public string CountryCode
        {
            get { return (country); }
            set { (country) = value; }
        }

        #endregion

        #region Public methods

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

            // Copying onto itself is skipped because it would change nothing.
            if (destination == this)
                return;

            // A destination of another dialog data type is silently left unchanged rather than
            // rejected.
            ProjectAdressData data = destination as ProjectAdressData;
            if (data == null)
                return;

            AssignTo(data);
        }

		/// <summary>
		/// Reads the last used user values.
		/// </summary>
		/// <param name="eventArgs">A reference to the event argument object providing the configuration category object.</param>
		/// <returns>If the operation succeed the method returns <i>true</i>, otherwise <i>false</i>.</returns>
		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// ReadDefaults assumes eventArgs is non-null; a missing category reports failure
			// instead.
			CyConfigCategory category = eventArgs.ConfigCategory;
			if( category == null ) 
				return false;

			// Each option is applied only when it exists and holds a value, so absent keys keep
			// the current field values. Country code and name are never read from the defaults.
			CyConfigOption option = category.Options["Name"];
			if( option != null && option.Value != null )
				name = (string)option.Value;

            option = category.Options["Title"];
            if (option != null && option.Value != null)
                title = (string)option.Value;

            option = category.Options["Street1"];
			if( option != null && option.Value != null )
				street1	= (string)option.Value;

			option = category.Options["Street2"];
			if( option != null && option.Value != null )
				street2 = (string)option.Value;

            option = category.Options["Town"];
            if (option != null && option.Value != null)
                town = (string)option.Value;
        
            option = category.Options["Remarks"];
            if (option != null && option.Value != null)
                remarks = (string)option.Value;
            
            option = category.Options["PostalCode"];
            if (option != null && option.Value != null)
                postalcode = (string)option.Value;

            return true;
		}

	    /// <summary>
		/// Saves the last used user values.
		/// </summary>
		/// <param name="eventArgs">A reference to the event argument object providing the configuration category object.</param>
		/// <returns>If the operation succeed the method returns <i>true</i>, otherwise <i>false</i>.</returns>
		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if( category == null ) 
				return false;

			// The second indexer argument is passed so a missing option is created before writing.
			// Country code and name are never written to the defaults.
			CyConfigOption option = category.Options["Name", true];
			if( option != null )
				option.Value = name;

            option = category.Options["Title", true];
            if (option != null)
                option.Value = title;

            option = category.Options["Street1", true];
			if( option != null )
				option.Value = street1;

			option = category.Options["Street2", true];
			if( option != null )
				option.Value = street2;

            option = category.Options["Town", true];
            if (option != null)
                option.Value = town;

            option = category.Options["Remarks", true];
            if (option != null)
                option.Value = remarks;

            option = category.Options["PostalCode", true];
            if (option != null)
                option.Value = postalcode;

			// The result reflects only whether the configuration could be persisted.
			return category.Configuration.PersistChanges();
		}

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The version is set before the base call so the base writes version 2 into the
            // stream.
            DataVersion = 2;

            base.GetObjectData(info, context);

            info.AddValue("Title", title);
            info.AddValue("Name", name);
            info.AddValue("Street1", street1);
            info.AddValue("Street2", street2);
            info.AddValue("Town", town);
            info.AddValue("Remarks", remarks);
            info.AddValue("PostalCode", postalcode);
            info.AddValue("CountryCode", CountryCode);
            info.AddValue("CountryName", country_name);
        }
        #endregion

        #region Abstract interface

        /// <summary>
        /// Adds the dialog pages to the specified queue.
        /// </summary>
        /// <param name="args">The arguments object with the page queue.</param>
        public abstract bool AddDialogPages(CyDialogPageArgs args);
        #endregion

        #region Private Helpers
        /// <summary>
        /// Private fields of the destination are written directly, so this copies only the state
        /// declared in this class.
        /// </summary>
        private void AssignTo(ProjectAdressData destination)
        {
            destination.title = title;
            destination.name = name;
            destination.street1 = street1;
            destination.street2 = street2;
            destination.town = town;
            destination.remarks = remarks;
            destination.postalcode = postalcode;
            destination.CountryCode = this.CountryCode;
            destination.country_name  = this.country_name;
        }

        /// <summary>
        /// In der Version 1 wurde die Postleitzahl noch in das Ortsfeld hinein geschrieben.
        /// Um die Postleitzahl separiert zu halten, wird dieser Wert hier wieder separiert.
        /// </summary>
        private void ParseTownAndPostalCode()
        {
            // Splits at the first space: "12345 Springfield" gives postal code "12345" and town
            // "Springfield". No space, or a leading space, leaves both fields as they are.
            string tmp = town;
            int index = tmp.IndexOf(" ");
            // This assumes town is non-null; deserialized values are taken unchecked.
            if (index <= 0)
                return;

            postalcode = tmp.Substring(0, index);
            town = tmp.Substring(index + 1);
        }
        #endregion
    };

}
