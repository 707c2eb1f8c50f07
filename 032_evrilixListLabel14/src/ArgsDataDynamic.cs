using System;
		using System.Runtime.InteropServices;
		using System.Security;
		using System.Drawing;
		using System.Drawing.Drawing2D;
		using System.Drawing.Text;
		using System.Drawing.Imaging;
		using System.Windows.Forms;

		namespace evrilix.ListLabel14
{
#region "DefineElements"
    /// <summary>
    /// Event args for the DefineElements delegate
    /// </summary>
    public class DefineElementsEventArgs : System.EventArgs
    {
        /// <summary>
        /// Holds the arguments for one DefineElements call. UserData and IsDesignMode are
        /// read-only, while the other three can be changed by the handler.
        /// </summary>
        private object _UserData;
        private bool _IsDesignMode;
        private int _ProgressPercent;
        private bool _IsLastRecord;
        private bool _ResetProjectState;

		/// <summary>
		/// Constructor for internal use only
		/// </summary>
		public DefineElementsEventArgs(object userData, bool isDesignMode, int progressPercent, bool isLastRecord, bool resetProjectState)
        {
            _UserData = userData;
            _IsDesignMode = isDesignMode;
            _ProgressPercent = progressPercent;
            _IsLastRecord = isLastRecord;
            _ResetProjectState = resetProjectState;
        }

        /// <summary>
        /// The user data object
        /// </summary>
        public object UserData
        {
            get { return _UserData; }
        }

        /// <summary>
        /// Is true while in designer mode
        /// </summary>
        public bool IsDesignMode
        {
            get { return _IsDesignMode; }
        }

        /// <summary>
        /// Progress percentage value
        /// </summary>
        public int ProgressPercent
        {
            // This has a setter, so a handler may overwrite the progress value passed in.
            get { return _ProgressPercent; }
            set { _ProgressPercent = value; }
        }

        
        /// <summary>
        /// This has a setter, so a handler can change the last-record flag it was given.
        /// </summary>
        public bool IsLastRecord
        {
            get { return _IsLastRecord; }
            set { _IsLastRecord = value; }
        }

        /// <summary>
        /// Has the state of the list project been reset
        /// </summary>
        public bool ResetProjectState
        {
            get { return _ResetProjectState; }
            set { _ResetProjectState = value; }
        }
    }
#endregion

#region Callbacks

#region DrawUserObject
    /// <summary>
    /// Event args for the DrawUserObject delegate
    /// </summary>
    public class DrawUserObjectEventArgs : System.EventArgs, System.IDisposable
    {
        /// <summary>
        /// Wraps a draw callback struct together with a Graphics built over its paint DC. Callers
        /// must dispose this object once drawing is finished.
        /// </summary>
        private LlDrawUserObj _CallbackData;
        private Graphics _Graphics;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public DrawUserObjectEventArgs(LlDrawUserObj callbackData)
        {
            _CallbackData = callbackData;
            // The Graphics is created once in the constructor, so every read of Graphics returns
            // the same object for this callback's DC.
            _Graphics = GDIPlusHelper.GetGraphicsFromhDC((IntPtr)callbackData.hPaintDC);
        }

        /// <summary>
        /// Deletes all remaining unmanaged resources
        /// </summary>
        public void Dispose()
        {
            // Only the Graphics wrapper is disposed here; the struct and its hPaintDC are left
            // untouched.
            _Graphics.Dispose();
        }

        /// <summary>
        /// Name of the user object
        /// </summary>
        public string Name
        {
            get { return _CallbackData.pszName; }
        }

        /// <summary>
        /// Parameters
        /// </summary>
        public string Parameters
        {
            get { return _CallbackData.pszParameters; }
        }

        /// <summary>
        /// Contents
        /// </summary>
        public string Contents
        {
            get { return _CallbackData.pszContents; }
        }

        /// <summary>
        /// Cliping layer
        /// </summary>
        public Graphics Graphics
        {
            get { return _Graphics; }
        }

        /// <summary>
        /// Cliping rectangle
        /// </summary>
        public Rectangle ClipRectangle
        {
            
			// rcPaint is converted to a Rectangle on every read, and this class offers no setter.
			get { return (Rectangle)_CallbackData.rcPaint; }
        }

        /// <summary>
        /// Callback struct
        /// </summary>
        public LlDrawUserObj CallbackData
        {
            get { return _CallbackData; }
        }
     }
#endregion

#region EditUserObject
    /// <summary>
    /// Event args for the EditUserObject delegate
    /// </summary>
    public class EditUserObjectEventArgs : System.EventArgs
    {
        /// <summary>
        /// Holds a copy of the struct passed in, so setting Parameters changes this copy only.
        /// </summary>
        private LlEditUserObj _CallbackData;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public EditUserObjectEventArgs(LlEditUserObj callbackData)
        {
            _CallbackData = callbackData;
        }

        /// <summary>
        /// Name of the user object
        /// </summary>
        public string Name
        {
            get { return _CallbackData.pszName; }
        }

