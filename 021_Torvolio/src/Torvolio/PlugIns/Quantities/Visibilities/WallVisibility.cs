/*
 * Configures how walls are presented in one of three modes: contact area with the room, surface
 * area, or volume. The area constructor turns the WallAreaType into subtype index 0 for contact
 * area and 1 for any other value. The parameterless constructor picks volume with index 2. The
 * area kind is kept in a field that cloning copies, serialization writes and reads under the
 * AreaType key, and Params returns in area mode. Every construction path also refills the
 * inherited lists of types drawn transparent and hidden.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Implementa visibilidad de los muros (BWall) en cuanto a su volumen o su área.
	/// </summary>
	[Serializable]
	public class WallVisibility : QuantitiesVisibility
	{
		#region Construction
		/// <summary>
		/// Left at the enum default by the volume constructor, yet still serialized and restored.
		/// </summary>
		private WallAreaType areaType;

		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Implementa área de contacto de recinto [m²] o de superficie absoluta [m²]
		/// </summary>
		public WallVisibility(WallAreaType areaType) 
				: base(typeof(BaseWall), (areaType == WallAreaType.ContactAreaWithRoom) ? 0 : 1, 0, QuantitiesType.Area)
		{
			// Only ContactAreaWithRoom and SurfaceArea set a label and flags. Any other value
			// keeps index 1 from the base call but leaves subTypeName and drawingFlags as the base
			// set them.
			this.areaType = areaType;
			if (areaType == WallAreaType.ContactAreaWithRoom) {
				subTypeName = ResourceHelper.GetString("strContactArea");
				drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			} else if (areaType == WallAreaType.SurfaceArea) {
				subTypeName = ResourceHelper.GetString("strSurfaceArea");
				// Surface area is shown in sections and 3D views, whereas contact area is shown in
				// top and 3D views.
				drawingFlags = DrawingFlags.DrawInSections | DrawingFlags.DrawIn3DViews;
			}
			WallVisibility_TransparentObjects();
			WallVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Implementa volumen [m³]
		/// </summary>
		public WallVisibility() : base(typeof(BaseWall), 2, 0, QuantitiesType.Volume)
		{
			// Volume mode sets no drawingFlags, and areaType keeps its default.
			subTypeName = ResourceHelper.GetString("strVolume");
			WallVisibility_TransparentObjects();
			WallVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public WallVisibility(WallVisibility source) : base(source)
		{
			// base(source) has already run with the argument before this check.
			if (source == null) throw new BaseArgumentNullException("source");
			this.areaType = source.areaType;
			WallVisibility_TransparentObjects();
			WallVisibility_InvisibleObjects();
		}
		#endregion
		#region Deserialization
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected WallVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Reads the key GetObjectData writes. Since every instance writes it, volume-mode
			// instances round-trip as well.
			areaType = (WallAreaType)info.GetValue("AreaType", typeof(WallAreaType));
			WallVisibility_TransparentObjects();
			WallVisibility_InvisibleObjects();
		}
		#endregion
			#region Metodos públicos
		//  ***************************************************************************************
		//  *************************** PROPIEDADES Y MÉTODOS PÚBLICOS ****************************
		//  ***************************************************************************************
		/// <summary>
		/// Implementa la interfaz para los muros.
		/// </summary>
		public override object[] Params
		{
			get
			{
				// Area mode returns the stored kind as the single parameter, and volume mode
				// returns null.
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
			WallVisibility visib = new WallVisibility(this);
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
			// Base data is written first, then the area kind, which matches the read order in the
			// deserialization constructor.
			base.GetObjectData(info, context);
			info.AddValue("AreaType", areaType);
		}
		#endregion
		#region Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		private void WallVisibility_TransparentObjects()
		{
			// Supports, ceilings, roof parts, dormers, floors, chimneys and foundations are drawn
			// transparent around the walls.
			objectsToBeTransparent.Add(typeof(BaseSupport));
			objectsToBeTransparent.Add(typeof(BaseCeiling));
			objectsToBeTransparent.Add(typeof(BaseRoof));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape));
			objectsToBeTransparent.Add(typeof(BaseDormer));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
			objectsToBeTransparent.Add(typeof(BaseFloor));
			objectsToBeTransparent.Add(typeof(BaseChimney));
			objectsToBeTransparent.Add(typeof(BaseFoundation));
		}
		private void WallVisibility_InvisibleObjects()
		{
			// BaseWall, the measured type, and mesh objects are hidden.
			objectsToBeInvisible.Add(typeof(BaseWall));
			objectsToBeInvisible.Add(typeof(BMeshObject));
		}
		#endregion
	}
}
