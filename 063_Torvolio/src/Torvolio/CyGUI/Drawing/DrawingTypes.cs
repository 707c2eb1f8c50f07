using System;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// The values are single bits, so they combine; for example 1 | 16 = 17 applies only the line
	/// color and the fill color.
	/// </summary>
	[Flags]
	public enum ApplyDrawingPropsFlags
	{
		None = 0,
		ApplyLineColor = 1,
		ApplyLineWidth = 2,
		ApplyLinePenStyle = 4,
		ApplyLineOther = 8,
		ApplyFillColor = 16,
		ApplyFillBackColor = 32,
		ApplyFillStyle = 64,
		ApplyFillOther = 128
	}

	public enum FillStyle
	{
		Empty,
		Solid,
		Texture,
		Hatch,
		LinearGradient,
		Symbol,
		PathGradient,
		CustomHatch,
		Transparent,
		// named by the ACP loader
		HatchFill,
		HorzFill,
		VertFill,
		// named by the roof wind zone preview and grid array properties; each has its own value
		HS_FDIAGONAL,
		kNone,
		// named by the elements, pages and the DXF import; each has its own value
		None,
		Clear,
		Invalid,
		NoFill,
		TransparentFill,
		CustomShade,
		// named by the sketches, visualizers, previews, element properties and the foil fill dialog; each has its own value
		Color,
		HatchedGradient,
		Hatched,
		ByColor,
		Fill,
		eSolid,
		FillWithSolidColor,
		Gradient,
		WHHS,
		SolidFill,
		/// <summary>040 AcadDrawingWriter.cs Cast writes Hatch as the DXF pattern "LINE"; 043 Entities/AcadImportHatch.cs reads "LINE" back as Pattern, with the hatch style that only Hatch draws.</summary>
		Pattern = Hatch,
		/// <summary>056 V2D/V2DArc.cs draws CYFS_CUSTOM with the custom hatch brush where its twin, 056 V2D/V2DPolygon.cs Draw, tests CustomShade.</summary>
		CYFS_CUSTOM = CustomShade,
		/// <summary>072 Facade/FacadeProperties.cs fills the outline with the report colour and the holes white where its twin, 072 Roof/RoofInformationItem.cs, names SolidFill.</summary>
		FromProperties = SolidFill,
		/// <summary>060 Brivelin/CyAEC/Elements/Layer/BaseLayoutProperties.cs, the twin of the layer's default materials, sets the bearer's material fill to Transparent where the layer (CaltaRa.cs) names PureColorFill.</summary>
		PureColorFill = Transparent
	}

	public enum HAlignment
	{
		Left,
		Center,
		Right,
		// named by the stair, element labels and C1 assistant forms; each has its own value
		Centre,
		Far,
		// the C1 assistant's haCenter binds to this member (Visual Basic names are case-insensitive)
		HACenter,
		HLinks,
		Middle,
		eCenter,
		eHACenter,
		eHALeft,
		eHAlignment_Left,
		enmCenter,
		e1_HAlignCenter,
		// named by the C1 assistant's forms 14 and 97, each its own
		eLeft,
		HAlign_CENTER
	}

	public interface IDrawingPropsTarget
	{
		/// <summary>
		/// Only the parts named in flags are to be applied; the rest of both property sets is
		/// ignored.
		/// </summary>
		void ApplyDrawingProps(ApplyDrawingPropsFlags flags, LineProperties lineProps, FillProperties fillProps);
	}

	public enum LineStyle
	{
		Empty,
		Solid,
		Filled,
		/// <summary>
		/// Solid line whose dash pattern is the DIN line type of its pen style, fitted to the line.
		/// </summary>
		DinLineStyle,
		/// <summary>
		/// Drawn as the deviation line style (e.g. insulation zig-zag) of its pen style.
		/// </summary>
		Deviation,
		/// <summary>
		/// Drawn with the pen scaled over the object's extent, like a back line.
		/// </summary>
		UseBackLine,
		Dash,
		// named by the elements, previews and views; each has its own value
		None,
		DEVIATION,
		Standard,
		NonEditable,
		Null,
		Arrow,
		Invalid,
		// named by the colour bar, evaluation line, trapezoid profile, door and wall properties and the view manager; each has its own value
		Default,
		Simple,
		HDASHED,
		Continuous,
		SolidLine,
		Dotted,
		/// <summary>056 V2D/V2DArc.cs scales the pen of CYLS_AES_EISENBAHN on a dummy horizontal line where its twin, 056 V2D/V2DPolygon.cs Draw (GetScalePen), does so for UseBackLine.</summary>
		CYLS_AES_EISENBAHN = UseBackLine,
		/// <summary>060 Brivelin/CyAEC/Elements/Layer/BaseLayoutProperties.cs, the twin of the layer preview, draws the end lines that stick out past the layers with Solid where the layer (CaltaRa.cs) names CenterDash.</summary>
		CenterDash = Solid
	}

	public enum PenStyle
	{
		Solid,
		Dash,
		Dot,
		DashDot,
		DashDotDot,
		Point,
		Centered,
		// named by the elements and view properties; each has its own value
		ByBlock,
		ByLayer,
		Dashed,
		Dotted,
		Massiv_Level1,
		ShortDash,
		DOT_LINE,
		DASH_LARGE,
		Single,
		CutOff,
		DashDotDash,
		Double
	}

	/// <summary>
	/// The name says changed, but the args are preview args.
	/// </summary>
	public delegate void PropertiesChangedEventHandler(object sender, PropertiesPreviewEventArgs e);

	public enum VAlignment
	{
		Top,
		Center,
		Bottom,
		Middle,
		// named by the DXF import, stair, quantities and colour bar texts; each has its own value
		Base,
		Baseline,
		Default,
		VCenter,
		VACenter,
		VABottom
	}
}