        /// <summary>
        /// Parameters
        /// </summary>
        public string Parameters
        {
            get { return _CallbackData.pszParameters; }
            // Writes into the stored copy. The CallbackData getter returns that modified copy.
            set { _CallbackData.pszParameters = value; }
        }

        /// <summary>
        /// Designer window
        /// </summary>
        public IWin32Window DesignerWindow
        {
            // Each read creates a new DesignerWindow wrapper around the same hWnd.
            get { return new DesignerWindow((IntPtr)_CallbackData.hWnd); }
        }

        /// <summary>
        /// Callback struct
        /// </summary>
        public LlEditUserObj CallbackData
        {
            get { return _CallbackData; }
        }

    }
#endregion

#region ShowHelp
    /// <summary>
    /// Event args for the ShowHelp delegate
    /// </summary>
    public class ShowHelpEventArgs : System.EventArgs
    {
        /// <summary>
        /// IsProcessed starts as false, so the default action runs unless a handler sets it to
        /// true.
        /// </summary>
        private LlHelpType _HelpType;
        private int _ContextId;
        private bool _IsProcessed;
        private IWin32Window _DesignerWindow;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ShowHelpEventArgs(LlHelpType helpType, int contextId, IWin32Window designerWindow)
        {
            _HelpType = helpType;
            _ContextId = contextId;
            _DesignerWindow = designerWindow;
        }

        /// <summary>
        /// Help context type
        /// </summary>
        public LlHelpType HelpType
        {
            get { return _HelpType; }
        }

        /// <summary>
        /// Help context id
        /// </summary>
        public int ContextId
        {
            get { return _ContextId; }
        }

        /// <summary>
        /// Is this help topic processed?
        /// </summary>
        /// <remarks>
        /// To prevent processing the default action (ShowHelp) the IsProcessed property should be set to true
        /// </remarks>
        public bool IsProcessed
        {
            get { return _IsProcessed; }
            set { _IsProcessed = value; }
        }

        /// <summary>
        /// Designer window
        /// </summary>
        public IWin32Window DesignerWindow
        {
            get { return _DesignerWindow; }
        }
    }
#endregion

#region EnableMenu
    /// <summary>
    /// Event args for the EnableMenu delegate
    /// </summary>
    public class EnableMenuEventArgs : System.EventArgs
    {
        private IntPtr _Handle;
        private IWin32Window _DesignerWindow;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public EnableMenuEventArgs(IntPtr handle, IWin32Window designerWindow)
        {
            _Handle = handle;
            _DesignerWindow = designerWindow;
        }

        /// <summary>
        /// Menu handle
        /// </summary>
        public IntPtr Handle
        {
            get { return _Handle; }
        }

        /// <summary>
        /// Designer window
        /// </summary>
        public IWin32Window DesignerWindow
        {
            get { return _DesignerWindow; }
        }
    }
#endregion

#region ModifyMenu
    /// <summary>
    /// Event args for the ModifyMenu delegate
    /// </summary>
    public class ModifyMenuEventArgs : System.EventArgs
    {
        private IntPtr _Handle;
        private IWin32Window _DesignerWindow;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ModifyMenuEventArgs(IntPtr handle, IWin32Window designerWindow)
        {
            _Handle = handle;
            _DesignerWindow = designerWindow;
        }

        /// <summary>
        /// Menu handle
        /// </summary>
        public IntPtr Handle
        {
            get { return _Handle; }
        }

        /// <summary>
        /// Designer window
        /// </summary>
        public IWin32Window DesignerWindow
        {
            get { return _DesignerWindow; }
        }
    }
#endregion
	
#region SelectMenu
    /// <summary>
    /// Event args for the SelectMenu delegate
    /// </summary>
    public class SelectMenuEventArgs : System.EventArgs
    {
        /// <summary>
        /// IsProcessed starts as false until a handler sets it.
        /// </summary>
        private int _menuID;
        private bool _IsProcessed;
        private IWin32Window _DesignerWindow;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public SelectMenuEventArgs(int menuID, IWin32Window designerWindow)
        {
            _menuID = menuID;
            _DesignerWindow = designerWindow;
        }

        /// <summary>
        /// ID of the selected menu entry
        /// </summary>
        public int MenuID
        {
            get { return _menuID; }
        }

        /// <summary>
        /// Flag to indicate if this menu entry has been processed.
        /// </summary>
        public bool IsProcessed
        {
            get { return _IsProcessed; }
            set { _IsProcessed = value; }
        }

        /// <summary>
        /// Designer window
        /// </summary>
        public IWin32Window DesignerWindow
        {
            get { return _DesignerWindow; }
        }
    }
#endregion
#region ViewerButtonState
    /// <summary>
    /// Event args for the ViewerButtonState delegate
    /// </summary>
    public class ViewerButtonStateEventArgs : System.EventArgs
    {
        private int _Id;
        private LlViewerButtonState _State;
        private IWin32Window _ViewerWindow;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ViewerButtonStateEventArgs(int id, LlViewerButtonState state, IWin32Window viewerWindow)
        {
            _Id = id;
            _State = state;
            _ViewerWindow = viewerWindow;
        }

