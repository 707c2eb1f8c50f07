/*
 * Configures how stories are presented when measuring their volume or area. The mode is derived
 * from an integer subtype index rather than from an enum. The class keeps no fields of its own,
 * and Params always returns null, so only the subtype index and the label tell the two modes
 * apart. Every constructor, including the copy and deserialization constructors, rebuilds the
 * inherited lists. These lists hide walls, floors, ceilings, cladding, roof parts, foundations and
 * mesh objects, and keep chimneys transparent.
 */
using System;
using System.Runtime.Serialization;
using System.Text;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.Quantities.Visibilities
{
	/// <summary>
	/// Implementa visibilidad de la planta BStory.
	/// </summary>
	[Serializable]
	public class StoryVisibility : QuantitiesVisibility
	{
		#region Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		// Construction
		/////////////////////////////////////////////////////////////////////////////////////////
		public StoryVisibility(int subTypeIndex)
						: base(typeof(Torvolio.CaltaRa.Model.BStory), subTypeIndex, 1, (subTypeIndex == 0) ? QuantitiesType.Volume : QuantitiesType.Area)
		{
			// Index 0 means volume. Any other value, including a negative one, means area,
			// matching the QuantitiesType chosen in the base call. Neither branch sets
			// drawingFlags, and string.Format with no arguments returns the brace-free key
			// unchanged.
			if (subTypeIndex == 0) {
				subTypeName = ResourceHelper.GetString(string.Format("strStoryVolume"));
			} else {
				subTypeName = ResourceHelper.GetString(string.Format("strStoryArea"));
			}
			StoryVisibility_TransparentObjects();
			StoryVisibility_InvisibleObjects();
		}
		/// <summary>
		/// Construye un objeto clonando una instancia existente. Para uso interno.
		/// </summary>
		public StoryVisibility(StoryVisibility source) : base(source)
		{
			// base(source) has already run with the argument before this check.
			if (source == null) throw new BaseArgumentNullException("source");
			StoryVisibility_TransparentObjects();
			StoryVisibility_InvisibleObjects();
		}
		#endregion
		#region Deserialization
		/////////////////////////////////////////////////////////////////////////////////////////
		// Deserialización a partir de soporte volátil
		/////////////////////////////////////////////////////////////////////////////////////////
		protected StoryVisibility(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			StoryVisibility_TransparentObjects();
			StoryVisibility_InvisibleObjects();
		}
		#endregion
			#region Metodos públicos
		//  ***************************************************************************************
		//  *************************** PROPIEDADES Y MÉTODOS PÚBLICOS ****************************
		//  ***************************************************************************************
		/// <summary>
		/// En el caso de los estratos no hay parámetros que gobiernen el visionado de los elementos
		/// </summary>
		public override object[] Params
		{
			get { return null; }
		}
		#endregion
		#region Copiado
		//  ***************************************************************************************
		//  *********************************** CLONACIÓN *****************************************
		//  ***************************************************************************************
		public override object Clone()
		{
			StoryVisibility visib = new StoryVisibility(this);
			return visib;
		}
		#endregion

		#region Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Métodos internos
		/////////////////////////////////////////////////////////////////////////////////////////
		private void StoryVisibility_TransparentObjects()
		{
			// Chimneys are the only type drawn transparent.
			objectsToBeTransparent.Add(typeof(BaseChimney));
		}
		private void StoryVisibility_InvisibleObjects()
		{
			// Mesh objects, walls, ceilings, floors, internal cladding, roofs, roof shapes,
			// dormers, dormer shapes, roof surfaces and foundations are all hidden.
			objectsToBeInvisible.Add(typeof(BMeshObject));
			objectsToBeInvisible.Add(typeof(BaseWall));
			objectsToBeInvisible.Add(typeof(BaseCeiling));
			objectsToBeInvisible.Add(typeof(BaseFloor));
			objectsToBeInvisible.Add(typeof(BaseInternalCladding));
			objectsToBeInvisible.Add(typeof(BaseRoof));
			objectsToBeInvisible.Add(typeof(BaseRoofShape));
			objectsToBeInvisible.Add(typeof(BaseDormer));
			objectsToBeInvisible.Add(typeof(BaseDormerShape));
			objectsToBeInvisible.Add(typeof(BaseRoofSurface));
			objectsToBeInvisible.Add(typeof(BaseFoundation));
		}
		#endregion
	}
}
