/*
 * Configures how rooms are presented when measuring one of the room area kinds or one of the room
 * volume kinds. Area kinds use their own enum value as the subtype index, and volume kinds come
 * after all area kinds, so both share one index range on the base class. The chosen kind is stored
 * in a field, copied by the copy constructor, saved and restored under fixed keys, and returned
 * through Params as the single parameter. Every constructor also fills the inherited lists of
 * element types drawn transparent and hidden.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Implementa visibilidad de las cuartos (BRoom y descendientes).
	/// </summary>
	[Serializable]
	public class RoomVisibility : QuantitiesVisibility
	{
		#region Construction
		/// <summary>
		/// Set only by the area constructor, the copy constructor or deserialization. Volume-mode
		/// instances keep the enum default.
		/// </summary>
		private BRoom.AreaType		areaType;
		/// <summary>
		/// Set only by the volume constructor, the copy constructor or deserialization. Area-mode
		/// instances keep the enum default.
		/// </summary>
		private BRoom.VolumeType	volumeType;

		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		public RoomVisibility(BRoom.AreaType areaType)
						: base(typeof(BRoom), (int)areaType, 1, QuantitiesType.Area)
		{
			this.areaType = areaType;
		
			// For areaType WoRoofs the resource key is strWoRoofs.
			subTypeName = ResourceHelper.GetString(string.Format("str{0}", areaType));

			// El área sin techo y entre suelos pueden depender de la altura de dividir
			if ((areaType == BRoom.AreaType.WoRoofs) || (areaType == BRoom.AreaType.BetweenFloors)) {
				// The resource text is used as a format string, and its first placeholder receives
				// the split height with one decimal in the current culture. For example, 2.0
				// becomes 2,0 under a Spanish culture.
				subTypeName = string.Format(subTypeName, BRoom.SplitHeightDIN277.ToString("F1",
										Application.CurrentCulture));
			}

			drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			Room_TransparentObjects();
			Room_InvisibleObjects();
		}
		public RoomVisibility(BRoom.VolumeType volumeType)
						: base(typeof(BRoom),
								Enum.GetValues(typeof(BRoom.AreaType)).Length + (int)volumeType,
								1, QuantitiesType.Volume)
		{
			// Index example: with four area kinds, a volumeType of value 0 gets subtype index 4.
			// Volume mode sets no drawingFlags, so the base value stands.
			this.volumeType = volumeType;
			subTypeName = ResourceHelper.GetString(string.Format("str{0}", volumeType));

			Room_TransparentObjects();
			Room_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public RoomVisibility(RoomVisibility source) : base(source)
		{
			if (source == null) throw new BaseArgumentNullException("source");
			this.areaType = source.areaType;
			this.volumeType = source.volumeType;
			Room_TransparentObjects();
			Room_InvisibleObjects();
		}
		#endregion
		#region Deserialización
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected RoomVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// These keys must match the ones GetObjectData writes. If either key is missing,
			// GetValue throws.
			areaType = (BRoom.AreaType)info.GetValue("AreaType", typeof(BRoom.AreaType));
			volumeType = (BRoom.VolumeType)info.GetValue("VolumeType", typeof(BRoom.VolumeType));
			Room_TransparentObjects();
			Room_InvisibleObjects();
		}
		#endregion
			#region Metodos públicos
		//  ***************************************************************************************
		//  *************************** PROPIEDADES Y MÉTODOS PÚBLICOS ****************************
		//  ***************************************************************************************
		/// <summary>
		/// Implementa la interfaz.
		/// </summary>
		public override object[] Params
		{
			get
			{
				// Area mode returns the area kind and volume mode returns the volume kind. Any
				// other QuantitiesType, which neither mode constructor produces, returns null.
				if (QuantitiesType == QuantitiesType.Area) {
					return new object[] { areaType };
				} else if (QuantitiesType == QuantitiesType.Volume) {
					return new object[] { volumeType };
				}
				return null;
			}
		}
		#endregion
		#region Copiado
		//  ***************************************************************************************
		//  *********************************** CLONACIÓN *****************************************
		//  ***************************************************************************************
		public override object Clone()
		{
			RoomVisibility	visib = new RoomVisibility(this);
			return visib;
		}
		#endregion
		#region Serialización
		/////////////////////////////////////////////////////////////////////////////////////////
		// Serialización a soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////

		/// <summary>
		/// Método de la interface. Serializa los datos miembros del objeto al flujo facilitado. Presupone llamada del contructor base.
		/// </summary>
		/// <param name="info">Flujo de serialización que se facilita.</param>
		/// <param name="context">Contexto de serialización conocido por el llamante.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Both kinds are written whatever the mode, so the deserialization constructor always
			// finds both keys.
			base.GetObjectData(info, context);
			info.AddValue("AreaType", areaType);
			info.AddValue("VolumeType", volumeType);
		}
		#endregion

		#region Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		private void Room_TransparentObjects()
		{
			// Walls, ceilings, roof parts, dormers and chimneys stay in the scene but are drawn
			// transparent.
			objectsToBeTransparent.Add(typeof(BaseWall));
			objectsToBeTransparent.Add(typeof(BaseCeiling));
			objectsToBeTransparent.Add(typeof(BaseRoof));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape));
			objectsToBeTransparent.Add(typeof(BaseDormer));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
			objectsToBeTransparent.Add(typeof(BaseChimney));
		}
		private void Room_InvisibleObjects()
		{
			// Mesh objects, floors and internal cladding are hidden. BRoom, the measured type, is
			// in neither list.
			objectsToBeInvisible.Add(typeof(BMeshObject));
			objectsToBeInvisible.Add(typeof(BaseFloor));
			objectsToBeInvisible.Add(typeof(BaseInternalCladding));
		}
		#endregion
	}
}