        /// <summary>
        /// Button id
        /// </summary>
        public int Id
        {
            get { return _Id; }
        }

        /// <summary>
        /// Button state
        /// </summary>
        public LlViewerButtonState State
        {
            get { return _State; }
            // The handler assigns this value to report a new state for the button with this Id.
            set { _State = value; }
        }

        /// <summary>
        /// Viewer window
        /// </summary>
        public IWin32Window ViewerWindow
        {
            get { return _ViewerWindow; }
        }
    }
#endregion
#region ViewerButtonClicked
    /// <summary>
    /// Event args for the ViewerButtonClicked delegate
    /// </summary>
    public class ViewerButtonClickedEventArgs : System.EventArgs
    {
        private int _Id;
        /// <summary>
        /// IsProcessed starts as false. The remarks above state that the print button, id 1003,
        /// works only when this is set to true.
        /// </summary>
        private bool _IsProcessed;
        private IWin32Window _ViewerWindow;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ViewerButtonClickedEventArgs(int id, IWin32Window viewerWindow)
        {
            _Id = id;
            _ViewerWindow = viewerWindow;
        }

        /// <summary>
        /// Button id
        /// </summary>
        public int Id
        {
            get { return _Id; }
        }

        /// <summary>
        /// Is this event processed?
        /// </summary>
        /// <remarks>
        /// Buttons with id LlButtonPrint (1003) must be processed to function.
        /// If no other standard buttons are intended to be used they have been be processed in this event too.
        /// </remarks>
        public bool IsProcessed
        {
            get { return _IsProcessed; }
            set { _IsProcessed = value; }
        }

        /// <summary>
        /// Viewer window
        /// </summary>
        public IWin32Window ViewerWindow
        {
            get { return _ViewerWindow; }
        }

	}
#endregion
#region VariableHelpText
    /// <summary>
    /// Event args for the VariableHelpText delegate
    /// </summary>
    public class VariableHelpTextEventArgs : System.EventArgs
    {
        private string _Name;
        private string _HelpText;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public VariableHelpTextEventArgs(string name)
        {
            _Name = name;
            // Starts as an empty string instead of null, so reading HelpText without a handler
            // gives "".
            _HelpText = "";
        }

        /// <summary>
        /// Name of the variable.
        /// </summary>
        public string Name
        {
            get { return _Name; }
        }

        /// <summary>
        /// Set the help text to display.
        /// </summary>
        public string HelpText
        {
            get { return _HelpText; }
            set { _HelpText = value; }
        }

    }
#endregion
#region ExpressionError
    /// <summary>
    /// Event args for the ExpressionError delegate
    /// </summary>
    public class ExpressionErrorEventArgs : System.EventArgs
    {
        private string _ErrorText;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ExpressionErrorEventArgs(string errorText)
        {
            _ErrorText = errorText;
        }

        /// <summary>
        /// The error text
        /// </summary>
        public string ErrorText
        {
			get { return _ErrorText; }
		}
    }
#endregion

#region Evaluate

	/// <summary>
	/// Event args for the Evaluate delegate
	/// </summary>
	public class EvaluateEventArgs : System.EventArgs
    {
        /// <summary>
        /// The struct is stored by value. NewValue, HasError and ErrorText all write to this copy,
        /// which CallbackData then returns.
        /// </summary>
        private LlExtFct _CallbackData;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public EvaluateEventArgs(LlExtFct callbackData)
        {
            _CallbackData = callbackData;
        }

        /// <summary>
        /// Direct access to the callback struct
        /// </summary>
        public LlExtFct CallbackData
        {
            get { return _CallbackData; }
        }

		/// <summary>
		/// Variable contents with all parameters
		/// </summary>
		public string Contents
        {
            get { return _CallbackData.pszContents; }
        }

        /// <summary>
        /// Is evaluation requested?
        /// </summary>
        public bool Evaluate
        {
            get { return _CallbackData.bEvaluate; }
        }

        /// <summary>
        /// Set the new contents of the variable as return value
        /// </summary>
        public string NewValue
        {
            get { return _CallbackData.szNewValue; }
            set { _CallbackData.szNewValue = value; }

		}

        /// <summary>
        /// Set to true if an error occurs while evaluating
        /// </summary>
        public bool HasError
        {
			get { return _CallbackData.bError; }
            set { _CallbackData.bError = value; }
        }

        /// <summary>
        /// Set an error message
        /// </summary>
        public string ErrorText
        {
            get { return _CallbackData.szError; }
            set { _CallbackData.szError = value; }

		}

	}

#endregion

#region ChangeDCProperties

#region ChangeDCPropertiesCreate

    /// <summary>
    /// Event args for the ChangeDCPropertiesCreate delegate
    /// </summary>
    public class ChangeDCPropertiesCreateEventArgs : System.EventArgs
    {
        /// <summary>
        /// Holds a copy of the printer struct. Setting Handle updates the hDC of this copy only.
        /// </summary>
        private LlPrinter _CallbackData;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ChangeDCPropertiesCreateEventArgs(LlPrinter callbackData)
        {
            _CallbackData = callbackData;
        }

