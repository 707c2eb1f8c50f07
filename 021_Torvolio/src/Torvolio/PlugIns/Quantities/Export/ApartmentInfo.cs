using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Quantities.Export
{
	/// <summary>
	/// Datos de una vivienda y sus cuartos para la exportación.
	/// </summary>
	public class ApartmentInfo
	{
		#region Miembros
		private string				name;
		private int					garages;
		private int					sheds;
		private int					aptBMCount;
		private string				buildingName;
		private bool				isEnclosed;
		/// <summary>
		/// The constructor replaces this list again.
		/// </summary>
		private List<RoomInfo>		roomList				= new List<RoomInfo>();
		#endregion
		#region Construcción
		/////////////////////////////////////////////////////////////////////////////////////////
		// Construcción
		/////////////////////////////////////////////////////////////////////////////////////////
		public ApartmentInfo(string name, int sheds, int garages, int apartmentsCount, string buildingName, bool isEnclosed)
		{
			this.name = name;
			this.sheds = sheds;
			this.garages = garages;
			// The setter can replace the list with null, and AreaSum would then throw.
			roomList = new List<RoomInfo>();
			// The stored field is aptBMCount and is exposed as ApartmentsCount.
			aptBMCount = apartmentsCount;
			this.buildingName = buildingName;
			this.isEnclosed = isEnclosed;
		}
		#endregion
		#region Propiedades y Métodos públicos
		/////////////////////////////////////////////////////////////////////////////////////////
		// Propiedades y Métodos públicos
		/////////////////////////////////////////////////////////////////////////////////////////
		public List<RoomInfo> RoomList
		{
			get { return roomList; }
			set { roomList = value; }
		}
		public string Name
		{
			get { return name; }
			set { name = value; }
		}
		/// <summary>
		/// Número de cobertizos
		/// </summary>
		public int Sheds
		{
			get { return sheds; }
			set { sheds = value; }
		}
		/// <summary>
		/// Número de garajes
		/// </summary>
		public int Garages
		{
			get { return garages; }
			set { garages = value; }
		}
		public int ApartmentsCount
		{
			get { return aptBMCount; }
			set { aptBMCount = value; }
		}

		/// <summary>
		/// Devuelve el nombre del bloque al que pertenece la vivienda
		/// </summary>
		public string BuildingName
		{
			get { return buildingName; }
			set { buildingName = value; }
		}

		public bool IsEnclosed
		{
			get { return isEnclosed; }
			set { isEnclosed = value; }
		}

		/// <summary>
		/// Devuelve la suma de áreas del prototipo de la vivienda.
		/// </summary>
		public double AreaSum
		{
			get
			{
				// With an empty list the sum is 0. Rooms of 20.5 and 12.0 give 32.5.
				double sum = 0.0;
				foreach (RoomInfo ri in roomList) {
					// Only AreaWoFlV is summed.
					sum += ri.AreaWoFlV;
				}
				return sum;
			}
		}
		#endregion
	}
}
