namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represent the dom layout base property
	/// </summary>
	public class ListLabelDomPropertyLayoutBase : ListLabelDomItem
	{
		/// <summary>
		/// Cached after the first read so repeated access reuses one wrapper, unlike Grid, which
		/// builds a new one each time.
		/// </summary>
		private ListLabelDomPropertyRulerGuides rulerGuides;

		internal ListLabelDomPropertyLayoutBase(ListLabelDomItem item) : base(item.Parent,item.Handle) { }
		#region Properties
		/// <summary>
		/// returns the grid object
		/// </summary>
		public ListLabelDomPropertyGrid Grid { get { return new ListLabelDomPropertyGrid(this.GetObject("Grid")); } }

		/// <summary>
		/// returns an collection of objcets which represents the ruler guides
		/// </summary>
		public ListLabelDomPropertyRulerGuides RulerGuides
		{
			get
			{
			  // The cache is never reset, so it keeps the handle obtained on first access.
			  if (rulerGuides==null)
				{
                  rulerGuides=new ListLabelDomPropertyRulerGuides(this.GetObject("RulerGuides"));
				}
				return rulerGuides;
			} 
		}
		#endregion


	}
}