		/// <summary>
		/// Direct access to the callback struct (use with care)
		/// </summary>
		public LlPrinter CallbackData
        {
            get { return _CallbackData; }
        }

		/// <summary>
		/// The printer device context handle
		/// </summary>
		public IntPtr Handle
        {
			get { return (IntPtr)_CallbackData.hDC; }
            // The conversion to int keeps only 32 bits of the handle. A handle value outside the
            // int range throws OverflowException in a checked context and is truncated otherwise.
            set { _CallbackData.hDC = (int)value; }

        }

	}
#endregion

#region ChangeDCPropertiesPage

    /// <summary>
    /// Event args for the ChangeDCPropertiesPage delegate
    /// </summary>
    public class ChangeDCPropertiesPageEventArgs : System.EventArgs
    {
        private LlPrinter _CallbackData;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ChangeDCPropertiesPageEventArgs(LlPrinter callbackData)
        {
            _CallbackData = callbackData;
        }

		/// <summary>
		/// Direct access to the callback struct (use with care)
		/// </summary>
		public LlPrinter CallbackData
        {
            get { return _CallbackData; }
        }

		/// <summary>
		/// The printer device context handle
		/// </summary>
		public IntPtr Handle
        {
			get { return (IntPtr)_CallbackData.hDC; }
            // The handle is converted to int in the same way as in the Create args above.
            set { _CallbackData.hDC = (int)value; }
        }
    }
#endregion

#region ChangeDCPropertiesDoc

    /// <summary>
    /// Event args for the ChangeDCPropertiesDoc delegate
    /// </summary>
    public class ChangeDCPropertiesDocEventArgs : System.EventArgs
    {
        private LlPrinter _CallbackData;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public ChangeDCPropertiesDocEventArgs(LlPrinter callbackData)
        {
            _CallbackData = callbackData;
        }

		/// <summary>
		/// Direct access to the callback struct (use with care)
		/// </summary>
		public LlPrinter CallbackData
        {
            get { return _CallbackData; }
        }

		/// <summary>
		/// The printer device context handle
		/// </summary>
		public IntPtr Handle
        {
			get { return (IntPtr)_CallbackData.hDC; }
            // The handle is converted to int in the same way as in the Create args above.
            set { _CallbackData.hDC = (int)value; }
        }

	}
#endregion
#endregion
#region InfoMeter
	/// <summary>
	/// Event args for the InfoMeter delegate
	/// </summary>
	public class InfoMeterEventArgs : System.EventArgs
    {
        #region Constructor
        private LlMeterInfo _CallbackData;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public InfoMeterEventArgs(LlMeterInfo callbackData)
        {
            _CallbackData = callbackData;
        }

        #endregion

		/// <summary>
		/// Direct access to the callback struct (use with care)
		/// </summary>
		public LlMeterInfo CallbackData
        {
            get { return _CallbackData; }
        }

		/// <summary>
		/// designer window
		/// </summary>
		public IWin32Window DesignerWindow
        {
            // Each read creates a new wrapper around the stored hWnd.
            get { return new DesignerWindow((IntPtr)_CallbackData.hWnd); }
        }

		/// <summary>
		/// Current job type
		/// </summary>
		public LlMeterJob JobType
        {
            get { return (LlMeterJob)_CallbackData.nJob; }
        }

        /// <summary>
        /// Current object index
        /// </summary>
        public int CurrentObject
        {
            get { return _CallbackData.nCurrent; }
        }

        /// <summary>
        /// Total object count
        /// </summary>
        public int ObjectCount
        {
            get { return _CallbackData.nTotal; }
        }

		/// <summary>
		/// Completion of this job in percent.
		/// </summary>
		public int ProgressPercent
        {
            // Returns 0 when the total is zero, which avoids a division by zero. The
            // multiplication is done in long so that 100 * nCurrent cannot overflow int. For
            // example, 3 of 8 gives 300 / 8 = 37, rounded down.
            get { return ObjectCount == 0 ? 0 : (int)(100L * CurrentObject / ObjectCount); }
        }

	}
#endregion
#region DrawTableLine
    /// <summary>
    /// Event args for the DrawTableLine delegate
    /// </summary>
    public class DrawTableLineEventArgs : System.EventArgs, System.IDisposable
    {
        /// <summary>
        /// Holds the struct for one table line and a Graphics on its DC; dispose it after drawing.
        /// </summary>
        private LlTableLine _CallbackData;
        private Graphics _Graphics;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public DrawTableLineEventArgs(LlTableLine callbackData)
        {
            _CallbackData = callbackData;
            _Graphics = GDIPlusHelper.GetGraphicsFromhDC((IntPtr)callbackData.hPaintDC);
        }

        /// <summary>
        /// Deletes all remaining unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            _Graphics.Dispose();
        }

        /// <summary>
        /// Drawing layer
        /// </summary>
        public Graphics Graphics
        {
            get { return _Graphics; }
        }

