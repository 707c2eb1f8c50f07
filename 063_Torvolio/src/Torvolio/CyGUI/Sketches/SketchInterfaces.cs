using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Sketches
{
	/// <summary>
	/// The values are angles in degrees: 0 and 180 are horizontal, 90 and 270 are vertical.
	/// </summary>
	public enum AngleAlignment
	{
		Horizontal = 0,
		HorizontalRight = 180,
		Vertical = 270,
		VerticalDown = 90,
		// same as VerticalDown: the value is the measure's rotation in degrees (this enum's comment;
		// 063_Torvolio/src/Torvolio/CyGUI/Sketches/SketchMeasureAngle.cs: rotation = (int)value)
		DOWN = 90
	}


	/// <summary>
	/// Read-only sketch. Item indices range from 0 to ItemCount - 1.
	/// </summary>
	public interface ISketch
	{
		int ItemCount { get; }

		SketchItem GetItem(int index);
	}


	/// <summary>
	/// Sketch whose items can be added, removed and zoomed. A primitive may be bound to a control.
	/// </summary>
	public interface ISketchDynamic : ISketch
	{
		/// <summary>
		/// Returns an index, which can be passed to RemovePrimitive(int).
		/// </summary>
		int AddPrimitive(SketchPrimitive primitive, Control control);
		/// <summary>
		/// With includeBase set, the base sketch is cleared as well as the added primitives.
		/// </summary>
		void Clear(bool includeBase);
		bool RemovePrimitive(int index);
		bool RemovePrimitive(SketchPrimitive item);
		void ShowAll();
		/// <summary>
		/// Highlights the sketch item that belongs to the given control, in the given color.
		/// </summary>
		void SelectSketchItem(Control control, Color color);
		void ZoomAt(SketchZoom zoom);

		SketchPolygon BaseSketch { get; set; }
		int DecimalPlaces { get; set; }
		Size Size { get; }
		SketchItemList ItemList { get; }
		/// <summary>
		/// Size separates the drawing area from VirtualSize, which is the virtual drawing size.
		/// </summary>
		Size VirtualSize { get; set; }
		double WorldHeight { get; set; }
		double WorldWidth { get; set; }
		Torvolio.CyMath.Vector2 WorldOrigin { get; set; }
		/// <summary>
		/// Name and scale factor of the display unit used with DecimalPlaces.
		/// </summary>
		string UnitName { get; }
		double UnitFactor { get; }
	}


	/// <summary>
	/// Typed collection of sketch items, with the same shape as ICollection.
	/// </summary>
	public interface ISketchItemCollection
	{
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		void CopyTo(SketchItem[] array, int arrayIndex);

		ISketchItemEnumerator GetEnumerator();
	}


	public interface ISketchItemEnumerator
	{
		SketchItem Current
		{
			get;
		}

		bool MoveNext();
		void Reset();
	}


	/// <summary>
	/// Typed list of sketch items. Add returns the new item's index.
	/// </summary>
	public interface ISketchItemList : ISketchItemCollection
	{
		bool IsFixedSize
		{
			get;
		}
		bool IsReadOnly
		{
			get;
		}
		SketchItem this[int index]
		{
			get; set;
		}

		int Add(SketchItem value);
		void Clear();
		bool Contains(SketchItem value);
		int IndexOf(SketchItem value);
		void Insert(int index, SketchItem value);
		void Remove(SketchItem value);
		void RemoveAt(int index);
	}


	public interface ISketchStatic : ISketch
	{
		/// <summary>
		/// Places a control at a sketch position, with a text.
		/// </summary>
		void AddControl(Control control, Torvolio.CyMath.Vector2 position, string text);
	}


	/// <summary>
	/// The values are signed steps, -1 and +1, so they can be added to an index.
	/// </summary>
	public enum MoveDirection
	{
		Left = -1,
		Right = 1,
		/// <summary>The twin DrawMeasureHeight methods turn the direction round for a mirrored measure: 036 MelvaTix/IxreTia/SectionPair/PairMath.cs:304-307 down to up (else down), 037 Torvolio/RoofDrawing/PreviewGeometry.cs:276-280 Left to Right (else Left).</summary>
		down = Left,
		up = Right,
		/// <summary>Turning directions of an angle measure; it opens its arc as for Left only under Left.</summary>
		ClockWise = 2,
		CounterClockWise = 3
	}
}
