/*
 * Holds the settings for a room book export: an abstract base keeps the list of selected room
 * GUIDs and a flag for whether to show an edit page, and the DIN277 subclass adds flags for
 * showing area and volume. Copy construction and CopyValuesTo both move fields through CopyValues,
 * and the subclass routes through DIN77Copy, while the base ReportData handles its own part.
 * Serialization writes the room list and the two flags under fixed keys that the deserialization
 * constructors read back. ReadDefaults and WriteDefaults load and store the flags in a
 * configuration category and return false when there is none. AddDialogPages attaches a
 * RoomBookDin277Page bound to this object only when showDialog is set.
 */
using System;
using System.Runtime.Serialization;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Export;
using Brivelin.CyCore.Datum;
using Brivelin.CyGUI.Base;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Model;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;


namespace Brivelin.PlugIns.Quantities.Export
{
	[Serializable]
	public abstract class RoomBookExportData : ReportData, ISerializable, ICyDialogDefaultsProvider
	{
		#region MEMBERS

		/// <summary>
		/// Selected rooms by GUID. The Rooms property hands out this same instance, so the dialog
		/// page's Add and Remove calls change the selection directly.
		/// </summary>
		protected GuidCollList roomGuids;

		/// <summary>
		/// Copied by CopyValues but never written by GetObjectData, so it is false after
		/// deserialization.
		/// </summary>
		protected bool showDialog;
		#endregion

		#region INITIALIZE / FINALIZE

		/// <summary>
		/// Standard ctor.
		/// </summary>
		public RoomBookExportData()
		{
			// Starts with an empty list, so a newly constructed object never has a null room list.
			this.roomGuids = new GuidCollList();
		}

		/// <summary>
		/// Copy-construction.
		/// </summary>
		/// <param name="source">Object to copy.</param>
		public RoomBookExportData( RoomBookExportData source )
			: base( source )
		{
			// Rejects null before CopyValues dereferences the source.
			if ( source == null )
				throw new BaseArgumentNullException( "source", "Trying to initialize a 'RoomBookExportData' object using a null reference." );

			// Gives the copy a new list built from the source's entries, so editing the copy's
			// rooms leaves the source unchanged.
			CopyValues( source, this );
		}

		/// <summary>
		/// Deserialization ctor.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected RoomBookExportData( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
			// The key must match the one written in GetObjectData.
			this.roomGuids = ( GuidCollList )info.GetValue( "RoomGuids", typeof( GuidCollList ) );
		}
		#endregion

		#region PUBLIC

		#region CyDialogData Members

			/// <summary>
			/// Copy's values of all properties of this object to the destination object.
			/// </summary>
			/// <param name="destination"></param>
			/// <remarks>You need to override this mehtod in derived classes.</remarks>
			public override void CopyValuesTo( CyDialogData destination )
			{
				// Null throws, copying onto itself does nothing, and a destination of another type
				// throws before any field is copied.
				if ( Object.ReferenceEquals( destination, null ) )
					throw new BaseArgumentNullException( "destination" );

				if ( Object.ReferenceEquals( destination, this ) )
					return;

				RoomBookExportData d = destination as RoomBookExportData;

				if ( d == null )
					throw new BaseArgumentException( "Parameter 'destination' is not of type 'RoomBookExportData'." );

				CopyValues( this, d );

				// Runs after this class's fields are copied, so the base adds its own part to the
				// same destination.
				base.CopyValuesTo( d );
			}