        /// <summary>
        /// Deprecated: see <see cref="Graphics"/> property
        /// </summary>
        public Rectangle ClipRectangle
        {
            get
            {
                // The paint rectangle is returned as a new value, so changing it does not affect
                // the callback data.
                Rectangle rect = (Rectangle)_CallbackData.rcPaint;
                return rect;
            }
        }

		/// <summary>
		/// The line type. Do not delete this line while drawing.
		/// </summary>
		public LlTableLineType LineType
        {
            get { return (LlTableLineType)_CallbackData.nType; }
        }

        /// <summary>
        /// Index on the current page. Index is 0 based.
        /// </summary>
        public int PageLineIndex
        {
            get { return _CallbackData.nPageLine; }
        }

		/// <summary>
		/// Index of the line in the table.
		/// </summary>
		public int LineIndex
        {
            get { return _CallbackData.nLine; }
        }

		/// <summary>
		/// Returns true if the table is zebrated and the line is the second line of the zebra pattern.
		/// </summary>
		public bool IsZebra
        {
            get { return _CallbackData.bZebra; }
        }

		/// <summary>
		/// Direct access to the callback struct
		/// </summary>
		public LlTableLine CallbackData
        {
            get { return _CallbackData; }
        }

		/// <summary>
		/// Index in the line definition collection
		/// </summary>
		public int LineDefinitionIndex
        {
            get { return _CallbackData.nLineDef; }
        }

	}
#endregion
#region DrawTableField
    /// <summary>
    /// Event args for the DrawTableField delegate
    /// </summary>
    public class DrawTableFieldEventArgs : System.EventArgs, System.IDisposable
    {
        /// <summary>
        /// Holds the struct for one table field and a Graphics on its DC; dispose it after drawing.
        /// </summary>
        private LlTableField _CallbackData;
        private Graphics _Graphics;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public DrawTableFieldEventArgs(LlTableField callbackData)
        {
            _CallbackData = callbackData;
            _Graphics = GDIPlusHelper.GetGraphicsFromhDC((IntPtr)callbackData.hPaintDC);
        }

        /// <summary>
        /// Deletes all remaining unmanaged resources
        /// </summary>
        public void Dispose()
        {
            _Graphics.Dispose();
        }

        /// <summary>
        /// Drawing layer
        /// </summary>
        public Graphics Graphics
        {
            get { return _Graphics; }
        }

        /// <summary>
        /// Deprecated: see <see cref="Graphics"/> property
        /// </summary>
        public Rectangle ClipRectangle
        {
            get { return (Rectangle)_CallbackData.rcPaint; }
        }

		/// <summary>
		/// The line type. Do not delete this line while drawing.
		/// </summary>
		public LlTableLineType LineType
        {
            get { return (LlTableLineType)_CallbackData.nType; }
        }

        /// <summary>
        /// Index of the field in the current line
        /// </summary>
        public int FieldIndex
        {
            get { return _CallbackData.nIndex; }
        }

        /// <summary>
        /// Index in the line definition collection
        /// </summary>
        public int LineDefinition
        {
            get { return _CallbackData.nLineDef; }
        }

        /// <summary>
        /// Spacing of the field. This is mainly useful to determine if additional borders have been defined
        /// </summary>
        public Rectangle Spacing
        {
            // rcSpacing is converted to a Rectangle just as rcPaint is.
            get { return (Rectangle)_CallbackData.rcSpacing; }
        }

  	    /// <summary>
	    /// Direct access to the callback struct
	    /// </summary>
        public LlTableField CallbackData
        {
            get { return _CallbackData; }
        }


    }
#endregion
#region DrawProject
    /// <summary>
    /// Event args for the DrawProject delegate
    /// </summary>
    public class DrawProjectEventArgs : System.EventArgs, System.IDisposable
    {
        /// <summary>
        /// Holds the project struct and a Graphics on its DC; dispose it after drawing.
        /// </summary>
        private LlProjectStruct _CallbackData;
        private Graphics _Graphics;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public DrawProjectEventArgs(LlProjectStruct callbackData)
        {
            _CallbackData = callbackData;
            _Graphics = GDIPlusHelper.GetGraphicsFromhDC((IntPtr)callbackData.hPaintDC);
        }

        /// <summary>
        /// Deletes all remaining unmanaged resources
        /// </summary>
        public void Dispose()
        {
            _Graphics.Dispose();
        }

        /// <summary>
        /// Drawing layer
        /// </summary>
        public Graphics Graphics
        {
            get { return _Graphics; }
        }

        /// <summary>
        /// Deprecated: see <see cref="Graphics"/> property
        /// </summary>
        public Rectangle ClipRectangle
        {
            get { return (Rectangle)_CallbackData.rcPaint; }
        }

		/// <summary>
		/// True if List paints this object at background, false for foreground.
		/// </summary>
		public bool IsBeforePaint
        {
            get { return _CallbackData.bPreDraw; }
        }

        /// <summary>
        /// True if in designer.
        /// </summary>
        public bool IsDesignerPreview
        {
            get { return _CallbackData.bDesignerPreview; }
        }

        /// <summary>
        /// Direct access to the callback struct (use with care).
        /// </summary>
        public LlProjectStruct CallbackData
        {
            get { return _CallbackData; }
        }

	}
