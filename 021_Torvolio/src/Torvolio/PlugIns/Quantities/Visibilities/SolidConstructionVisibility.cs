/*
 * Configures how solid construction elements are presented when measuring volume, or area for any
 * other QuantitiesType. The mode decides the subtype index passed to the base class (1 for volume,
 * 0 otherwise), the label, and, for area, the drawing flags. The class keeps no fields of its own,
 * so cloning and deserialization rely on base state. Each constructor path refills the inherited
 * transparent and invisible type lists. The class is internal to its assembly.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Visibilidad de las construcciones macizas (BSolidConstruction) en cuanto a su volumen o su área.
	/// </summary>
	[Serializable]
	internal class SolidConstructionVisibility : QuantitiesVisibility
	{
		#region Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		public SolidConstructionVisibility(QuantitiesType type)
			: base(typeof(BaseSolidConstruction), (type == QuantitiesType.Volume) ? 1 : 0, 0, type)
		{
			// This is the same test as the index choice in the base call, so index 1 always pairs
			// with the volume label and index 0 with the area label.
			if (type == QuantitiesType.Volume) {
				subTypeName = ResourceHelper.GetString("strVolume");
			} else {
				subTypeName = ResourceHelper.GetString("strArea");
				drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawIn3DViews;
			}
			SolidConstructionVisibility_TransparentObjects();
			SolidConstructionVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public SolidConstructionVisibility(SolidConstructionVisibility source)
			: base(source)
		{
			// This check runs only after base(source) has already used the argument.
			if (source == null) throw new BaseArgumentNullException("source");
			SolidConstructionVisibility_TransparentObjects();
			SolidConstructionVisibility_InvisibleObjects();
		}
		#endregion
		#region Deserialization
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected SolidConstructionVisibility(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			SolidConstructionVisibility_TransparentObjects();
			SolidConstructionVisibility_InvisibleObjects();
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
				// Area mode returns a one-element array holding null, and volume mode returns
				// null.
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
			SolidConstructionVisibility visib = new SolidConstructionVisibility(this);
			return visib;
		}
		#endregion
		#region Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		private void SolidConstructionVisibility_TransparentObjects()
		{
			// Supports, walls, chimneys, roof parts, dormers and foundations are drawn
			// transparent, the same set the floor variant uses.
			objectsToBeTransparent.Add(typeof(BaseSupport));
			objectsToBeTransparent.Add(typeof(BaseWall));
			objectsToBeTransparent.Add(typeof(BaseChimney));
			objectsToBeTransparent.Add(typeof(BaseRoof));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape));
			objectsToBeTransparent.Add(typeof(BaseDormer));
			objectsToBeTransparent.Add(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
			objectsToBeTransparent.Add(typeof(BaseFoundation));
		}
		private void SolidConstructionVisibility_InvisibleObjects()
		{
			// Ceilings, mesh objects and BaseSolidConstruction, the measured type, are hidden.
			objectsToBeInvisible.Add(typeof(BaseCeiling));
			objectsToBeInvisible.Add(typeof(BaseSolidConstruction));
			objectsToBeInvisible.Add(typeof(BMeshObject));
		}
		#endregion
	}
}