			public override bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs )
			{
				CyConfigCategory cat = eventArgs.ConfigCategory;

				// Without a configuration category nothing is read and the result is false;
				// otherwise the base decides.
				if ( cat == null )
					return false;

				return base.ReadDefaults( eventArgs );
			}

			public override bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs )
			{
				CyConfigCategory cat = eventArgs.ConfigCategory;

				if ( cat == null )
					return false;

				return base.WriteDefaults( eventArgs );
			}
			#endregion

		/// <summary>
		/// Overridden.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			base.GetObjectData( info, context );

			// Only the room list is stored; showDialog is not.
			info.AddValue( "RoomGuids", this.roomGuids );
		}
		#endregion

		#region PROTECTED

		protected virtual void CopyValues( RoomBookExportData source, RoomBookExportData destination )
		{
			// A null source list leaves the destination's own list in place rather than nulling
			// it.
			if ( source.roomGuids != null )
				destination.roomGuids = new GuidCollList( source.roomGuids );
			
			destination.showDialog = source.showDialog;
		}
		#endregion

		#region INTERNAL

		/// <summary>
		/// Indicates the list of rooms selected for export.
		/// </summary>
		internal GuidCollList Rooms
		{
			// Returns the live field, not a copy.
			get{ return roomGuids; }
			set{ roomGuids = value; }
		}

		internal bool ShowDialog
		{
			get{ return showDialog; }
			set{ showDialog = value;  }
		}

		#endregion

	}


	[Serializable]
	public class RoomBookDIN277ExportData : RoomBookExportData
	{
		#region MEMBERS

		/// <summary>
		/// Both default to true, and deserialization falls back to these values when the stored
		/// flags cannot be read.
		/// </summary>
		bool showVolume = true;
		bool showArea = true;
		#endregion

		#region INITIALIZE / FINALIZE

		/// <summary>
		/// Default ctor.
		/// </summary>
		public RoomBookDIN277ExportData()
		{
			// update data version when implementing new properties
			DataVersion = 1;
			GetTemplateFile( ResourceHelper.GetString( "strDIN77TemplateFile" ) );
		}

		public RoomBookDIN277ExportData( RoomBookDIN277ExportData source )
			: base( source )
		{
			// DIN77Copy calls the base CopyValues again, so the room list and showDialog are
			// copied a second time along with the two flags.
			DIN77Copy( source, this );
		}

		protected RoomBookDIN277ExportData( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
			// DataVersion has already been restored by the base constructor; at version 0 the
			// flags were never stored, so the defaults stay. If either read throws, both flags are
			// reset to true, even when ShowVolume was read successfully.
			if ( DataVersion > 0 )
			{
				try
				{
					this.showVolume = info.GetBoolean( "ShowVolume" );
					this.showArea = info.GetBoolean( "ShowArea" );
				}
				catch
				{
					this.showVolume = true;
					this.showArea = true;
				}
			}
		}
		#endregion

		#region ICloneable Members

			/// <summary>
			/// Implements 'ICloneable.Clone()'.
			/// </summary>
			public override object Clone()
			{
				return new RoomBookDIN277ExportData( this );
			}
			#endregion

		#region IDialogPagesProvider Members

			public override bool AddDialogPages( CyDialogPageArgs args )
			{
				if ( args == null )
					return false;

				// Null args count as failure. A hidden dialog is not a failure: the method returns
				// true without adding a page.
				if ( !showDialog )
					return true;

				RoomBookDin277Page page = new RoomBookDin277Page();
				page.ListImage = ResourceHelper.LoadBitmap( "imgDin277Export32" );
				page.Text = ResourceHelper.GetString( "strRoomBookDIN277" );
				page.TreeImage = null;
				// The page edits this object directly instead of a copy.
				page.SetDataReference( this );

				//Add the new page to the parent page.
				if ( args.ParentPageNode != null )
					args.ParentPageNode.PageNodes.Add( page );
				else
					args.PageContainer.PageNodes.Add( page );

				return true;
			}
			#endregion

		/// <summary>
		/// Overridden.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// update data version when implementing new properties
			DataVersion = 1;
			
			// DataVersion is already set to 1 when the base writes its part.
			base.GetObjectData( info, context );

			// These keys must match the ones read in the deserialization constructor.
			info.AddValue( "ShowArea", this.showArea );
			info.AddValue( "ShowVolume", this.showVolume );
		}

		#region CyDialogData Members

			public override bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs )
			{
				CyConfigCategory cat = eventArgs.ConfigCategory;

				if ( cat != null )
				{
					// A missing option or a null value keeps the current flag. A stored value that
					// is not a bool makes the cast throw.
					CyConfigOption configOption = cat.Options["ShowVolume"];
					if ( configOption != null && configOption.Value != null )
						showVolume = (bool)configOption.Value;

					configOption = cat.Options["ShowArea"];
					if ( configOption != null && configOption.Value != null )
						showArea = (bool)configOption.Value;

					return base.ReadDefaults( eventArgs );
				}

				return false;
			}

			public override bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs )
			{
				CyConfigCategory cat = eventArgs.ConfigCategory;

				if ( cat == null )
					return false;

				// If the lookup returns null, that flag is simply not stored.
				CyConfigOption configOption = cat.Options[ "ShowArea", true ];
				if ( configOption != null )
					configOption.Value = showArea;

				configOption = cat.Options[ "ShowVolume", true ];
				if ( configOption != null )
					configOption.Value = showVolume;

				// The base's return value is ignored; the result depends only on whether
				// PersistChanges succeeds.
				base.WriteDefaults( eventArgs );

				return cat.Configuration.PersistChanges();
			}
			#endregion

		public override void CopyValuesTo( CyDialogData destination )
		{
			if ( Object.ReferenceEquals( destination, null ) )
				throw new BaseArgumentNullException( "destination" );

			if ( Object.ReferenceEquals( destination, this ) )
				return;

			RoomBookDIN277ExportData d = destination as RoomBookDIN277ExportData;

			// A plain RoomBookExportData destination is also rejected here, because the cast needs
			// the DIN277 type.
			if ( d == null )
				throw new BaseArgumentException( "Parameter 'destination' is not of type 'RoomBookExportData'." );


			// Copies the base fields and both flags. base.CopyValuesTo then runs the base
			// CopyValues once more and copies the ReportData part.
			DIN77Copy( this, d );

			base.CopyValuesTo( d );
		}

		#region PUBLIC / INTERNAL

		public bool ShowVolume
		{
			get { return showVolume;  }
			set { showVolume = value; }
		}

		public bool ShowArea
		{
			get { return showArea;  }
			set { showArea = value; }
		}

		#endregion

		#region PRIVATE

		private void DIN77Copy( RoomBookDIN277ExportData source, RoomBookDIN277ExportData destination )
		{
			// A non-virtual call to the base implementation, so it copies the room list and
			// showDialog.
			base.CopyValues( source, destination );

			destination.showArea = source.showArea;
			destination.showVolume = source.showVolume;
		}

		#endregion

	}
}