#endregion
#region DrawPage
    /// <summary>
    /// Event args for the DrawPage delegate
    /// </summary>
    public class DrawPageEventArgs : System.EventArgs, System.IDisposable
    {
        /// <summary>
        /// Holds the page struct and a Graphics on its DC; dispose it after drawing.
        /// </summary>
        private LlPage _CallbackData;
        private Graphics _Graphics;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public DrawPageEventArgs(LlPage callbackData)
        {
            _CallbackData = callbackData;
            _Graphics = GDIPlusHelper.GetGraphicsFromhDC((IntPtr)callbackData.hPaintDC);
        }

        /// <summary>
        /// Deletes all remaining unmanaged resources
        /// </summary>
        public void Dispose()
        {
            _Graphics.Dispose();
        }

        /// <summary>
        /// Drawing layer
        /// </summary>
        public Graphics Graphics
        {
            get { return _Graphics; }
        }

        /// <summary>
        /// True if List paints this object at background, false for foreground.
        /// </summary>
        public bool IsBeforePaint
        {
            get { return _CallbackData.bPreDraw; }
        }

        /// <summary>
        /// True if in designer.
        /// </summary>
        public bool IsDesignerPreview
        {
            get { return _CallbackData.bDesignerPreview; }
        }

        /// <summary>
        /// Direct access to the callback struct (use with care).
        /// </summary>
        public LlPage CallbackData
        {
            get { return _CallbackData; }
        }
    }
#endregion
#region DrawObject
    /// <summary>
    /// Event args for the DrawObject delegate
    /// </summary>
    public class DrawObjectEventArgs : System.EventArgs, System.IDisposable
    {
        private LlObject _CallbackData;
        /// <summary>
        /// Starts as false and is kept apart from the callback struct, so setting it leaves
        /// CallbackData unchanged.
        /// </summary>
        private bool _HideObject;
        private Graphics _Graphics;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public DrawObjectEventArgs(LlObject callbackData)
        {
            _CallbackData = callbackData;
            _Graphics = GDIPlusHelper.GetGraphicsFromhDC((IntPtr)callbackData.hPaintDC);
        }

        /// <summary>
        /// Deletes all remaining unmanaged resources
        /// </summary>
        public void Dispose()
        {
            _Graphics.Dispose();
        }

        /// <summary>
        /// Drawing layer
        /// </summary>
        public Graphics Graphics
        {
            get { return _Graphics; }
        }

        /// <summary>
        /// Clipping rectangle
        /// </summary>
        public Rectangle ClipRectangle
        {
            get { return (Rectangle)_CallbackData.rcPaint; }
            // Unlike the other draw args, this class lets ClipRectangle be set; the value is
            // written back into the stored struct copy.
            set { _CallbackData.rcPaint = (RECT)value; }
        }

        /// <summary>
        /// Type of the list label object
        /// </summary>
        public LlObjectType ObjectType
        {
            get { return (LlObjectType)_CallbackData.nType; }
        }

        /// <summary>
        /// Name n the list label designer
        /// </summary>
        public string Name
        {
            get { return _CallbackData.pszName; }
        }

        /// <summary>
        /// True if List paints this object at background, false for foreground.
        /// </summary>
        public bool IsBeforePaint
        {
            get { return _CallbackData.bPreDraw; }
        }

        /// <summary>
        /// Hide the object.
        /// </summary>
        public bool HideObject
        {
            get { return _HideObject; }
            set { _HideObject = value; }
        }

        /// <summary>
        /// Direct access to the callback struct.
        /// </summary>
        public LlObject CallbackData
        {
            get { return _CallbackData; }
        }

    }
