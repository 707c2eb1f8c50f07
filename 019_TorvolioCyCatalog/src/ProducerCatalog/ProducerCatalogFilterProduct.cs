/*
 * Filter for products that combines a CatalogFilterEnum type, a minimum and a maximum price, and a
 * list of producers fetched when the filter is built.
 */
namespace Torvolio.CyCatalog.ProducerCatalog
{
	using System;
	using System.Collections;
	using System.Windows.Forms;
	
	using Infragistics.Win.Misc;
	using Infragistics.Win.UltraWinEditors;
	
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls.CatalogTreeView;	
	using Torvolio.PrilaZo;
	using Torvolio.PrilaZo.IO;

	/// <summary>
	/// Summary description for ProducerCatalogFilterProduct.
	/// </summary>
	public class	ProducerCatalogFilterProduct : ProducerCatalogFilter
	{
		#region Initialization 

		public	ProducerCatalogFilterProduct( string ID, string searchString, CatalogFilterEnum Enum, bool filterCompanies )
			: base ( ID, searchString )
		{
			this.type						= Enum;
			// Every construction queries the database at GlobalConfig.DatabasePath for producers
			// in ascending order and passes filterCompanies through to that query.
			this.producerList				= new ProducerCatalogHandler( GlobalConfig.DatabasePath ).GetProducerAscending( filterCompanies );
		}

		#endregion	

		#region Properties

		public	CatalogFilterEnum	Type
		{
			get {return this.type;}
			set {this.type = value;}
		}

		/// <summary>
		/// The setter can replace the whole list, including with null.
		/// </summary>
		public	ArrayList	ProducerList
		{
			get {return this.producerList;}
			set {this.producerList = value;}
		}

		public	double	MaxPrice
		{
			get {return this.maxPrice;}
			set {this.maxPrice = value;}
		}

		public	double	MinPrice
		{
			get {return this.minPrice;}
			set {this.minPrice = value;}
		}

		#endregion Properties

		#region Implementation

		private	CatalogFilterEnum			type;
		private	ArrayList					producerList;
		/// <summary>
		/// Both price bounds default to 0.0 until set, and the setters store any value as given.
		/// </summary>
		private	double						maxPrice;
		private	double						minPrice;

		#endregion Implementation
	}
}
