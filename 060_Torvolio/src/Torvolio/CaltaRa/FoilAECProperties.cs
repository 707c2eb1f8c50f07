using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Globalization;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa
{
	/// <summary>Object properties for building storeys (Floors).</summary>
	[Serializable]
	[ClassVersion( 15 ) ]
	public class FoilAECProperties : FoilProperties, ICyDialogPageProvider
	{
		#region Fields

		/// <summary>The level of the floor.</summary>
        private double myLevel;

		/// <summary>True if the foil should be ignored by other foils (e.g. snapping), otherwise false.</summary>
        private bool myIgnoreOtherFoils = true;

        /// <summary>True if the qantity of the foil should be ignored, otherwise false (default).</summary>
        private bool myIgnoreQuantities;

		/// <summary>This version required</summary>
		private const int requiredVersion = 15;

		#endregion

		#region Properties
        /// <summary>
        /// The list is also recreated in the constructor and copied in CopyAllTo, so no two
        /// instances share it.
        /// </summary>
        public List<Guid> VisibleViewsGuids { get; set; } = new List<Guid>();

		#endregion

		#region Constructors

		/// <summary>Constructor.</summary>
		public FoilAECProperties() : base( typeof( BFoilAEC ), 0 )
		{
	        VisibleViewsGuids = new List<Guid>();
		}

		/// <summary>Copy constructor.</summary>
		/// <param name="source">Source object containing the properties to be cloned.</param>
		public FoilAECProperties( FoilAECProperties source ) : base( source )
		{
			if ( source == null )
				throw new BaseArgumentNullException( "source", "Trying to initialize a 'FoilAECProperties' object using a null reference." );

			// Copy own data
			source.CopyAllTo( this );
		}

		#endregion

		#region Serialization / Deserialization

		/// <summary>Deserialization Constructor.</summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		protected FoilAECProperties( SerializationInfo info, StreamingContext context ) : base( info, context )
		{
			// Headline Level
			try
			{
				// If "Level" is missing from the stream, the exception is swallowed and the level
				// stays 0.
				this.myLevel = (double)info.GetValue( "Level", typeof( double ) );
			}
			catch { }

			try
			{
				// Each field is read only from data versions that wrote it. Older data keeps the
				// field defaults.
				if ( this.DataVersion >= 4 )
					myIgnoreOtherFoils = info.GetBoolean( "ignoreOtherFoils" );
                 
				if ( this.DataVersion >= 14 )
                 myIgnoreQuantities = info.GetBoolean( "ignoreQuantities" );

				if ( this.DataVersion >= 15 )
				{
					OnlyInOneFoilVisible = info.GetBoolean( "OnlyInOneFoilVisible" );
				    try
				    {
				        VisibleViewsGuids = info.GetValue( "VisibleViewsGuids", typeof( List<Guid> ) ) as List<Guid>;
				    }
				    catch
				    {
				        // An unreadable view list falls back to an empty list rather than null.
				        VisibleViewsGuids = new List<Guid>();
                    }
                }
			}
			catch
			{
				// Any failure in this block sets IgnoreOtherFoils to false, even though the
				// default for a new object is true.
				myIgnoreOtherFoils = false;
			}
		}

		#endregion

		#region Interface Implementations

		#region Properties

		/// <summary>Gets or sets the level.</summary>
		public double Level
		{
			get { return myLevel; }
			set { myLevel = value; }
		}

		/// <summary>Gets or sets wheter foil should be ignored by other foils, or not.</summary>
		public bool IgnoreOtherFoils
		{
			get{ return myIgnoreOtherFoils; }
			set{ myIgnoreOtherFoils = value; }
		}

        /// <summary>Gets or sets wheter foil should be ignored qantity calc, or not.</summary>
        public bool IgnoreQuantities
        {
            get { return myIgnoreQuantities; }
            set { myIgnoreQuantities = value; }
        }

	    public bool OnlyInOneFoilVisible { get; set; }
        #endregion

        #region Methods

        /// <summary>This member overrides BaseProperties.CopyValuesTo.</summary>
		/// <param name="destination">The destination for the properties to copy.</param>
		public override void CopyValuesTo( CyDialogData destination )
		{
			if ( destination == null )
				throw new BaseArgumentNullException( "destination" );
			// Copying onto itself is a no-op.
			if ( destination == this )
				return;

			FoilAECProperties foilProperties = destination as FoilAECProperties;
			if ( foilProperties == null )
				throw new BaseArgumentException( "Parameter 'destination' is not of type 'FoilAECProperties'." );

			// Copy own data
			foilProperties.objectName = this.objectName;
			this.CopyAllTo( foilProperties );
		}

		/// <summary>This member overrides ICyDialogPageProvider.AddDialogPages.</summary>
		/// <param name="args">Arguments.</param>
		/// <returns>True when pages were added, otherwise false.</returns>
		public bool AddDialogPages( CyDialogPageArgs args )
		{
			if ( args == null )
				return false;
			
			FoilAECPropertiesPage foilAECPropertiesPage = new FoilAECPropertiesPage( );
			foilAECPropertiesPage.ListImage = ResourceHelper.LoadBitmap( "imgFoil32" );
			foilAECPropertiesPage.TreeImage = ResourceHelper.LoadBitmap( "imgFoil16" );
			foilAECPropertiesPage.SetDataReference( this );
			args.PageDialog.Text = ResourceHelper.GetString( "strFoil" );
				
			// The page is added under the parent node when there is one, otherwise at the top
			// level.
			if ( args.ParentPageNode != null )
				args.ParentPageNode.PageNodes.Add( foilAECPropertiesPage );
			else
				args.PageContainer.PageNodes.Add( foilAECPropertiesPage );

			return true;
		}

		/// <summary>This member overrides ICloneable.Clone.</summary>
		/// <returns>Clone.</returns>
		public override object Clone()
		{
			return new FoilAECProperties( this );
		}

		#endregion

		#endregion

		#region ISerializable Members

		/// <summary>Handles serialization.</summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			base.GetObjectData (info, context);
            info.AddValue("Level", myLevel);
            info.AddValue("ignoreOtherFoils", this.myIgnoreOtherFoils);
            info.AddValue("ignoreQuantities", this.myIgnoreQuantities);
            info.AddValue("OnlyInOneFoilVisible", OnlyInOneFoilVisible);
            info.AddValue("VisibleViewsGuids", VisibleViewsGuids);
		}
         #endregion
        private void CopyAllTo(FoilAECProperties foilProperties)
        {
            // Copy own data
            foilProperties.myLevel = this.myLevel;
            foilProperties.myIgnoreOtherFoils = this.myIgnoreOtherFoils;
            foilProperties.myIgnoreQuantities = this.myIgnoreQuantities;
            foilProperties.OnlyInOneFoilVisible = this.OnlyInOneFoilVisible;
            // A new list is made so the source and the copy do not share one list.
            foilProperties.VisibleViewsGuids = new List<Guid>(this.VisibleViewsGuids);
        }
    }
}