#endregion
#region HostPrinter
    /// <summary>
    /// Event args for the HostPrinter delegate
    /// </summary>
    public class HostPrinterEventArgs : System.EventArgs
    {
        private LlPrinter _CallbackData;
        /// <summary>
        /// Kept outside the struct, so ResultValue does not appear in CallbackData. It starts at 0.
        /// </summary>
        private int m_ResultValue;
        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public HostPrinterEventArgs(LlPrinter callbackData)
        {
            _CallbackData = callbackData;
        }


        /// <summary>
        /// True if this is the first page.
        /// </summary>
        public bool IsFirstPage
        {
            get { return _CallbackData.bFirst; }
        }

        /// <summary>
        /// True if this is a physical page.
        /// </summary>
        public bool IsPhysicalPage
        {
            get { return _CallbackData.bPhysPage; }
        }

        /// <summary>
        /// Command id (See HPRN_ xxx constants)
        /// </summary>
        public int CommandId
        {
            get { return _CallbackData.nCmd; }
        }

        /// <summary>
        /// Window Handle to be used with API functions such as StartDoc, EndDoc, etc.
        /// </summary>
        public IntPtr Handle
        {
            get { return (IntPtr)_CallbackData.hWnd; }
        }

        /// <summary>
        /// Device context handle of the output device (Windows typically).
        /// </summary>
        public IntPtr DC
        {
            get { return (IntPtr)_CallbackData.hDC; }
            // The output DC is stored as an int in the same way as in the ChangeDCProperties args.
            set { _CallbackData.hDC = (int)value; }
        }

        /// <summary>
        /// Page orientation (landscape/portrait).
        /// </summary>
        public short Orientation
        {
            get { return _CallbackData.nOrientation; }
            set { _CallbackData.nOrientation = value; }

        }

        /// <summary>
        /// Paper format (See DMPAPER_ xxx constants).
        /// </summary>
        public int PaperFormat
        {
            get { return _CallbackData.nPaperFormat; }
            set { _CallbackData.nPaperFormat = value; }

        }

        /// <summary>
        /// Page width in device units.
        /// </summary>
        public int PaperSizeX
        {
            get { return _CallbackData.xPaperSize; }
            set { _CallbackData.xPaperSize = value; }

        }

        /// <summary>
        /// Page height in device units.
        /// </summary>
        public int PaperSizeY
        {
            get { return _CallbackData.yPaperSize; }
            set { _CallbackData.yPaperSize = value; }

        }

        /// <summary>
        /// A unique number your application may set to identify that an object you create belongs to this print job.
        /// </summary>
        public int UniqueNumber
        {
            get { return _CallbackData.nUniqueNumber; }
        }

        /// <summary>
        /// UniqueNumber (only valid, when command is HPRN_METAFILE_COMPARE or HPRN_SET_UNIQUE_NUMBER)
        /// </summary>
        public int UniqueNumberCompare
        {
            get { return _CallbackData.nUniqueNumberCompare; }
        }

        /// <summary>
        /// Optional: Return value
        /// </summary>
        public int ResultValue
        {
            get { return m_ResultValue; }
            set { m_ResultValue = value; }

        }

        /// <summary>
        /// Direct access to the callback struct (use with care).
        /// </summary>
        public LlPrinter CallbackData
        {
            get { return _CallbackData; }
        }

    }
#endregion
#region AutoDefineElement
    /// <summary>
    /// Event args for the AutoDefineElement delegate
    /// </summary>
    public class AutoDefineElementEventArgs : System.EventArgs
    {
        private bool _IsDesignMode;
        private string _Name;
        private object _Value;
        private bool _Suppress;
        private int _ProgressPercent;
        /// <summary>
        /// Starts as Unknown. The older constructor below does not assign this field, so it keeps
        /// this value.
        /// </summary>
        private LlFieldType _FieldType = LlFieldType.Unknown;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public AutoDefineElementEventArgs(bool isDesignMode, string name, object value, int progressPercent, LlFieldType fieldType)
        {
            _IsDesignMode = isDesignMode;
            _Name = name;
            _Value = value;
            _ProgressPercent = progressPercent;
            _FieldType = fieldType;
        }

        /// <summary>
        /// Constructor for AutoDefineElement events to use during designer
        /// Backward comaptibility only
        /// </summary>
        public AutoDefineElementEventArgs(bool isDesignMode, string name, object value, int progressPercent)
        {
            // This overload leaves FieldType at its Unknown default.
            _IsDesignMode = isDesignMode;
            _Name = name;
            _Value = value;
            _ProgressPercent = progressPercent;
        }

        /// <summary>
        /// True if the columns are being defined by the designer
        /// </summary>
        public bool IsDesignMode
        {
            get { return _IsDesignMode; }
        }

        /// <summary>
        /// Variable name
        /// </summary>
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        /// <summary>
        /// Value
        /// </summary>
        public object Value
        {
            get { return _Value; }
            set { _Value = value; }
        }

        /// <summary>
        /// Suppress the variable
        /// </summary>
        public bool Suppress
        {
            get { return _Suppress; }
            set { _Suppress = value; }
        }

        /// <summary>
        /// Reserved
        /// </summary>
        public int ProgressPercent
        {
            get { return _ProgressPercent; }
            set { _ProgressPercent = value; }
        }

        /// <summary>
        /// Assign type to variable (overwriting any previously set from table)
        /// </summary>
        public LlFieldType FieldType
        {
            get { return _FieldType; }
            set { _FieldType = value; }
        }
    }
#endregion
#region AutoDefineNewLine
    /// <summary>
    /// Event args for the AutoDefineNewLine delegate
    /// </summary>
    public class AutoDefineNewLineEventArgs : System.EventArgs
    {
        private bool _IsDesignMode;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public AutoDefineNewLineEventArgs(bool isDesignMode)
        {
            _IsDesignMode = isDesignMode;
        }

        /// <summary>
        /// True if the columns are being defined by the designer
        /// </summary>
        public bool IsDesignMode
        {
            get { return _IsDesignMode; }
        }
    }
