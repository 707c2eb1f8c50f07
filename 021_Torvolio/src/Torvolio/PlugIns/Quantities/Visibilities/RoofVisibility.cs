/*
 * Configures how roof shapes are presented when measuring one of the roof area kinds or one of the
 * roof length kinds. The two mode constructors share one subtype index range on the base class:
 * area kinds use their own enum value, and length kinds are placed after all area kinds. Each
 * instance keeps both an area kind and a length kind in read-only fields, and only one of them is
 * set by the mode constructor. Both are copied on cloning and written and read under fixed keys
 * during serialization. Every constructor also fills the inherited lists of transparent and hidden
 * element types.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Implementa visibilidad de tejados (BRoofShape más RoofAreaTypes)
	/// </summary>
	[Serializable]
	public class RoofVisibility : QuantitiesVisibility
	{
		#region Construction
		/// <summary>
		/// Keeps the enum default unless the area constructor, the copy constructor or
		/// deserialization assigns it. A length-mode instance keeps the default.
		/// </summary>
		private readonly RoofAreaType	roofAreaType = default(RoofAreaType);
		/// <summary>
		/// Keeps the enum default unless the length constructor, the copy constructor or
		/// deserialization assigns it. An area-mode instance keeps the default.
		/// </summary>
		private readonly RoofLengthType	roofLengthType = default(RoofLengthType);

		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		public RoofVisibility(RoofLengthType lengthType) : base(
				typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape),
				Enum.GetValues(typeof(RoofAreaType)).Length + (int)lengthType, 0,
				QuantitiesType.Length)
		{
			// Example of the index passed to the base: if RoofAreaType had 3 values and lengthType
			// had value 1, the base would receive 3 + 1 = 4, which places it after area subtypes 0
			// to 2.
			this.roofLengthType = lengthType;
			// The resource key is built from the enum member's name, so a member named X is looked
			// up as strX. Renaming an enum member therefore changes the key.
			subTypeName = ResourceHelper.GetString(string.Format("str{0}", lengthType));
			drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			RoofVisibility_TransparentObjects();
			RoofVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Each area type uses its own enum index as subtype index, ahead of the length subtypes.
		/// </summary>
		public RoofVisibility(RoofAreaType areaType) : base(
				typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape),
				(int)areaType, 0, QuantitiesType.Area)
		{
			this.roofAreaType = areaType;
			// The key follows the same pattern as in the length constructor, built from the area
			// kind's member name.
			subTypeName = ResourceHelper.GetString(string.Format("str{0}", areaType));
			drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			RoofVisibility_TransparentObjects();
			RoofVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public RoofVisibility(RoofVisibility source) : base(source)
		{
			if (source == null) throw new BaseArgumentNullException("source");
			this.roofAreaType = source.roofAreaType;
			this.roofLengthType = source.roofLengthType;
			RoofVisibility_TransparentObjects();
			RoofVisibility_InvisibleObjects();
		}
		#endregion
		#region Serialización
		/////////////////////////////////////////////////////////////////////////////////////////
		// Serialización
		/////////////////////////////////////////////////////////////////////////////////////////

		/// <summary>
		/// Deserializa el objeto leyendo los datos del flujo facilitado.
		/// </summary>
		protected RoofVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// These keys must match the ones GetObjectData writes. If either key is missing from
			// the stream, GetValue throws.
			roofAreaType = (RoofAreaType)info.GetValue("AreaType", typeof(RoofAreaType));
			roofLengthType = (RoofLengthType)info.GetValue("LengthType", typeof(RoofLengthType));
			RoofVisibility_TransparentObjects();
			RoofVisibility_InvisibleObjects();
		}

		/// <summary>
		/// Método de la interface. Serializa los datos miembros del objeto al flujo facilitado.
		/// </summary>
		/// <param name="info">Flujo de serialización que se facilita.</param>
		/// <param name="context">Contexto de serialización conocido por el llamante.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Base data is written first, then both kinds, even though the mode constructor set
			// only one of them. This lets deserialization find both keys.
			base.GetObjectData(info, context);
			info.AddValue("AreaType", roofAreaType);
			info.AddValue("LengthType", roofLengthType);
		}
		#endregion
		#region Metodos públicos
		//  ***************************************************************************************
		//  *************************** PROPIEDADES Y MÉTODOS PÚBLICOS ****************************
		//  ***************************************************************************************
		//  Implenta pa propiedad en la interface.
		public override object[] Params
		{
			// Area mode returns a single null slot. Length mode, and any other mode, returns the
			// length kind as the only parameter.
			get { return (QuantitiesType == QuantitiesType.Area) ?
					new object[1] : new object[] { roofLengthType }; }
		}
		#endregion
		#region Copiado
		//  ***************************************************************************************
		//  *********************************** CLONACIÓN *****************************************
		//  ***************************************************************************************
		public override object Clone()
		{
			RoofVisibility	visib = new RoofVisibility(this);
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
		private void RoofVisibility_TransparentObjects()
		{
			// Roof-related types are drawn transparent, including BaseRoofShape, which is the
			// measured type.
			objectsToBeTransparent.Add(typeof(BaseRoof));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape));
			objectsToBeTransparent.Add(typeof(BaseDormer));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
		}
		private void RoofVisibility_InvisibleObjects()
		{
			// Supports, walls, chimneys, floors, ceilings and mesh objects are hidden rather than
			// made transparent.
			objectsToBeInvisible.Add(typeof(Torvolio.CaltaRa.Elements.BaseSupport));
			objectsToBeInvisible.Add(typeof(Torvolio.CaltaRa.Elements.BaseWall));
			objectsToBeInvisible.Add(typeof(Torvolio.CaltaRa.Elements.BaseChimney));
			objectsToBeInvisible.Add(typeof(Torvolio.CaltaRa.Elements.BaseFloor));
			objectsToBeInvisible.Add(typeof(Torvolio.CaltaRa.Elements.BaseCeiling));
			objectsToBeInvisible.Add(typeof(BMeshObject));
		}
		#endregion
	}
}
