/*
 * Filter that describes producers by a postal code range and a ProducerFilterType. Both bounds
 * start empty and are zero-padded to five characters when set.
 */
namespace Torvolio.CyCatalog.ProducerCatalog
{
	using System;
	using System.Windows.Forms;
	
	using Infragistics.Win.Misc;
	using Infragistics.Win.UltraWinEditors;
	
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls.CatalogTreeView;	
	using Torvolio.PrilaZo.IO;
	
	/// <summary>
	/// Summary description for ProducerCatalogFilterProducer.
	/// </summary>
	public class	ProducerCatalogFilterProducer : ProducerCatalogFilter
	{
		#region Initialization 

		public	ProducerCatalogFilterProducer( string id, string searchString )
			: base ( id, searchString )
		{
			this.lowerPostalCode			= string.Empty;
			this.upperPostalCode			= string.Empty;
		}

		#endregion	

		#region Properties

		public	string	LowerPostalCode
		{
			get { return this.lowerPostalCode; }
			set 
			{
				this.lowerPostalCode	= value;
				// Pads on the left to at least five characters, so "812" becomes "00812". Longer
				// codes stay unchanged, and a null value throws on Length.
				while (lowerPostalCode.Length < 5) 
				{
					lowerPostalCode		= lowerPostalCode.Insert(0, "0");
				}
			}
		}

		public	string	UpperPostalCode
		{
			get { return this.upperPostalCode; }
			set 
			{ 
				this.upperPostalCode	= value; 
				// Same left padding as LowerPostalCode, so "7" becomes "00007".
				while (upperPostalCode.Length < 5) 
				{
					upperPostalCode		= upperPostalCode.Insert(0, "0");
				}

			}
		}

		/// <summary>
		/// Stored in animalName, with no padding or check applied.
		/// </summary>
		public	ProducerFilterType	Type
		{
			get {return this.animalName;}
			set {this.animalName = value;}
		}
		
		#endregion Properties
		
		#region Implementation

		private	string						lowerPostalCode;
		private	string						upperPostalCode;
		private	ProducerFilterType			animalName;

		#endregion Implementation
	}
}
