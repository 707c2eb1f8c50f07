/*
 * Declares the shared enums, delegate and interfaces of the ControlListView: its look, grid lines,
 * hit regions, change kinds, column and hover states, and sorting. IEmbeddedControl is the
 * contract for a control hosted in a cell; it is loaded with its item, sub-item and list and
 * unloaded afterward. ICLVSorter sorts a CLVItemCollection by one column and direction.
 */
namespace Torvolio.CyGUI.Controls.ControlListView
{
	public enum CLVControlStyle
	{
		Normal,
		SuperFlat,
		XP
	}

	public enum CLVGridLine
	{
		Both,
		Vertical,
		Horizontal
	}

	public enum CLVGridLineStyle
	{
		None,
		Dashed,
		Solid
	}

	public enum CLVGridType
	{
		Normal,
		OnExists
	}

	public enum CLVListRegion
	{
		header,
		client,
		nonclient
	}

	public delegate void ChangedEventHandler(object source, ChangedEventArgs e);

	public enum ChangedType
	{
		GeneralInvalidate,
		SubItemChanged,
		SubItemCollectionChanged,
		ItemChanged,
		ItemCollectionChanged,
		ColumnChanged,
		ColumnCollectionChanged,
		FocusedChanged,
		SelectionChanged,
		ColumnStateChanged
	}

	public enum ColumnState
	{
		None,
		Pressed,
		Hot
	}

	/// <summary>
	/// Internal to the assembly, like ICLVSorter, so it stays out of the public list view contract.
	/// </summary>
	internal enum CompareDirection
	{
		GreaterThan,
		LessThan
	}

	public enum HoverType
	{
		HoverStart,
		HoverEnd
	}

	public interface IEmbeddedControl
	{
		CLVItem Item { get; set; }
		CLVSubItem SubItem { get; set; }
		ControlListView ListControl { get; set; }

		string CLVReturnText();
		bool CLVLoad(CLVItem item, CLVSubItem subItem, ControlListView listControl);
		void CLVUnload();
	}

	public enum ListState
	{
		None,
		Selecting,
		ColumnSelect,
		ColumnResizing
	}

	public enum SortDirection
	{
		Ascending,
		Descending
	}

	public enum SortType
	{
		None,
		InsertionSort,
		MergeSort,
		QuickSort
	}

	internal interface ICLVSorter
	{
		bool NumericCompare { get; set; }
		bool StopRequested { get; set; }
		int SortColumn { get; set; }
		SortDirection SortDirection { get; set; }

		void Sort(CLVItemCollection items);
	}
}
