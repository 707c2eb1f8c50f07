/*
 * Holds the color of a marker as dialog data that can be copied, cloned, compared, serialized, and
 * loaded from or saved to configuration defaults. The single markerColor field is the whole state.
 * The copy constructor, Clone and CopyValuesTo all end in the private CopyValuesTo overload that
 * copies it, and Equals and GetHashCode use only it. GetObjectData writes it under the key
 * "MarkerColor", which the serialization constructor and the configuration methods read back.
 * ReadDefaults and WriteDefaults first switch to a sub category when the data is embedded, then
 * read or write that same key.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// Serializable so that the protected constructor and GetObjectData round-trip the color;
	/// ICloneable is met by Clone, which goes through the copy constructor.
	/// </summary>
	[Serializable]
	public class MarkerProperties : CyDialogData, ICyDialogDefaultsProvider, ICloneable
	{
		#region Attributes
		//------------------------------------------------------------------------------------------------------------------
		// Attributes
		//------------------------------------------------------------------------------------------------------------------
		private Color		markerColor;
		#endregion Attributes

		public MarkerProperties ()
		{
			// A new instance is black until a setter, a copy or ReadDefaults changes it.
			this.markerColor	= Color.Black;
		}

		#region CopyConstructors
		//------------------------------------------------------------------------------------------------------------------
		// CopyConstructors
		//------------------------------------------------------------------------------------------------------------------	
		public MarkerProperties (MarkerProperties source)
			: base (source)
		{	
			// Inside this class the call binds to the private CopyValuesTo(MarkerProperties)
			// overload, which matches this more closely than CyDialogData, so the color is copied
			// directly after base(source) has copied the base part.
			source.CopyValuesTo (this);
		}
		#endregion CopyConstructors

		/// <summary>
		/// New marker properties with the default values (a black marker).
		/// </summary>
		public static MarkerProperties Default
		{
			// Each read builds a new instance, so callers can change the result without affecting
			// any other default.
			get { return new MarkerProperties(); }
		}

        /// <summary>
        /// Reads back the value GetObjectData stored under "MarkerColor"; the key string must stay
        /// the same in both places.
        /// </summary>
        protected MarkerProperties(SerializationInfo info, StreamingContext context)
        {
			// Reset the property value using the GetValue method.
            markerColor		= (Color) info.GetValue ("MarkerColor", typeof (Color));
        }

		#region Properties
		//------------------------------------------------------------------------------------------------------------------
		// Properties
		//------------------------------------------------------------------------------------------------------------------	
		[AssignableProperty(typeof(ResourceHelper), "strColor", AssignablePropertyType.Caption)]
		public Color MarkerColor
		{
			get { return markerColor; }
			set { markerColor = value; }
		}
		#endregion Properties

		#region Operator_Overloads
		//------------------------------------------------------------------------------------------------------------------
		// Operator_Overloads
		//------------------------------------------------------------------------------------------------------------------			
		public static bool operator == (MarkerProperties markerProps1, MarkerProperties markerProps2)
		{	
			// Check for null and compare run-time types.
			if ((object) markerProps1 == (object) markerProps2) return true;
			// Reference-equal operands, including two nulls, are equal; exactly one null is
			// unequal; otherwise Equals decides by color.
			if (((object) markerProps1 == null) || ((object) markerProps2 == null)) return false;

			return markerProps1.Equals (markerProps2);
		}
		
		/// <summary>
		/// Defined through == so that both operators always agree, including on null operands.
		/// </summary>
		public static bool operator != (MarkerProperties markerProps1, MarkerProperties markerProps2)
		{	
			return !(markerProps1 == markerProps2);
		} 
		#endregion Operator_Overloads

		#region Base_Methods
		//------------------------------------------------------------------------------------------------------------------
		// Base_Methods
		//------------------------------------------------------------------------------------------------------------------			
		public override bool Equals(object obj)
		{	
			// Check for null and compare run-time types.
			if ((obj == null)) return false;
			// The as cast yields null for objects of any other type, and the != below uses the
			// overload above, which reduces to a reference test against null.
			MarkerProperties markerProps = obj as MarkerProperties;

			if(markerProps != (MarkerProperties) null)
			{
				// System.Drawing Color equality also compares whether a color is named, so
				// Color.Black and Color.FromArgb(255, 0, 0, 0) count as different markers here.
				return (this.markerColor == markerProps.markerColor);
			}

			return false;
		}
		
		public override int GetHashCode ()
		{	
			// Uses only the color, matching Equals, so instances that compare equal also hash
			// alike.
			return this.markerColor.GetHashCode();
		}

		/// <summary>
		/// The checks run in order: a null destination throws, copying onto itself does nothing,
		/// and a destination that is not MarkerProperties throws before anything is written.
		/// </summary>
		public override void CopyValuesTo (CyDialogData destination)
		{	
			if (destination == null) throw new BaseArgumentNullException ("destination");
			if ((object) (destination) == (object) this) return;
			
			MarkerProperties destLineProps = destination as MarkerProperties;
			if (destLineProps == (MarkerProperties) null) throw new BaseArgumentException ("destination is not of type MarkerProperties", "destination");

			CopyValuesTo (destLineProps);
		}

        #region ICyDialogDefaultsProvider interface methods

        /// <summary>
        /// Returns false only when no category is available; otherwise it always sets the color,
        /// falls back to black when the "MarkerColor" option is missing or has no value, and
        /// returns true.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Get the current config category
            CyConfigCategory category = eventArgs.ConfigCategory;

            // Check whether this is an embedded dialog data object
            if (GlobalConfig.IsEmbeddedCategory(category, this))
            {
                // Create a sub category for this dialog
                category = GlobalConfig.CreateSubCategory(category, this, eventArgs.PrefixIndex);
            }

            // Abort when there is no valid category
            if (category == null) return false;

            CyConfigOption opt = category.Options["MarkerColor"];
            if (opt != null && opt.Value != null)
                markerColor = (Color)opt.Value;
            else
                markerColor = Color.Black;
            return true;

        }

        /// <summary>
        /// Chooses the category the same way ReadDefaults does, so a later ReadDefaults with equal
        /// event arguments finds the stored color. The result is whatever PersistChanges reports;
        /// if the indexer yields no option, nothing is written but persisting still runs.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Get the current config category
            CyConfigCategory category = eventArgs.ConfigCategory;

            // Check whether this is an embedded dialog data object
            if (GlobalConfig.IsEmbeddedCategory(category, this))
            {
                // Create a sub category for this dialog
                category = GlobalConfig.CreateSubCategory(category, this, eventArgs.PrefixIndex);
            }

            // Abort when there is no valid category
            if (category == null) return false;

            // Store the dialog data into the succeed category
            CyConfigOption option = category.Options["MarkerColor", true];
            if (option != null) option.Value = markerColor;

            // Persist the changes
            return category.Configuration.PersistChanges();
        }
        #endregion

        /// <summary>
        /// Builds the copy with the copy constructor, so both the base data and the color carry
        /// over.
        /// </summary>
        public override object	Clone ()
		{
			return new MarkerProperties (this);
		}

		/// <summary>
		/// Base data is written first, then the color under the key the serialization constructor
		/// reads.
		/// </summary>
		public override void GetObjectData (SerializationInfo info, StreamingContext context)
		{		
			base.GetObjectData (info, context);

			// Add the Property.
			info.AddValue ("MarkerColor", markerColor);
		}
        #endregion Base_Methods


        #region Private_Methods
        //------------------------------------------------------------------------------------------------------------------
        // Private_Methods
        //------------------------------------------------------------------------------------------------------------------		
        private void CopyValuesTo(MarkerProperties destination)
		{	
			// Every copy path ends here, so a field added to this class has to be copied here as
			// well to reach copies and clones.
			destination.markerColor			= this.markerColor;			
		}
		#endregion Private_Methods
	}
}
