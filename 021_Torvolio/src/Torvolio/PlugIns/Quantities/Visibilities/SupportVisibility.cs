/*
 * Configures how supports are presented in one of three modes: contact area with the room, surface
 * area, or volume. The area constructor maps BaseSupport.SupportAreaType to subtype index 0 for
 * contact area and 1 for any other value. The parameterless constructor selects volume with index
 * 2. The area kind is kept in a field that is copied on cloning, stored under the AreaType key,
 * and returned by Params in area mode. Every constructor refills the inherited lists of
 * transparent and hidden types.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Visibilidad de los soportes (BSupport). Se permiten 3 modos:
	/// 1) Área de contacto con el recinto
	/// 2) Área de superficie
	/// 3) Volumen
	/// </summary>
	[Serializable]
	public class SupportVisibility : QuantitiesVisibility
	{
		#region Construction
		/// <summary>
		/// Keeps its default in volume-mode instances, yet is still written and read during
		/// serialization.
		/// </summary>
		private BaseSupport.SupportAreaType areaType;

		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Implementa área de contacto de recinto [m²] o de superficie absoluta [m²]
		/// </summary>
		public SupportVisibility(BaseSupport.SupportAreaType areaType) 
				: base(typeof(BaseSupport), (areaType == BaseSupport.SupportAreaType.ContactAreaWithRoom) ? 0 : 1, 0, QuantitiesType.Area)
		{
			// Only ContactAreaWithRoom and SurfaceArea set a label and flags. Any other value
			// keeps index 1 but leaves subTypeName and drawingFlags as the base set them.
			this.areaType = areaType;
			if (areaType == BaseSupport.SupportAreaType.ContactAreaWithRoom) {
				subTypeName = ResourceHelper.GetString("strContactArea");
				drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			} else if (areaType == BaseSupport.SupportAreaType.SurfaceArea) {
				subTypeName = ResourceHelper.GetString("strSurfaceArea");
				// Surface area is drawn in sections and 3D views, while contact area is drawn in
				// top and 3D views.
				drawingFlags = DrawingFlags.DrawInSections | DrawingFlags.DrawIn3DViews;
			}
			SupportVisibility_TransparentObjects();
			SupportVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Implementa volumen [m³]
		/// </summary>
		public SupportVisibility() : base(typeof(BaseSupport), 2, 0, QuantitiesType.Volume)
		{
			// Volume mode sets no drawingFlags, so the base value stands.
			subTypeName = ResourceHelper.GetString("strVolume");
			SupportVisibility_TransparentObjects();
			SupportVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public SupportVisibility(SupportVisibility source) : base(source)
		{
			// base(source) has already used the argument before this check.
			if (source == null) throw new BaseArgumentNullException("source");
			this.areaType = source.areaType;
			SupportVisibility_TransparentObjects();
			SupportVisibility_InvisibleObjects();
		}
		#endregion
		#region Deserialization
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected SupportVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Uses the same key GetObjectData writes. GetValue throws if the stream lacks it.
			areaType = (BaseSupport.SupportAreaType)info.GetValue("AreaType", typeof(BaseSupport.SupportAreaType));
			SupportVisibility_TransparentObjects();
			SupportVisibility_InvisibleObjects();
		}
		#endregion
			#region Metodos públicos
		//  ***************************************************************************************
		//  *************************** PROPIEDADES Y MÉTODOS PÚBLICOS ****************************
		//  ***************************************************************************************
		/// <summary>
		/// Implementa la interfaz
		/// </summary>
		public override object[] Params
		{
			get
			{
				// Area mode returns the stored kind, and volume mode returns null.
				if (QuantitiesType == QuantitiesType.Area) {
					return new object[] { areaType };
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
			SupportVisibility visib = new SupportVisibility(this);
			return visib;
		}
		#endregion
		#region Serialización
		/////////////////////////////////////////////////////////////////////////////////////////
		// Serialización
		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Implementa la interface. Presupone llamada de base
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("AreaType", areaType);
		}
		#endregion
		#region Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		private void SupportVisibility_TransparentObjects()
		{
			// Only walls and ceilings are drawn transparent.
			objectsToBeTransparent.Add(typeof(BaseWall));
			objectsToBeTransparent.Add(typeof(BaseCeiling));
		}
		private void SupportVisibility_InvisibleObjects()
		{
			// Supports, the measured type, and floors are hidden. Unlike the wall and strip
			// foundation variants, mesh objects are not on this list.
			objectsToBeInvisible.Add(typeof(BaseSupport));
			objectsToBeInvisible.Add(typeof(BaseFloor));
		}
		#endregion
	}
}