#endregion
#region AutoDefineNewPage
    /// <summary>
    /// Event args for the AutoDefineNewPage delegate
    /// </summary>
    public class AutoDefineNewPageEventArgs : System.EventArgs
    {
        private bool _IsDesignMode;
        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public AutoDefineNewPageEventArgs(bool isDesignMode)
        {
            _IsDesignMode = isDesignMode;
        }

        /// <summary>
        /// True if the columns are being defined by the designer
        /// </summary>
        public bool IsDesignMode
        {
            get { return _IsDesignMode; }
        }
    }
#endregion

#region PrintJobInfo
    /// <summary>
    /// Event args for the PrintJobInfo delegate
    /// </summary>
    public class PrintJobInfoEventArgs : System.EventArgs
    {
        private LlPrintJobInfo _CallbackData;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public PrintJobInfoEventArgs(LlPrintJobInfo callbackData)
        {
            _CallbackData = callbackData;
        }

		/// <summary>
		/// List job id for job-to-job communication. Returned by LlPrintGetCurrentJob().
		/// </summary>
		public int LlJobID
        {
            get { return _CallbackData.hJob; }
        }

		/// <summary>
		/// Windows job id. The ids of the print spooler. nJobID can be 0 while spooling, so use LlJobID to track a list job.
		/// </summary>
		public int JobID
        {
            get { return _CallbackData.nJobID; }
        }

        /// <summary>
        /// Current job status (LLJOB_STATUS_ xxx). 
        /// </summary>
        public int JobStatus
        {
            get { return _CallbackData.nJobStatus; }
        }

		/// <summary>
		/// Output device name
		/// </summary>
		public string DeviceName
        {
            get { return _CallbackData.sDeviceName; }
        }

    }
#endregion
#endregion

#region AutoDefineDataItem

    /// <summary>
    /// Event args for the AutoDefineDataItem delegate
    /// </summary>
    public class AutoDefineDataItemEventArgs : System.EventArgs
    {
        private string m_sTableName;
        private bool m_bSuppress;
        private string m_sName;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public AutoDefineDataItemEventArgs(string TableName, string Name)
        {
            m_sTableName = TableName;
            m_sName = Name;
        }

		/// <summary>
		/// Set to true to surpress the field
		/// </summary>
		public bool Suppress
        {
            get { return m_bSuppress; }
			set {m_bSuppress = value;}
        }

		/// <summary>
		/// Gets the name of the field
		/// </summary>
		public string Name
        {
            get { return m_sName; }
        }

		/// <summary>
		/// gets the name of the table
		/// </summary>
		public string TableName
        {
            get { return m_sTableName; }
        }

	}
#endregion

#region SaveFilename

    /// <summary>
    /// Event args for the SaveFilename delegate
    /// </summary>
    public class SaveFilenameEventArgs : System.EventArgs
    {
        private string m_sSaveFilename;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public SaveFilenameEventArgs(string saveFilename)
        {
            m_sSaveFilename = saveFilename;
        }

        /// <summary>
        /// SaveFilename to load page descriptors from
        /// </summary>
        public string SaveFilename
        {
            get { return m_sSaveFilename; }
        }

	}

#endregion

#region NotifyProgress

    /// <summary>
    /// Event args for the <see cref="NotifyProgress"/> event delegate
    /// </summary>
    public class NotifyProgressEventArgs : System.EventArgs
    {
        private string infoText;
        private int percentage;

        /// <summary>
        /// Constructor for internal use only
        /// </summary>
        public NotifyProgressEventArgs(ref string text, int progressPercantage)
        {
            // The text arrives by ref but is only copied here, so this constructor never changes
            // the caller's string.
            infoText=text;
            percentage=progressPercantage;
        }

		/// <summary>
		/// The text of the export progress information
		/// </summary>
		public string Text
        {
            get {return infoText;}
        }

		/// <summary>
		/// The progress value of the document export.
		/// </summary>
		public int Percentage
        {
            get {return percentage;}
        }

	}

#endregion

#region DesignerWindow
    /// <summary>
    /// Designer window
    /// </summary>
    public class DesignerWindow : IWin32Window
    {
        #region Constructor

        private IntPtr _Handle;

        /// <summary>
        /// Used by the parameterless constructor to capture whichever window is active at that
        /// moment.
        /// </summary>
        [DllImport("user32", EntryPoint="GetActiveWindow", ExactSpelling=true)]
		[SuppressUnmanagedCodeSecurity]
		static extern int GetActiveWindow();

        internal DesignerWindow()
        {
            // The handle is taken once, at construction time. If no window is active,
            // GetActiveWindow returns 0 and so does Handle.
            _Handle = (IntPtr)GetActiveWindow();
        }

        /// <summary>
        /// Wraps the given handle without checking it.
        /// </summary>
        internal DesignerWindow(IntPtr handle)
        {
            _Handle = handle;
        }
        #endregion
        #region IWin32Window

        /// <summary>
        /// Implements Handle of the IWin32Window interface
        /// </summary>
        public IntPtr Handle
        {
            get { return _Handle; }
        }

        #endregion
    }
    #endregion
}
