using System.Collections.Generic;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A front view object whose drawings and measures are given from outside (e.g. a facade
	/// picture built by a dialog), to be shown in a <see cref="FrontViewForm"/>.
	/// </summary>
	public class DefaultFrontViewObject : BaseObject, IFrontViewRepresentable
	{
		private List<FrontViewDisplayItem> displayList = new List<FrontViewDisplayItem>();
		private List<MeasureDisplayItem> measureDisplayList = new List<MeasureDisplayItem>();
		private BaseObject insertionObject;

		public DefaultFrontViewObject(Document doc)
			: base(doc)
		{
		}

		public List<FrontViewDisplayItem> DisplayList
		{
			get { return this.displayList; }
			set { this.displayList = value ?? new List<FrontViewDisplayItem>(); }
		}

		public List<FrontViewDisplayItem> GetDisplayList(ViewManFrontView viewMan)
		{
			return this.displayList;
		}

		/// <summary>
		/// The extent of the drawings, as given (null until set).
		/// </summary>
		public BBox3 DisplaySize { get; set; }

		public List<MeasureDisplayItem> MeasureDisplayList
		{
			get { return this.measureDisplayList; }
			set { this.measureDisplayList = value ?? new List<MeasureDisplayItem>(); }
		}

		/// <summary>
		/// The object the drawings belong to: this object unless another is set.
		/// </summary>
		public BaseObject InsertionObject
		{
			get { return this.insertionObject ?? this; }
			set { this.insertionObject = value; }
		}

		public string PlaneName
		{
			get { return this.Name; }
		}

		public BViewFront2D ViewFoil { get; set; }
	}
}
