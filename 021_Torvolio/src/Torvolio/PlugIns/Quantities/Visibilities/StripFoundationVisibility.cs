/*
 * Configures how strip foundations are presented in one of three modes: contact area with the
 * room, surface area, or volume. The area constructor maps the WallAreaType to subtype index 0 for
 * contact area and 1 for any other value. The parameterless constructor selects volume with index
 * 2. The area kind is kept in a field that is copied on cloning, written and read under the
 * AreaType key, and returned by Params in area mode. Each constructor also refills the inherited
 * lists of transparent and hidden types.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Visibilidad de las zapatas  (BStripFoundation). Se permiten 3 modos:
	/// 1) Área de contacto con el recinto
	/// 2) Área de superficie
	/// 3) Volumen
	/// </summary>
	[Serializable]
	public class StripFoundationVisibility : QuantitiesVisibility
	{
		#region Construction
		/// <summary>
		/// Stays at the enum default for instances built by the volume constructor, and is still
		/// serialized for them.
		/// </summary>
		private WallAreaType areaType;

		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Implementa área de contacto de recinto [m²] o de superficie absoluta [m²]
		/// </summary>
		public StripFoundationVisibility(WallAreaType areaType) 
				: base(typeof(BaseStripFoundation), (areaType == WallAreaType.ContactAreaWithRoom) ? 0 : 1, 0, QuantitiesType.Area)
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
				// Surface area is drawn in sections and 3D views, while contact area uses top and
				// 3D views.
				drawingFlags = DrawingFlags.DrawInSections | DrawingFlags.DrawIn3DViews;
			}
			StripFoundationVisibility_TransparentObjects();
			StripFoundationVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Implementa volumen [m³]
		/// </summary>
		public StripFoundationVisibility() : base(typeof(BaseStripFoundation), 2, 0, QuantitiesType.Volume)
		{
			// Volume mode sets no drawingFlags, and areaType keeps its default.
			subTypeName = ResourceHelper.GetString("strVolume");
			StripFoundationVisibility_TransparentObjects();
			StripFoundationVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public StripFoundationVisibility(StripFoundationVisibility source) : base(source)
		{
			// This check runs after base(source) has already received the argument.
			if (source == null) throw new BaseArgumentNullException("source");
			this.areaType = source.areaType;
			StripFoundationVisibility_TransparentObjects();
			StripFoundationVisibility_InvisibleObjects();
		}
		#endregion
		#region Deserialization
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected StripFoundationVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Read under the same key that GetObjectData writes. Every instance writes it, so
			// volume-mode instances deserialize as well.
			areaType = (WallAreaType)info.GetValue("AreaType", typeof(WallAreaType));
			StripFoundationVisibility_TransparentObjects();
			StripFoundationVisibility_InvisibleObjects();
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
			StripFoundationVisibility visib = new StripFoundationVisibility(this);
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
		private void StripFoundationVisibility_TransparentObjects()
		{
			// Supports, ceilings, roof parts, dormers, floors, chimneys, foundations and walls are
			// drawn transparent.
			objectsToBeTransparent.Add(typeof(BaseSupport));
			objectsToBeTransparent.Add(typeof(BaseCeiling));
			objectsToBeTransparent.Add(typeof(BaseRoof));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape));
			objectsToBeTransparent.Add(typeof(BaseDormer));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
			objectsToBeTransparent.Add(typeof(BaseFloor));
			objectsToBeTransparent.Add(typeof(BaseChimney));
			objectsToBeTransparent.Add(typeof(BaseFoundation));
			objectsToBeTransparent.Add(typeof(BaseWall));
		}
		private void StripFoundationVisibility_InvisibleObjects()
		{
			// Only BaseStripFoundation, the measured type, and mesh objects are hidden.
			objectsToBeInvisible.Add(typeof(BaseStripFoundation));
			objectsToBeInvisible.Add(typeof(BMeshObject));
		}
		#endregion
	}
}
