/*
 * Keeps display options for line width, guides and a cursor line count, plus a most-recently-used
 * material list of at most 20 entries, each with a use count. The clone constructor and Clone both
 * go through CopyValuesTo, which passes a CommonSettings target to DeepCopyMembersTo; that method
 * copies the three scalar fields only. ReadDefaults loads the scalars from a configuration
 * category and replays the stored names UsedMat20 down to UsedMat1 through AddMaterialName.
 * WriteDefaults stores the list in index order as UsedMat1 onward and then persists the
 * configuration.
 */
using System.Collections.Generic;


using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;


namespace Torvolio.CyCore.Settings 
{
	/// <summary>
	/// Provides Common Settings data
	/// </summary>
	public class CommonSettings : CyDialogData, ICyDialogDefaultsProvider 
	{
		#region BeginInit, EndInit
		/// <summary>
		/// Clone constructor. Creates an object of this class AND copies
		/// all values from source to this.
		/// </summary>
		/// <param name="source"></param>
		public CommonSettings(CommonSettings source) : base(source) 
		{
			// base(source) runs first, then the values are copied onto the new object, so the copy
			// gets the three scalar fields as DeepCopyMembersTo sets them.
			source.CopyValuesTo(this);
		}


		/// <summary>
		/// Default constructor
		/// </summary>
		public CommonSettings() : base() 
		{
            // These match the fallbacks ReadDefaults uses for absent keys, so a fresh object and
            // one read from an empty category agree.
            showLineWidth = true;
            showGuides = true;
            maxCursorLineCount = 500;
		}
		#endregion

		#region UsedMaterials & The Like
		/// <summary>
		/// Returns the live list rather than a copy, so a caller that adds, removes or reorders
		/// items changes this object's state directly.
		/// </summary>
		public List<UsedMaterialItem> UsedMaterials
		{
			get { return usedMaterials;	}
		}

        /// <summary>
        /// Shell sort in place, descending by CntUsed, with the gap halving from n/2 down to 1. For
        /// five items the gaps are 2 then 1. A list of 0 or 1 items skips the loop because n/2 is
        /// 0. Items with equal counts may change their relative order.
        /// </summary>
        public static void SortMaterials (List<UsedMaterialItem> sortedList)
        {
            int n = sortedList.Count;

            for (int gap = n/2; gap > 0; gap /= 2)
                for (int outerBound = gap; outerBound < n; outerBound++)
                {
					int innerBound = outerBound - gap;

                    // Steps back by gap while the earlier item has the smaller count, so larger
                    // counts move toward the front.
                    while( innerBound >=0 &&
						sortedList[innerBound].CntUsed < sortedList[innerBound+gap].CntUsed )
                    {
						int swapIndex = innerBound + gap;
                        UsedMaterialItem tmp = sortedList[innerBound];
                        sortedList[innerBound] = sortedList[swapIndex];
                        sortedList[swapIndex] = tmp;
                        innerBound -= gap;
                    }
                }
        }

		/// <summary>
		/// Counts one use of a material name. A new name goes to index 0 with a count of 0. Any
		/// exception is caught and ignored, including the one a null name raises at name.Length.
		/// </summary>
		public void AddMaterialName(string name)
		{
            try
            {
                if (name.Length < 1)
                    return;

			    UsedMaterialItem item = null;

			    foreach(UsedMaterialItem it in usedMaterials)
			    {
				    // The third argument true makes the comparison ignore case, so "Steel" and
				    // "STEEL" share one entry and the first stored spelling is kept.
				    if(string.Compare(it.MatName, name, true) == 0)
				    {
					    item = it;
					    break;
				    }
			    }

			    if(item != null)
			    {
				    item.cntUsed++;
			    }
			    else
			    {
				    // At 20 items the least-used one is removed before the new name is inserted,
				    // so the list never grows past 20.
				    if(usedMaterials.Count >= 20)
				    {
					    UsedMaterialItem itemFind = (UsedMaterialItem) usedMaterials[0];
					    // search for minimum useage count
					    for(int i = 1; i < usedMaterials.Count; i++)
					    {
						    UsedMaterialItem itemTest = (UsedMaterialItem) usedMaterials[i];
						    // Because of <=, the last item with the lowest count wins a tie. With
						    // 20 items all at count 0, index 19 is removed and the new name takes
						    // index 0.
						    if(itemTest.CntUsed <= itemFind.CntUsed)
							    itemFind = itemTest;		
					    }
					    usedMaterials.Remove(itemFind);
					    usedMaterials.Insert(0, new UsedMaterialItem(name));
				    }
				    else
				    {
					    usedMaterials.Insert(0, new UsedMaterialItem(name));
				    }
			    }
            }
            catch
            {}
		}
        #endregion

