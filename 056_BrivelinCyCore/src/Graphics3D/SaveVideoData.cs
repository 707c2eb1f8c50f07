/*
 * Holds a frame rate and a save path as dialog data whose editing UI is SaveVideoDialog. The copy
 * constructor, CopyValuesTo and Clone all end in the private CopyValues, which assigns both
 * fields. The serialization constructor and GetObjectData use the same two keys, and ReadDefaults
 * and WriteDefaults use those keys in a configuration category with fallbacks of 25 and an empty
 * string. Two instances are equal when their frame rates match exactly and their paths match
 * ignoring case.
 */
namespace Torvolio.CyCore.Graphics3D
{
    using System;
    using System.Runtime.Serialization;

    using Torvolio.PrilaZo;
	using Torvolio.PrilaZo.Attributes;
	using Torvolio.PrilaZo.Configuration;
    
	using Torvolio.CyGUI.Base;
	
	
	/// <summary>
	/// Summary description for SaveVideoData.
	/// </summary>
	[Serializable]
	public class SaveVideoData : CyDialogData, ICyDialogDefaultsProvider
	{
		private double frameRate;
		private string savePath;
		
		
		public SaveVideoData()
			: base()
		{
			// Matches the fallback in ReadDefaults, so a new instance and a missing configuration
			// entry give the same values.
			this.frameRate = 25.0;
			this.savePath = String.Empty;
		}
		public SaveVideoData(SaveVideoData source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			// Copies the source's fields into this new instance after base(source) has copied the
			// base state.
			source.CopyValues(this);
		}
		protected SaveVideoData(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// These keys must match the ones written in GetObjectData, or deserialization fails to
			// find the values.
			this.frameRate = info.GetDouble("frameRate");
			this.savePath = info.GetString("savePath");
		}		
		public double FrameRate
		{
			get 
			{ 
				return frameRate; 
			}
			set 
			{ 
				this.frameRate = value; 
			}
		}
		public string SavePath
		{
			get 
			{ 
				return savePath; 
			}
			set 
			{ 
				this.savePath = value; 
			}
		}
		public static bool operator ==(SaveVideoData saveData1, SaveVideoData saveData2)
		{
			if (Object.ReferenceEquals(saveData1, saveData2))
				return true;

			if (Object.ReferenceEquals(saveData1, null) || Object.ReferenceEquals(saveData2, null))
				return false;

			// Reached only when both sides are non-null and are different references.
			return saveData1.Equals((object)saveData2);
		}
		public static bool operator !=(SaveVideoData saveData1, SaveVideoData saveData2)
		{
			return !(saveData1 == saveData2);
		}
		public override bool Equals (object obj)
		{
			if (obj == null)
				return false;
		
			SaveVideoData saveData = obj as SaveVideoData;
			if ( saveData == null)
				return false;

			// double.Equals treats NaN as equal to NaN but tells 25.0 apart from 25.0001. The path
			// comparison ignores case in the current culture, so "C:\Out" equals "c:\out".
			return (
					frameRate.Equals (saveData.frameRate)
					&&
					string.Compare(savePath, saveData.savePath, true) == 0
				   );
		}
		public override int GetHashCode ()
		{
			// The path hash ignores case in the current culture, like Equals, so paths that differ
			// only in case hash alike; a null path adds 0.
			return frameRate.GetHashCode() ^ (savePath == null ? 0 : StringComparer.CurrentCultureIgnoreCase.GetHashCode(savePath));
		}	


        #region Overriden methods

        /// <summary>
        /// Gets a localized string used as title for the CyDialog.
        /// </summary>
        public override string DialogTitle
        {
            get
            {
                return ResourceHelper.GetString("strFillProperties");
            }
        }
        /// <summary>
        /// Copy all values from another instance of this type to this instance.
        /// </summary>
        /// <remarks> Note that the 'destination' instance typically will be passed to the DialogFinished event.</remarks>
        public override void CopyValuesTo(CyDialogData destination)
        {
			// A null destination throws, and copying onto itself returns without change.
			if (object.ReferenceEquals(destination, null))
				throw new BaseArgumentNullException("destination");

			// Check that we are not copying from itself.
			if(object.ReferenceEquals(destination, this))
				return;

			// Any other CyDialogData subtype is rejected with BaseArgumentException.
			SaveVideoData destData = (destination as SaveVideoData);
            if (destData == null)
                throw new BaseArgumentException("Parameter has not type 'SaveVideoData'.", "destination");

            this.CopyValues(destData);
        }
        /// <summary>
        /// Gets the type used to show user interface for user to edit this CyDialogData instance.
        /// </summary>
        public override Type DialogType
        {
            get
            {
                return typeof(SaveVideoDialog);
            }
        }
        #endregion // Overriden methods


		#region ICyDialogDefaultsProvider Members

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
				return false;

			// Entries missing from the category fall back to 25 and an empty string, the same as
			// the constructor.
			this.frameRate = category.GetValue<double>("frameRate", 25);
			this.savePath = category.GetValue<string>("savePath", "");
			return true;
		}
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
				return false;

			category.SetValue("frameRate", this.frameRate);
			category.SetValue("savePath", this.savePath);
			// Returns the result of PersistChanges; it returns false if the category is missing or
			// persisting fails.
			return category.Configuration.PersistChanges();
		}
		#endregion // ICyDialogDefaultsProvider Members

		
		#region ICloneable members

		/// <summary>
		/// Creates a copy of this object instance.
		/// </summary>
		/// <returns>A copy of this object.</returns>
		public override object Clone()
		{
			// Cloning goes through the copy constructor, so the clone receives the base state plus
			// both fields.
			return new SaveVideoData(this);
		}
		#endregion // ICloneable members


		#region ISerializable members

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);
			// These keys are read back by the protected serialization constructor; changing one
			// side alone breaks reading stored data.
			info.AddValue("frameRate", frameRate);
			info.AddValue("savePath", savePath);
		}
		#endregion // ISerializable members


        private void CopyValues(SaveVideoData destination)
        {
			destination.frameRate = this.frameRate;
			destination.savePath = this.savePath;
        }
	}
}
