namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A drawing of an object in a front (elevation) view: a 2D object in the front plane of the
	/// object (x along it, y up) and whether it can be picked there.
	/// </summary>
	public class FrontViewDisplayItem
	{
		private readonly V2DObject displayObject;
		private readonly bool selectable;

		public FrontViewDisplayItem(V2DObject displayObject, bool selectable)
		{
			this.displayObject = displayObject;
			this.selectable = selectable;
		}

		public V2DObject DisplayObject
		{
			get { return this.displayObject; }
		}

		/// <summary>
		/// True: the drawing can be picked in the front view (e.g. a field of a facade).
		/// </summary>
		public bool Selectable
		{
			get { return this.selectable; }
		}

		/// <summary>
		/// What the drawing shows (e.g. the field), for the one who made it.
		/// </summary>
		public object Tag { get; set; }
	}
}
