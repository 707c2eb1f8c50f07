using System;
using System.Drawing.Printing;
using evrilix.ListLabel14;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the Regions.Item</span>
	/// </summary>
	public class ListLabelDomRegion : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomRegion"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		internal ListLabelDomRegion(ListLabelDomItem item) : base (item.Parent, item.Handle) { }
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRegions"/> Collection and the index.
		/// </summary>
		/// <param name="regionCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRegions"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		protected void Initialize(ListLabelDomCollectionRegions regionCollection, int index)
		{
			// adjust index if needed
			if (index >= regionCollection.Count)
				index = regionCollection.Count;

			// After clamping, an index at or past the end appends the region after the last one.
			ListLabelDomItem item = regionCollection.NewItem(index, "");

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// Uses the clamped index so the wrapper lands where NewItem put the DOM item.
			regionCollection.Insert(index, this);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomRegion"/>. Creates a new Item at the end of the <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRegions"/> Collection.
		/// </summary>
		/// <param name="regionCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRegions"/> where this Item should be placed</param>
		public ListLabelDomRegion(ListLabelDomCollectionRegions regionCollection) : base(regionCollection.DomItem.Parent, 0)
		{
			// Count is passed so this constructor places the region last.
			Initialize(regionCollection, regionCollection.Count);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomRegion"/>. Creates a new Item with the given Index at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRegions"/> Collection.
		/// </summary>
		/// <param name="regionCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRegions"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		public ListLabelDomRegion(ListLabelDomCollectionRegions regionCollection, int index) : base(regionCollection.DomItem.Parent, 0)
		{
			Initialize(regionCollection, index);
		}

		#region pCollate

		/// <summary>
		/// <span class="keyword">Property for the Collate.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Collate
		{
			get { return GetProperty("Collate"); }
			set { SetProperty("Collate", value); }
		}

		#endregion

		#region pCondition

		/// <summary>
		/// <span class="keyword">Property for the Condition.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Condition
		{
			get { return GetProperty("Condition"); }
			set { SetProperty("Condition", value); }
		}

		#endregion

		#region pCopies

		/// <summary>
		/// <span class="keyword">Property for the Copies.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Copies
		{
			get { return GetProperty("Copies"); }
			set { SetProperty("Copies", value); }
		}

		#endregion

		#region pDevice

		/// <summary>
		/// <span class="keyword">Property for the Device.Object into the List &amp; Label DOM.</span>
		/// </summary>
		public ListLabelDomPropertyDevice Device
		{
			get { return new ListLabelDomPropertyDevice(GetObject("Device")); }
		}

		#endregion

		#region pIsStandardRegion

		/// <summary>
		/// <span class="keyword">Property for the IsStandardRegion.Property into the List &amp; Label DOM. (Read only)</span>
		/// </summary>
		internal bool IsStandardRegion
		{
			// Always false here, whatever the DOM holds.
			get { return false; }
		}

		#endregion

		#region pDuplex

		/// <summary>
		/// <span class="keyword">Property for the Duplex.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Duplex
		{
			get { return GetProperty("Duplex"); }
			set { SetProperty("Duplex", value); }
		}

		#endregion

		#region pFitPage

		/// <summary>
		/// <span class="keyword">Property for the FitPage.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string FitPage
		{
			get { return GetProperty("FitPage"); }
			set { SetProperty("FitPage", value); }
		}

		#endregion

		#region pForcePaperFormat

		/// <summary>
		/// <span class="keyword">Property for the ForcePaperFormat.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string ForcePaperFormat
		{
			get { return GetProperty("ForcePaperFormat"); }
			set { SetProperty("ForcePaperFormat", value); }
		}

		#endregion

		#region pLayout

		/// <summary>
		/// <span class="keyword">Property for the Layout.Object into the List &amp; Label DOM.</span>
		/// </summary>
		public ListLabelDomPropertyLayout Layout
		{
			get 
			{
				// Layout may be absent; both a missing property and an unknown-property exception
				// give null, so callers must check.
				try
				{
					if (PropertyExists("Layout"))
						return new ListLabelDomPropertyLayout(GetObject("Layout")); 
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
				return null;
			}
		}

		#endregion

		#region pName

		/// <summary>
		/// <span class="keyword">Property for the Name.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Name
		{
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		#endregion

		#region pPaper

		/// <summary>
		/// <span class="keyword">Property for the Paper.Object into the List &amp; Label DOM.</span>
		/// </summary>
		public ListLabelDomPropertyPaper Paper
		{
			get { return new ListLabelDomPropertyPaper(GetObject("Paper")); }
		}

		#endregion

		#region fSet

		/// <summary>
		/// <span class="keyword">Function to assign a <span class="codeph">System.Drawing.Printing.PrinterSettings</span> object to this region</span>
		/// </summary>
		/// <param name="printerSettings"><span class="keyword">[Required]</span> <span class="codeph">System.Drawing.Printing.PrinterSettings</span> object</param>
		public void Set(System.Drawing.Printing.PrinterSettings printerSettings)
		{
			// With no page settings the printer's default page settings are used.
			Set(printerSettings, null);
		}

		/// <summary>
		/// <span class="keyword">Function to assign a <span class="codeph">System.Drawing.Printing.PrinterSettings</span> and a <span class="codeph">System.Drawing.Printing.PageSettings</span> object to this region</span>
		/// </summary>
		/// <param name="printerSettings"><span class="keyword">[Required]</span> <span class="codeph">System.Drawing.Printing.PrinterSettings</span> object</param>
		/// <param name="pageSettings"><span class="keyword">[Optional]</span> <span class="codeph">System.Drawing.Printing.PageSettings</span> object</param>
		public void Set(System.Drawing.Printing.PrinterSettings printerSettings, System.Drawing.Printing.PageSettings pageSettings)
		{
			// GetHdevmode allocates a global memory block that this method must free.
			IntPtr lhMode;
			if (pageSettings != null)
				lhMode = printerSettings.GetHdevmode(pageSettings);
			else
				lhMode = printerSettings.GetHdevmode();

			// The printer name is wrapped in single quotes as the DOM expects quoted text.
			Device.Name = "'" + printerSettings.PrinterName + "'";

			IntPtr lpData;
			// The memory must be locked to get a pointer before its bytes can be read.
			lpData = LlCore.GlobalLock(lhMode);
			// GlobalSize gives the block length, so the whole DEVMODE is converted into the
			// string.
			Device.Devmode = LlCore.LlConvertBLOBToString(lpData, 
				LlCore.GlobalSize(lhMode),
				true);

			// Unlock before freeing; if the conversion throws, neither call runs and the block is
			// not released.
			LlCore.GlobalUnlock(lhMode);
			LlCore.GlobalFree(lhMode);
		}

		#endregion

		#region pSourceTray

		/// <summary>
		/// <span class="keyword">Property for the SourceTray.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string SourceTray
		{
			get { return GetProperty("SourceTray"); }
			set { SetProperty("SourceTray", value); }
		}

		#endregion

		#region pUsePhysicalPaper

		/// <summary>
		/// <span class="keyword">Property for the UsePhysicalPaper.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string UsePhysicalPaper
		{
			get { return GetProperty("UsePhysicalPaper"); }
			set { SetProperty("UsePhysicalPaper", value); }
		}

		#endregion

	}
}
