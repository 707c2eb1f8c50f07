using Torvolio.PrilaZo;
using System.Windows;

namespace Torvolio.CyCatalog.ChunkData
{
	/// <summary>
	/// Defines the type which was used to manipulate (add, remove, replace...) 
	/// elements in the datastructure.
	/// </summary>
	public enum ChunkDataOperationType
	{
		/// <summary>
		/// default initial value, no operation occured.
		/// </summary>
		None		= 0,
		/// <summary>
		/// add new data.
		/// </summary>
		Add			= 1,
		/// <summary>
		/// add or replace existing new data if it does not exist.
		/// </summary>
		AddReplace	= 2,
		/// <summary>
		/// replace data if existing, else no operation is made.
		/// </summary>
		Replace		= 3,
		/// <summary>
		/// remove an element.
		/// </summary>
		Remove		= 4
	};
}