		#region IDataProvider Members
		public bool ShowLineWidth 
		{
			get
			{
                return showLineWidth;
			}
			set
			{
                showLineWidth = value;
			}
		}

		public bool ShowGuides
		{
			get {return showGuides;}
			set{showGuides = value;}
		}

	
        public int MaxCursorLineCount
        {
            get {
                
                return maxCursorLineCount;
            }
            set
            {
                maxCursorLineCount = value;
            }
        }
        #endregion

        #region ICyDialogDatasProvider
        /// <summary>
        /// Copies the values to the given CyDialogData object
        /// </summary>
        /// <param name="destination">Destination for copying</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                // copy not necessary 
                return;
            }

            // check object types
            CommonSettings commonData = destination as CommonSettings;
            // A destination of any other CyDialogData type is left unchanged without an error.
            if (commonData == null)
            {
                return;
            }

            // copy members
            DeepCopyMembersTo(commonData);
        }
        #endregion

        #region ICyDialogDefaultsProvider Members
        /// <summary>
        /// Liest die Default-Werte aus der Konfigurationsdatei.
        /// </summary>
        /// <param name="eventArgs">Event-Parameter</param>
        /// <returns>Flag, ob Default-Einstellung existieren</returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {		
            CyConfigCategory category = eventArgs.ConfigCategory;

            // Without a category nothing is read, false is returned, and the current values stay
            // as they are.
            if (category == null)
            {
                return false;
            }

            // read the values
            showLineWidth = category.GetValue("ShowLineWidth", true);
            showGuides = category.GetValue("ShowGuides", true);
		    maxCursorLineCount = category.GetValue("MaxCursorLineCount", 500);

            // Reading from 20 down to 1 while AddMaterialName inserts at index 0 puts UsedMat1
            // back at index 0, where WriteDefaults took it from. A name that is already present
            // has its count raised instead of being added again.
            for(int i = 20; i >= 1 ; i--)
			{
				string matName = "UsedMat" + i.ToString();
				string s = category.GetValue(matName, "");
				if(s != null)
				{
					// Only names longer than one character are replayed. A missing key yields the
					// empty default and is skipped.
					if(s.Length > 1) 
						AddMaterialName(s);
				}
			}
            return true;
        }

        /// <summary>
        /// Schreibt die Default-Werte in die Konfigurationsdatei
        /// </summary>
        /// <param name="eventArgs">Event-Parameter</param>
        /// <returns>Alles OK?</returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
            {
                return false;
            }

            // write the values
            category.SetValue("ShowLineWidth", showLineWidth);
            category.SetValue("ShowGuides", showGuides);
            category.SetValue("MaxCursorLineCount", maxCursorLineCount);

            // For a list of N items this loop sets only the keys UsedMat1 through UsedMatN.
            for (int i = 1; i <= usedMaterials.Count; i++)
            {
                string matName = "UsedMat" + i.ToString();
                category.SetValue(matName, (UsedMaterialItem)usedMaterials[i-1]);
            }

            // persist the changes
            return category.Configuration.PersistChanges();
        }
        #endregion

        #region Cloning

        public override object Clone()
        {
            return new CommonSettings(this);
        }

        /// <summary>
        /// Only the scalar fields are copied; the destination's material list is left as it is.
        /// </summary>
        private void DeepCopyMembersTo(CommonSettings destination)
        {
            destination.showLineWidth = showLineWidth;
            destination.showGuides = showGuides;
		    destination.maxCursorLineCount = maxCursorLineCount;
        }
        #endregion

		private List<UsedMaterialItem> usedMaterials = new List<UsedMaterialItem>();
		private Torvolio.CyGUI.Drawing.CustomHatches.UsedCustomHatches usedCustomHatches = DrawUtil.UsedCustomHatches;

        private bool showLineWidth;
        
        private bool showGuides;

	    /// <summary>
	    /// The default constructor also assigns this value. ReadDefaults replaces it with the
	    /// stored value, or with 500 when the key is absent.
	    /// </summary>
	    private int maxCursorLineCount = 500; // standard value
    }
}
