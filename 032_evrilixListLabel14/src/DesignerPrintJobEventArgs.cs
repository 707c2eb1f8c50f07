/*
 * Wraps a designer print-job callback record and exposes its fields as read-only properties.
 * ReturnValue is the only writable member, so a handler sets it to pass a result back to whoever
 * raised the event.
 */
using System;

namespace evrilix.ListLabel14
{
	public class DesignerPrintJobEventArgs : System.EventArgs
    {
		
		private LlDesignerPrintJobInfo _CallbackData;
		
		/// <summary>
		/// Defaults to 0 until a handler assigns it, and it is not taken from the callback record.
		/// </summary>
		private int returnValue;
		
		public DesignerPrintJobEventArgs(LlDesignerPrintJobInfo callbackData)
		{
			_CallbackData = callbackData;
		}

		public int UserParameter
		{
			get
			{
				return _CallbackData.UserParameter;
			}
		}
		
		public IntPtr ControlHandle
		{
			get
			{
				return _CallbackData.ControlHandle;
			}
		}
		
		public IntPtr EventHandle
		{
			get
			{
				return _CallbackData.EventHandle;
			}
		}

		public string ProjectFileName
		{
			get
			{
				return _CallbackData.ProjectFileName;
			}
		}

		public string OriginalProjectFileName
		{
			get
			{
				return _CallbackData.OriginalProjectFileName;
			}
		}
		
		public int PageCount
		{
			get
			{
				return _CallbackData.PageCount;
			}
		}

		public LlDesignerPrintJob Function
		{
			get
			{
				return (LlDesignerPrintJob)_CallbackData.Function;
			}
		}

		public int ReturnValue
		{
			get
			{
				return returnValue;
			}
			set
			{
				returnValue = value;
			}
		}

	}
}
