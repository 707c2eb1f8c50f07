/*
 * Pairs a material name with a use count. The name is fixed after construction, and the count is
 * internal so that AddMaterialName can raise it.
 */
namespace Torvolio.CyCore.Settings
{
	public class UsedMaterialItem
	{
		private string matName;
		
		internal int cntUsed;
		
		public UsedMaterialItem(string matName)
		{
			cntUsed = 0;
			this.matName = matName;
		}

		public UsedMaterialItem(string matName, int cntUsed)
		{
			this.cntUsed = cntUsed;
			this.matName = matName;
		}


		#region Properties
		public string MatName 
		{
			get {return matName;}
		}

		public int CntUsed
		{
			get{return cntUsed;}
		}	
		#endregion
	}
}
