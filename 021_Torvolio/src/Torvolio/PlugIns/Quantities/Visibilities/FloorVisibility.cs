/*
 * Configures how floor elements are shown while their quantities are measured, in one of three
 * modes chosen by QuantitiesType: volume, floor area, or outline for any other value. Each way of
 * creating an instance, from a mode, by copying or by deserializing, calls the same two helpers,
 * which append types to the inherited lists of elements drawn transparent and elements hidden. The
 * class keeps no fields of its own, so deserialization relies on the base class for stored state.
 * Clone goes through the copy constructor.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	[Serializable]
	public class FloorVisibility : QuantitiesVisibility
	{
		#region Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		public FloorVisibility(QuantitiesType type)
			: base(typeof(BaseFloor), 1, 0, type)
		{
			// In volume mode drawingFlags stays at whatever the base constructor set. Only the
			// area and outline branches limit drawing to top and 3D views.
			if (type == QuantitiesType.Volume) {
				subTypeName = ResourceHelper.GetString("strVolume");
			} else if (type == QuantitiesType.Area) {
				subTypeName = ResourceHelper.GetString("strFloorArea");
				drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			} else {
				// Any QuantitiesType other than Volume and Area lands here, not only an outline
				// mode.
				subTypeName = ResourceHelper.GetString("strOutline");
				drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			}
			FloorVisibility_TransparentObjects();
			FloorVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public FloorVisibility(FloorVisibility source)
			: base(source)
		{
			// base(source) has already received the argument before this check runs, so any null
			// handling in the base class happens first.
			if (source == null) throw new BaseArgumentNullException("source");
			FloorVisibility_TransparentObjects();
			FloorVisibility_InvisibleObjects();
		}
		#endregion
		#region Deserialization
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected FloorVisibility(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			FloorVisibility_TransparentObjects();
			FloorVisibility_InvisibleObjects();
		}
		#endregion
			#region Metodos públicos
		//  ***************************************************************************************
		//  *************************** PROPIEDADES Y MÉTODOS PÚBLICOS ****************************
		//  ***************************************************************************************
		/// <summary>
		/// Los parámetros que gobiernan el visionado de los elementos
		/// </summary>
		public override object[] Params
		{
			get
			{
				// Area mode returns a one-element array whose only slot is null. Every other mode
				// returns null instead of an array.
				return (QuantitiesType == QuantitiesType.Area) ? new object[1] : null;
			}
		}
		#endregion
		#region Copiado
		//  ***************************************************************************************
		//  *********************************** CLONACIÓN *****************************************
		//  ***************************************************************************************
		public override object Clone()
		{
			FloorVisibility visib = new FloorVisibility(this);
			return visib;
		}
		#endregion
		#region Tipos definidos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Tipos definidos
		/////////////////////////////////////////////////////////////////////////////////////////
		#endregion
		#region Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		private void FloorVisibility_TransparentObjects()
		{
			// These types go on the transparent list rather than the hidden one, so they stay in
			// the scene around the floors being measured.
			objectsToBeTransparent.Add(typeof(BaseSupport));
			objectsToBeTransparent.Add(typeof(BaseWall));
			objectsToBeTransparent.Add(typeof(BaseChimney));
			objectsToBeTransparent.Add(typeof(BaseRoof));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape));
			objectsToBeTransparent.Add(typeof(BaseDormer));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
			objectsToBeTransparent.Add(typeof(BaseFoundation));
		}
		private void FloorVisibility_InvisibleObjects()
		{
			// BaseFloor, the type passed to the base constructor as the measured type, is itself
			// listed as invisible, together with ceilings and mesh objects.
			objectsToBeInvisible.Add(typeof(BaseCeiling));
			objectsToBeInvisible.Add(typeof(BaseFloor));
			objectsToBeInvisible.Add(typeof(BMeshObject));
		}
		#endregion
	}
}
