using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;

using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Apartment settings: the rooms that form the apartment, whether it counts as enclosed and
	/// the fill its rooms are shown with. The room list is not serialized: the apartment keeps
	/// the rooms' guids and fills the list again in OnReconstructReferences.
	/// </summary>
	[Serializable]
	[ClassVersionAttribute(1)]
	public class ApartmentProperties : BaseProperties, ICyDialogPageProvider
	{
		public ApartmentProperties() : base(typeof(BApartment), 0)
		{
			this.rooms = new RoomList();
			this.isEnclosed = true;
			this.roomRepresentationFillProperties = new HatchFillProperties();
		}

		public ApartmentProperties(ApartmentProperties source) : base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source", "Trying to initialize a 'ApartmentProperties' object using a null reference.");
			this.rooms = new RoomList();
			this.roomRepresentationFillProperties = new HatchFillProperties();
			this.CopyValuesFrom(source);
		}

		// serialization constructor
		protected ApartmentProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.isEnclosed = info.GetBoolean("IsEnclosed");
			this.roomRepresentationFillProperties = new HatchFillProperties((FillProperties)info.GetValue("RoomRepresentationFillProperties", typeof(FillProperties)));
		}

		#region Members

		/// <summary>
		/// The rooms of the apartment.
		/// </summary>
		public RoomList Rooms
		{
			set { rooms = value; }
			get { return rooms; }
		}

		/// <summary>
		/// True when the apartment is a closed unit (counted as enclosed in the room book).
		/// </summary>
		public bool IsEnclosed
		{
			set { isEnclosed = value; }
			get { return isEnclosed; }
		}

		/// <summary>
		/// The fill the apartment's rooms are drawn with.
		/// </summary>
		public HatchFillProperties RoomRepresentationFillProperties
		{
			get { return roomRepresentationFillProperties; }
		}

		#endregion

		#region Variables

		[NonSerialized]
		private RoomList rooms;
		private bool isEnclosed;
		private HatchFillProperties roomRepresentationFillProperties;

		#endregion

		#region Implementation

		/// <summary>
		/// Gives a properties object without a name the default apartment name.
		/// </summary>
		internal void tu()
		{
			ObjectName = ResourceHelper.GetString("strApartmentSingular");
		}

		#region ICyDialogData Implementation

		/// <summary>
		/// Copies name, room list entries, enclosed flag and room fill. Copying onto itself does
		/// nothing, and a destination of another type throws.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			if (destination == this)
				return;

			ApartmentProperties apartmentProperties = destination as ApartmentProperties;

			if (apartmentProperties == null)
				throw new BaseArgumentException("Parameter 'destination' is not of type 'ApartmentProperties'.");

			apartmentProperties.ObjectName = ObjectName;
			apartmentProperties.isEnclosed = isEnclosed;
			if (apartmentProperties.rooms == null)
				apartmentProperties.rooms = new RoomList();
			apartmentProperties.rooms.Clear();
			if (rooms != null)
				apartmentProperties.rooms.AddRange(rooms);
			roomRepresentationFillProperties.CopyValuesTo(apartmentProperties.roomRepresentationFillProperties);
		}

		#endregion

		#region ICyDialogPageProvider Implementation

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;

			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventArgs);

			ApartmentPropertiesPage apartmentPage = new ApartmentPropertiesPage();
			apartmentPage.Text = ResourceHelper.GetString("strApartmentSingular");
			apartmentPage.SetDataReference(this);

			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(apartmentPage);
			else
				args.PageContainer.PageNodes.Add(apartmentPage);

			// Plug-ins add their pages of an apartment (the quantities plug-in's living-area page).
			FireAddedDialogPages(eventArgs);
			return true;
		}

		#endregion

		#region ICloneable Implementation

		public override object Clone()
		{
			return new ApartmentProperties(this);
		}

		#endregion

		#region ISerializable Implementation

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("IsEnclosed", isEnclosed);
			info.AddValue("RoomRepresentationFillProperties", roomRepresentationFillProperties);
		}

		#endregion

		#endregion
	}
}
