namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "Device" of a region: the printer name and its settings block.
	/// </summary>
	public class ListLabelDomPropertyDevice : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyDevice(ListLabelDomItem item) : base(item.Parent, item.Handle) {}

		public string Name
		{
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		public string Devmode
		{
			get { return GetProperty("Devmode"); }
			set { SetProperty("Devmode", value); }
		}
	}
}
