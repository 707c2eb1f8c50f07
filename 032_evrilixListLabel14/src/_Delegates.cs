/*
 * Declares the delegate types behind the library's events and its native callbacks. Most follow
 * the sender-plus-arguments pattern and return nothing, so anything a handler reports back has to
 * be written into its event-arguments object. Several events share one arguments type or take
 * plain EventArgs, which carries no data. The two stdcall delegates instead return an int to the
 * native caller and receive their message data as a raw IntPtr.
 */
using System;

namespace evrilix.ListLabel14
{
	public delegate void ShowHelpHandler(object sender, ShowHelpEventArgs e);
	public delegate void NotifyProgressHandler(object sender, NotifyProgressEventArgs e);
	/// <summary>
	/// Takes plain EventArgs, so the handler learns only that the event fired and which object
	/// raised it.
	/// </summary>
	public delegate void ProjectLoadedHandler(object sender, EventArgs e);
	public delegate void PrintJobInfoHandler(object sender, PrintJobInfoEventArgs e);
	public delegate void SelectMenuHandler(object sender, SelectMenuEventArgs e);
	public delegate void ModifyMenuHandler(object sender, ModifyMenuEventArgs e);
	public delegate void ParameterAutoCompleteHandler(object sender, ParameterAutoCompleteEventArgs e);
	public delegate void VariableHelpTextHandler(object sender, VariableHelpTextEventArgs e);
	public delegate void SaveFilenameHandler(object sender, SaveFilenameEventArgs e);
	public delegate void ViewerButtonStateHandler(object sender, ViewerButtonStateEventArgs e);
	public delegate void ViewerButtonClickedHandler(object sender, ViewerButtonClickedEventArgs e);
	/// <summary>
	/// Shares DefineElementsEventArgs with DefineFieldsHandler on the next line, so one method with
	/// this signature can be attached to both events.
	/// </summary>
	public delegate void DefineVariablesHandler(object sender, DefineElementsEventArgs e);
	public delegate void DefineFieldsHandler(object sender, DefineElementsEventArgs e);
	/// <summary>
	/// Like FailsFilterHandler below, this carries plain EventArgs and no per-call data.
	/// </summary>
	public delegate void DefinePrintOptionsHandler(object sender, EventArgs e);
	public delegate void FailsFilterHandler(object sender, EventArgs e);
	public delegate void DrawUserObjectHandler(object sender, DrawUserObjectEventArgs e);
	public delegate void EditUserObjectHandler(object sender, EditUserObjectEventArgs e);
	public delegate void EnableMenuHandler(object sender, EnableMenuEventArgs e);
	public delegate void ExpressionErrorHandler(object sender, ExpressionErrorEventArgs e);
	public delegate void EvaluateHandler(object sender, EvaluateEventArgs e);
	/// <summary>
	/// Each of the three ChangeDCProperties delegates has its own arguments type (create, page,
	/// document), so a handler written for one cannot be attached to the others.
	/// </summary>
	public delegate void ChangeDCPropertiesCreateHandler(object sender, ChangeDCPropertiesCreateEventArgs e);
	public delegate void ChangeDCPropertiesPageHandler(object sender, ChangeDCPropertiesPageEventArgs e);
	public delegate void ChangeDCPropertiesDocHandler(object sender, ChangeDCPropertiesDocEventArgs e);
	public delegate void InfoMeterHandler(object sender, InfoMeterEventArgs e);
	public delegate void DrawTableLineHandler(object sender, DrawTableLineEventArgs e);
	public delegate void DrawTableFieldHandler(object sender, DrawTableFieldEventArgs e);
	public delegate void DrawProjectHandler(object sender, DrawProjectEventArgs e);
	public delegate void DrawPageHandler(object sender, DrawPageEventArgs e);
	public delegate void DrawObjectHandler(object sender, DrawObjectEventArgs e);
	public delegate void HostPrinterHandler(object sender, HostPrinterEventArgs e);
	/// <summary>
	/// The four AutoDefine delegates each take a distinct arguments type, so handlers for element,
	/// data item, new line and new page events are not interchangeable.
	/// </summary>
	public delegate void AutoDefineElementHandler(object sender, AutoDefineElementEventArgs e);
	public delegate void AutoDefineDataItemHandler(object sender, AutoDefineDataItemEventArgs e);
	public delegate void AutoDefineNewLineHandler(object sender, AutoDefineNewLineEventArgs e);
	public delegate void AutoDefineNewPageHandler(object sender, AutoDefineNewPageEventArgs e);
	public delegate void DesignerPrintJobHandler(object sender, DesignerPrintJobEventArgs e);
	public delegate void EvaluateFunctionHandler(object sender, EvaluateFunctionEventArgs e);
	public delegate void CheckFunctionSyntaxHandler(object sender, CheckFunctionSyntaxEventArgs e);
	/// <summary>
	/// Notification callbacks the engine calls: the message number, its data and the user value
	/// set with the callback. LlCallbackHandler serves the job, LlStgsysCallbackHandler the preview
	/// control's storage window.
	/// </summary>
	[System.Runtime.InteropServices.UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.StdCall)]
	public delegate int LlCallbackHandler(short nMsg, IntPtr lParam, int lUserParam);
	/// <summary>
	/// StdCall must match the calling convention the native caller uses. If an instance is handed
	/// to native code as a function pointer, it must stay referenced for as long as native code may
	/// call it, or the garbage collector may reclaim it.
	/// </summary>
	[System.Runtime.InteropServices.UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.StdCall)]
	public delegate int LlStgsysCallbackHandler(short nMsg, IntPtr lParam, int lUserParam);
	/// <summary>
	/// Follows the same void sender-plus-arguments pattern, so any state the handler decides has to
	/// go back through GetActionStateEventArgs.
	/// </summary>
	public delegate void GetActionStateHandler(object sender, GetActionStateEventArgs e);
}
