using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Access mode specifies permitted access to the DOM for the opening thread.
	/// </summary>
	[FlagsAttribute]
	public enum LlDomAccessMode
	{
		/// <summary>
		/// You can manipulate the DOM.
		/// </summary>
		ReadWrite = 0x40000000, // 1073741824
		/// <summary>
		/// You can only view the DOM, but not change the DOM.
		/// This makes rendering possible and is the only permitted mode if using a shared DOM 
		/// </summary>
		ReadOnly = 0x00000000 // 0
	}

	/// <summary>
	/// File mode defines wether a new file is to be created or an existing file is to be opened.
	/// </summary>
	[FlagsAttribute]
	public enum LlDomFileMode
	{
		/// <summary>
		/// Open an existing project file.
		/// This fails if the project file is damaged or does not exist.
		/// </summary>
		Open = 0x00000000, // 0

		/// <summary>
		/// Create a new project file.
		/// If the file does not exist, a new project file is created in memory.
		/// </summary>
		Create = 0x10000000, // 268435456

		/// <summary>
		/// Create a new project file, regardless if the file exists.
		/// </summary>
		CreateNew = 0x20000000, // 536870912

		/// <summary>
		/// Open an existing project file, or createa a new one.
		/// If the file exists, it is not read, but a new project is created in memory and 
		/// associated with the path. When the <see cref="LlDom.SaveProject(string, bool)">project is saved</see>, the existing file is overwritten.
		/// </summary>
		OpenOrCreate = Create | CreateNew // (Create Or CreateNew)
	}

	/// <summary>
	/// Options for the DOM.
	/// </summary>
	[FlagsAttribute]
	public enum LlDomSettings
	{
		/// <summary>
		/// Ignore (report as exception) corrupt project file or invalid or illegal DOM settings.<br></br>
		/// This may lead to an unpredictable behavior if the DOM is changed externally.
		/// </summary>
		IgnoreErrors = 0x08000000, // 134217728
		/// <summary>
		/// Do not initialize the printer driver when starting a report (calling <see cref="LlPrintSelectFileDom"/>).
		/// </summary>
		NoPrinterInitialization = 0x04000000, // 67108864
		OpenWithNoError = 0x10000000
	}

	/// <summary>
	/// Possible ways to link an object to the edge of a form horizontally.
	/// </summary>
	[FlagsAttribute]
	public enum LlDomHorizontalLinkType
	{
		/// <summary>
		/// The object won't be linked to the horizontal edge of the form at all.
		/// </summary>
		None = 0,
		/// <summary>
		/// The object may be linked to the distance from the left side of the form.
		/// If linked, the distance to the left remains the same when the form width changes.
		/// </summary>
		RelativeToStart = 1,
		/// <summary>.
		/// The object may be linked to the distance from the right side of the form.
		/// If linked, the distance to the right remains the same when the form width changes.
		/// </summary>
		RelativeToEnd = 2,
		/// <summary>
		/// The object will be placed right edge of the form regardless of what the width of the form is.
		/// The distance from the right side of the form is always the same.
		/// Please note that <see cref="LlDomHorizontalSizeAdaptionType"/> also affects the horizontal position.
		/// </summary>
		AtEnd = 3, 
		/// <summary>
		/// Similar to <see cref="AtEnd"/>.
		/// In addition, the width of the object remains constant. If width of the form is 0, it is likely
		/// that the object will not be displayed at all.
		/// </summary>
		AtEndKeepSize = 0x4000 // 16384
	}

	/// <summary>
	/// Defines how an object changes its size when the form is resized horizontally
	/// if LlDomHorizontalLinkType is <see cref="LlDomHorizontalLinkType.RelativeToStart"/>
	/// or <see cref="LlDomHorizontalLinkType.RelativeToEnd"/> only.
	/// </summary>
	[FlagsAttribute]
	public enum LlDomHorizontalSizeAdaptionType
	{
		/// <summary>
		/// The object won't change its size horizontally.
		/// </summary>
		None = 0,
		/// <summary>
		/// The new width of the object is computed by (objwidth * ParentFormPropWidth) /
		/// ParentFormPropWidthInitial.
		/// </summary>
		Proportional = 0x0100,
		/// <summary>
		/// The new width of the object is computed by (objwidth * ParentFormPropWidthInitital) /
		/// ParentFormPropWidth.
		/// This will result in an object width that is smaller than the initial object width
		/// if the width of the form is increased.
		///
		/// If <see cref="LlDomHorizontalLinkType.RelativeToStart"/> is set, the minimal size
		/// is automatically reduced accordingly. Otherwise the minimal width will be set to 1 point.
		/// </summary>
		Inverse = 0x0200
	}

	/// <summary>
	/// Defines how an object changes its position vertically when the form is resized
	/// if LlDomVerticalLinkType is <see cref="LlDomVerticalLinkType.RelativeToStart"/>
	/// or <see cref="LlDomVerticalLinkType.RelativeToEnd"/> only.
	/// </summary>
	[FlagsAttribute]
	public enum LlDomVerticalSizeAdaptionType
	{
		/// <summary>
		/// The object won't adapt its size automatically.
		/// </summary>
		None = 0x0000,
		/// <summary>
		/// The new height of the object is computed by (objheigh * ParentFormPropHeight) /
		/// ParentFormPropHeightInitial.
		/// </summary>
		Proportional = 0x1000,
		/// <summary>
		/// The new height of the object is computed by (objheight * ParentFormPropHeightInitial) /
		/// ParentFormPropHeight.
		/// This will result in an object height that is smaller than the initial object height
		/// if the height of the form is increased.
		/// </summary>
		Inverse = 0x2000
	}

	/// <summary>
	/// Possible ways to link an object to the edge of a form vertically.
	/// </summary>
	[FlagsAttribute]
	public enum LlDomVerticalLinkType
	{
		/// <summary>
		/// The object won't be linked to the vertical edge of the form at all.
		/// </summary>
		None = 0,
		/// <summary>
		/// The object may be linked to the distance from the top of the form.
		/// If linked, the distance to the top remains the same when the form height changes.
		/// </summary>
		RelativeToStart = 0x0010,
		/// <summary>
		/// The object may be linked to the distance from the bottom edge of the form.
		/// If linked, the distance to the bottom remains the same when the form height changes.
		/// </summary>
		RelativeToEnd = 0x0020,
		/// <summary>
		/// The object will be placed right at the bottom edge of the form. The distance from the bottom to the form is always the same. Especially handy for footers.
		/// </summary>
		AtEnd = 0x0030,
		/// <summary>
		/// Similar to <see cref="AtEnd"/>. In addition, the height of the object remains constant. If height of the form is 0, it is likely that the object will not be displayed at all.
		/// </summary>
		AtEndKeepSize = 0x4000 // 16384
	}
}
