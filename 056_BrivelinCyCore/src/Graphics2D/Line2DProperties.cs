using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The properties of a 2D line object (<see cref="BaseLine"/>, <see cref="BaseMultiLines"/>...):
	/// its line style, its length (filled from the geometry before the dialog shows it) and the
	/// height of a deviation (insulation) line; the arrow heads at its ends and the symbol a symbol
	/// line repeats.
	/// </summary>
	[Serializable]
	public class Line2DProperties : BaseProperties, ICyDialogPageProvider
	{
		private LineProperties lineProps;
		private double length;
		private double deviationHeight;
		private LineArrowType arrowType = LineArrowType.NoArrow;
		private double arrowWidth = 0.1;
		private double arrowHeight = 0.2;
		private bool closedArrow;
		private bool arrowAtAllLines;
		private FillProperties arrowFillProps = new FillProperties();
		private string symbolPath;
		private Vector2 symbolDimensions = new Vector2(1.0, 1.0);
		[NonSerialized]
		private V2DObjectList symbol;

		public Line2DProperties(Type baseObjectType)
			: this(baseObjectType, 0)
		{
		}

		public Line2DProperties(Type baseObjectType, int subType)
			: this(baseObjectType, subType, new LineProperties())
		{
		}

		/// <summary>
		/// The line properties are copied; the caller's object is not held.
		/// </summary>
		public Line2DProperties(Type baseObjectType, int subType, LineProperties lineProps)
			: base(baseObjectType, subType)
		{
			this.lineProps = lineProps != null ? new LineProperties(lineProps) : new LineProperties();
			this.length = 0.0;
			this.deviationHeight = 0.0;
		}

		public Line2DProperties(Line2DProperties source)
			: base(source)
		{
			this.lineProps = new LineProperties(source.lineProps);
			this.length = source.length;
			this.deviationHeight = source.deviationHeight;
			this.CopyArrowAndSymbol(source, this);
		}

		protected Line2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			this.length = info.GetDouble("Length");
			this.deviationHeight = info.GetDouble("DeviationHeight");
			this.arrowType = (LineArrowType)info.GetValue("ArrowType", typeof(LineArrowType));
			this.arrowWidth = info.GetDouble("ArrowWidth");
			this.arrowHeight = info.GetDouble("ArrowHeight");
			this.closedArrow = info.GetBoolean("ClosedArrow");
			this.arrowAtAllLines = info.GetBoolean("ArrowAtAllLines");
			this.arrowFillProps = (FillProperties)info.GetValue("ArrowFillProps", typeof(FillProperties));
			this.symbolPath = info.GetString("SymbolPath");
			this.symbolDimensions = (Vector2)info.GetValue("SymbolDimensions", typeof(Vector2));
		}

		/// <summary>
		/// The style, width and colour of the line.
		/// </summary>
		public LineProperties LineProps
		{
			get { return this.lineProps; }
			set { this.lineProps = value ?? new LineProperties(); }
		}

		/// <summary>
		/// The length of the line; zero means "not entered" when the data is applied.
		/// </summary>
		public double Length
		{
			get { return this.length; }
			set { this.length = value; }
		}

		/// <summary>
		/// The height (width across the line) of a deviation line's pattern.
		/// </summary>
		public double DeviationHeight
		{
			get { return this.deviationHeight; }
			set { this.deviationHeight = value; }
		}

		/// <summary>
		/// At which ends the line gets an arrow head.
		/// </summary>
		public LineArrowType ArrowType
		{
			get { return this.arrowType; }
			set { this.arrowType = value; }
		}

		/// <summary>
		/// The width of an arrow head (across the line).
		/// </summary>
		public double ArrowWidth
		{
			get { return this.arrowWidth; }
			set { this.arrowWidth = value; }
		}

		/// <summary>
		/// The height of an arrow head (along the line).
		/// </summary>
		public double ArrowHeight
		{
			get { return this.arrowHeight; }
			set { this.arrowHeight = value; }
		}

		/// <summary>
		/// Whether an arrow head is a closed (filled with <see cref="ArrowFillProps"/>) triangle
		/// instead of two open strokes.
		/// </summary>
		public bool ClosedArrow
		{
			get { return this.closedArrow; }
			set { this.closedArrow = value; }
		}

		/// <summary>
		/// Whether a line of several pieces (a line path) gets the arrow heads at every piece
		/// instead of at its two ends only.
		/// </summary>
		public bool ArrowAtAllLines
		{
			get { return this.arrowAtAllLines; }
			set { this.arrowAtAllLines = value; }
		}

		/// <summary>
		/// The fill of closed arrow heads.
		/// </summary>
		public FillProperties ArrowFillProps
		{
			get { return this.arrowFillProps; }
			set { this.arrowFillProps = value ?? new FillProperties(); }
		}

		/// <summary>
		/// The symbol file a symbol line (LineProps.UseSymbol) repeats. Setting it reads the file:
		/// <see cref="Symbol"/> holds its objects and <see cref="SymbolDimensions"/> takes their
		/// size (a file that cannot be read leaves no symbol and the dimensions as they are).
		/// </summary>
		public string SymbolPath
		{
			get { return this.symbolPath; }
			set
			{
				this.symbolPath = value;
				this.symbol = null;
				V2DObjectList objects = this.Symbol;
				if (objects != null)
				{
					V2DBoundingBox box = objects.GetBoundingBox();
					if (!box.IsEmpty)
					{
						this.symbolDimensions = new Vector2(box.Width, box.Height);
					}
				}
			}
		}

		/// <summary>
		/// The objects of the symbol file (read when first asked for); null without a readable
		/// symbol file.
		/// </summary>
		public V2DObjectList Symbol
		{
			get
			{
				if (this.symbol == null && !string.IsNullOrEmpty(this.symbolPath) && System.IO.File.Exists(this.symbolPath))
				{
					this.symbol = new SymbolLoader().Load(this.symbolPath);
				}
				return this.symbol;
			}
		}

		/// <summary>
		/// The width (x) and height (y) one symbol of a symbol line is drawn with.
		/// </summary>
		public Vector2 SymbolDimensions
		{
			get { return this.symbolDimensions; }
		}

		/// <summary>
		/// Width over height of the symbol's objects, e.g. a 40 x 20 box gives 2.0; 1.0 without a
		/// symbol or with an empty box.
		/// </summary>
		public double GetSymbolAspectRatio()
		{
			V2DObjectList objects = this.Symbol;
			if (objects != null)
			{
				V2DBoundingBox box = objects.GetBoundingBox();
				if (!box.IsEmpty && box.Height > 0.0)
				{
					return box.Width / box.Height;
				}
			}
			return 1.0;
		}

		private void CopyArrowAndSymbol(Line2DProperties source, Line2DProperties target)
		{
			target.arrowType = source.arrowType;
			target.arrowWidth = source.arrowWidth;
			target.arrowHeight = source.arrowHeight;
			target.closedArrow = source.closedArrow;
			target.arrowAtAllLines = source.arrowAtAllLines;
			target.arrowFillProps = (FillProperties)source.arrowFillProps.Clone();
			target.symbolPath = source.symbolPath;
			target.symbolDimensions = new Vector2(source.symbolDimensions);
			target.symbol = source.symbol != null ? new V2DObjectList(source.symbol) : null;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			Line2DProperties target = destination as Line2DProperties;
			if (target != null && target != this)
			{
				this.lineProps.CopyValuesTo(target.lineProps);
				target.length = this.length;
				target.deviationHeight = this.deviationHeight;
				this.CopyArrowAndSymbol(this, target);
			}
		}

		/// <summary>
		/// The page of the 2D graphics plug-in that shows these properties.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			return this.FireDialogPages(args);
		}

		public override object Clone()
		{
			return new Line2DProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("LineProps", this.lineProps);
			info.AddValue("Length", this.length);
			info.AddValue("DeviationHeight", this.deviationHeight);
			info.AddValue("ArrowType", this.arrowType);
			info.AddValue("ArrowWidth", this.arrowWidth);
			info.AddValue("ArrowHeight", this.arrowHeight);
			info.AddValue("ClosedArrow", this.closedArrow);
			info.AddValue("ArrowAtAllLines", this.arrowAtAllLines);
			info.AddValue("ArrowFillProps", this.arrowFillProps);
			info.AddValue("SymbolPath", this.symbolPath);
			info.AddValue("SymbolDimensions", this.symbolDimensions);
		}
	}
}
