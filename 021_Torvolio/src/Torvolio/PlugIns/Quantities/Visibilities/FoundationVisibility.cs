/*
 * Configures how foundation elements are presented while their quantities are measured: by volume,
 * or by area for any other QuantitiesType. Every way of building an instance, from a mode, by
 * copying or by deserialization, calls the same two helpers that append types to the inherited
 * transparent and invisible lists. The class stores no fields of its own, so serialization writes
 * and reads nothing extra, and Clone simply delegates to the copy constructor.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Visibilidad de los cimientos (BFoundation). Se permiten 2 modos:
	/// 1) Area - el área del cimiento
	/// 2) Volume - el volumen del cimiento
	/// </summary>
	[Serializable]
	public class FoundationVisibility : QuantitiesVisibility
	{
		#region Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		public FoundationVisibility(QuantitiesType type)
			: base(typeof(BaseFoundation), 1, 0, type)
		{
			// Only Volume takes this branch. Area and every other value fall through to the area
			// branch, which also limits drawing to top and 3D views.
			if (type == QuantitiesType.Volume) {
				subTypeName = ResourceHelper.GetString("strVolume");
			} else {
				subTypeName = ResourceHelper.GetString("strArea");
				drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			}

			FoundationVisibility_TransparentObjects();
			FoundationVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public FoundationVisibility(FoundationVisibility source)
			: base(source)
		{
			// Because base(source) runs before this body, the check only guards the helper calls
			// below it.
			if (source == null) throw new BaseArgumentNullException("source");
			FoundationVisibility_TransparentObjects();
			FoundationVisibility_InvisibleObjects();
		}
		#endregion
		#region Deserialization
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected FoundationVisibility(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			FoundationVisibility_TransparentObjects();
			FoundationVisibility_InvisibleObjects();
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
				// Area mode gets a single null slot and volume mode gets null, the same as the
				// floor variant.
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
			FoundationVisibility visib = new FoundationVisibility(this);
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
		private void FoundationVisibility_TransparentObjects()
		{
			// Unlike the floor variant, BaseFoundation is not in this transparent list. The
			// invisible helper below hides it instead.
			objectsToBeTransparent.Add(typeof(BaseSupport));
			objectsToBeTransparent.Add(typeof(BaseWall));
			objectsToBeTransparent.Add(typeof(BaseChimney));
			objectsToBeTransparent.Add(typeof(BaseRoof));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape));
			objectsToBeTransparent.Add(typeof(BaseDormer));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
		}
		private void FoundationVisibility_InvisibleObjects()
		{
			// Floors, mesh objects and BaseFoundation are hidden. BaseFoundation is also the type
			// passed to the base constructor as the measured type.
			objectsToBeInvisible.Add(typeof(BaseFloor));
			objectsToBeInvisible.Add(typeof(BaseFoundation));
			objectsToBeInvisible.Add(typeof(BMeshObject));
		}
		#endregion
	}
}
