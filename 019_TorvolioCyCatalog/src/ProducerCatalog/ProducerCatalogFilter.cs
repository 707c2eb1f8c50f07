/*
 * Abstract base for producer catalog filters that holds an ID and a search string, both of which
 * can be changed after construction.
 */
namespace Torvolio.CyCatalog.ProducerCatalog
{
	using System.Windows.Forms;
	
	using Infragistics.Win.Misc;
	using Infragistics.Win.UltraWinEditors;
	
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls.CatalogTreeView;	
	using Torvolio.PrilaZo.IO;
	
	/// <summary>
	/// Summary description for ProducerCatalogFilter.
	/// </summary>
	public abstract class ProducerCatalogFilter
	{
		private	string						id				= string.Empty;
		private	string						searchString	= string.Empty;

		/// <summary>
		/// Both values are stored as passed, so a null argument replaces the empty-string defaults.
		/// </summary>
		public	ProducerCatalogFilter( string id, string Searchstring )
		{
			this.searchString	= Searchstring;
			this.id				= id;
		}
		
		#region	Properties

		public	string		ID
		{
			get { return this.id; }
			set { this.id = value; }
		}

		public	string		SearchString
		{
			get { return this.searchString; }
			set { this.searchString = value; }
		}

		#endregion	
	}
}
