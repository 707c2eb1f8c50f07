using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Handler signatures for the component's events. Each one takes the sender and an event
	/// argument type specific to that event.
	/// </summary>
	public delegate void ShowHelpHandler(object sender, ShowHelpEventArgs e);
	public delegate void NotifyProgressHandler(object sender, NotifyProgressEventArgs e);
	/// <summary>
	/// This is the only handler here that takes a plain EventArgs, so no extra data is passed when
	/// a project is loaded.
	/// </summary>
	public delegate void ProjectLoadedHandler(object sender, EventArgs e);
	public delegate void PrintJobInfoHandler(object sender, PrintJobInfoEventArgs e);
	public delegate void SelectMenuHandler(object sender, SelectMenuEventArgs e);
	public delegate void ModifyMenuHandler(object sender, ModifyMenuEventArgs e);
	public delegate void ParameterAutoCompleteHandler(object sender, ParameterAutoCompleteEventArgs e);
	public delegate void VariableHelpTextHandler(object sender, VariableHelpTextEventArgs e);
	public delegate void SaveFilenameHandler(object sender, SaveFilenameEventArgs e);
	/// <summary>
	/// ViewerButtonState and ViewerButtonClicked have separate handlers because each has its own
	/// argument type.
	/// </summary>
	public delegate void ViewerButtonStateHandler(object sender, ViewerButtonStateEventArgs e);
	public delegate void ViewerButtonClickedHandler(object sender, ViewerButtonClickedEventArgs e);


}
