using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;
using System.Collections;
using System.Data;
using System.Collections.Generic;

namespace evrilix.ListLabel14
{
    /// <summary>
	/// Lower Level Access Interface Class for calling ListLabel methods from C#,
	/// low level API calls are located in this class
	/// </summary>    
	[System.Security.SuppressUnmanagedCodeSecurity]
    public sealed class LlCore : IDisposable
    {
        #region Fields
        /// <summary>
        /// Capacity of every fixed-size output buffer in this class, and the size the engine is
        /// told it may write. LlGetUsedIdentifiers, LlDomGetProperty and the size-query methods use
        /// their own sizes instead.
        /// </summary>
        private const int m_BufferSize = 16384;
		/// <summary>
		/// -1 means no job is open. Dispose closes the job only when the handle differs from -1,
		/// and LlJobClose sets it back to -1.
		/// </summary>
		private int m_hJob = -1;				// handle used to pass to all LL methods
        /// <summary>
        /// Set only after LlPrintStart or LlPrintWithBoxStart has passed CheckReturn, and cleared
        /// by either LlPrintEnd overload. The auto-end checks after failing print calls test it, so
        /// LlPrintEnd(0) is never issued without a started job.
        /// </summary>
        private bool m_bPrintingActive = false;	// true when a print job is active/printing
		/// <summary>
		/// Module handles from LoadLibrary. 0 means not loaded, either because PreloadLibraries has
		/// not run or because the library was not found.
		/// </summary>
		private int xlDLLHandle = 0;
		private int ocDLLHandle = 0;
		private int pwDLLHandle = 0;
		private int bcDLLHandle = 0;
        private int htDLLHandle = 0;
        /// <summary>
        /// Defaults to the user's temp folder. LlPreviewSetTempPath overwrites it with whatever
        /// path it receives.
        /// </summary>
        internal string TempPath = System.IO.Path.GetTempPath();

        /// <summary>
        /// Per-job answers to whether a name is used, keyed by the possibly lower-cased name with a
        /// bool value. They are cleared on every print start, so a result from the previous project
        /// is never reused.
        /// </summary>
        private System.Collections.Hashtable m_UsedFieldsCache = new Hashtable();
        private System.Collections.Hashtable m_UsedChartFieldsCache = new Hashtable();
        private System.Collections.Hashtable m_UsedVariablesCache = new Hashtable();

        // Disposed
        private bool m_bDisposed = false;

        /// <summary>
        /// Null when the parameterless constructor is used. The IsXUsed methods,
        /// LlGetUsedIdentifiers, the LlDb methods and the cloning constructor read it directly, so
        /// they require a parent.
        /// </summary>
        private ListLabel m_Parent = null;

        /// <summary>
        /// Non-empty while a project's identifier list is meant to answer the IsXUsed checks. The
        /// print-end paths reset this field directly rather than through the property.
        /// </summary>
        private string m_FileNamePendingPrint = string.Empty;
        /// <summary>
        /// Stays null until FileNamePendingPrint is first set to a non-empty name, and is never
        /// null after that.
        /// </summary>
        private System.Collections.ArrayList m_UsedIdentifiers;

        /// <summary>
        /// Zero means no explicit owner, and GetActiveWindow then falls back to the active window.
        /// </summary>
        private IntPtr parentHandle = System.IntPtr.Zero;

        #endregion

        # region used for calling win32 api
        [DllImport("user32", EntryPoint = "GetActiveWindow", ExactSpelling = true)]
        internal static extern IntPtr _GetActiveWindow();
        /// <summary>
        /// Imported from the C runtime with the cdecl convention. PreloadLibraries uses it to save
        /// and restore the floating-point control word around the library loads.
        /// </summary>
        [DllImport("msvcrt.dll", EntryPoint = "_controlfp", ExactSpelling = true, CallingConvention=CallingConvention.Cdecl)]
        private static extern int controlfp( int n, int mask );
        [Flags]
        enum ErrorModes : uint
        {
            SYSTEM_DEFAULT = 0x0,
            SEM_FAILCRITICALERRORS = 0x0001,
            SEM_NOALIGNMENTFAULTEXCEPT = 0x0004,
            SEM_NOGPFAULTERRORBOX = 0x0002,
            SEM_NOOPENFILEERRORBOX = 0x8000
        }
        [DllImport("kernel32.dll")]
        static extern ErrorModes SetErrorMode(ErrorModes uMode);
        #endregion

        /// <summary>
        /// Sets or returns the parent handle, if only a LlCore object
        /// is used this handle will be used for any created dialogs as their parent handle.
        /// This is only needed when no ListLabel component is used.        
        /// </summary>
        /// <example>
        /// Example usage if no LL component
        /// <code>
        /// CoreLl = new evrilix.ListLabel14.LlCore();
        /// CoreLl.ParentHandle = this.Handle;
        /// CoreLl.LlProjectOpen(LlProject.List, "mylist.lst" , 0);
        /// // dialogs shown now will have the current form as the owner window handle
        /// CoreLl.LlPrint();
        /// </code>
        /// </example>
        public IntPtr ParentHandle
        {
            get { return parentHandle; }
            set { parentHandle = value; }
        }

        internal string FileNamePendingPrint
        {
            get
            {
                return this.m_FileNamePendingPrint; 
            }
            set
            {   
                // The name is stored before the list is built, so it is kept even when loading the
                // identifiers fails below.
                this.m_FileNamePendingPrint = value;
                // A null or empty name ends pre-scan mode. The list is emptied but the object is
                // kept, and it stays null if it was never created.
                if (value == null || value.Length == 0)
                {
                    if (this.m_UsedIdentifiers != null)
                    {
                        this.m_UsedIdentifiers.Clear();
                    }
                    return;
                }

                try
                {
                    // Reads the identifiers of the given project through the current job. This
                    // needs an open job, and also a parent whenever the engine returns a non-empty
                    // list.
                    this.m_UsedIdentifiers = LlGetUsedIdentifiers(value);
                }
                catch
                {
                    // Any failure leaves an empty list. The IsXUsed methods require Count > 0, so
                    // with an empty list they ask the engine instead of answering false for every
                    // name.
                    if (this.m_UsedIdentifiers != null)
                    {
                        this.m_UsedIdentifiers.Clear();
                    }
                    else
                    {
                        this.m_UsedIdentifiers = new ArrayList();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the parent handle if set, otherwise the active window.
        /// </summary>
        internal IntPtr GetActiveWindow()
        {
            // An explicitly set ParentHandle always wins. The active window of the calling thread
            // is only the fallback. LsMailSendFile uses the result as the owner of its dialog.
            if (this.ParentHandle != IntPtr.Zero)
            {
                return this.ParentHandle;
            }
            return _GetActiveWindow();
        }

        #region win32 external calls needed for client area printing
        // For printing
        // Memory managamemnt functions
        [DllImport("kernel32.DLL")]
        internal static extern IntPtr GlobalLock(IntPtr hGlobal);
        [DllImport("kernel32.DLL")]
        internal static extern bool GlobalUnlock(IntPtr hGlobal);
        [DllImport("kernel32.DLL")]
        internal static extern int GlobalFree(IntPtr hGlobal);
        [DllImport("kernel32.dll")]
        internal static extern int GlobalSize(IntPtr hMem);

        [DllImport("cmut14.dll", EntryPoint = "PasDebug", ExactSpelling = true, CharSet = CharSet.Ansi)]
        internal static extern void           UtilDebug             (string output );
        
        [DllImport("cmll14.dll", EntryPoint = "LlConvertStringToHGLOBALA", ExactSpelling = true, CharSet = CharSet.Ansi)]
        internal static extern int            LlConvertStringToHGlobal  (string text, ref IntPtr handle); 

        [DllImport("cmll14.dll", EntryPoint = "LlGetProjectParameterA", ExactSpelling = true, CharSet = CharSet.Ansi)]
        private static extern int             _LlGetProjectParameter (int hLlJob, string pszProjectName, string pszParameter, [Out]StringBuilder pszBuffer, int nBufSize);

        [DllImport("cmll14.dll", EntryPoint = "LlConvertBLOBToStringA", ExactSpelling = true, CharSet = CharSet.Ansi)]
        private static extern int             _LlConvertBLOBToString (System.IntPtr pBytes, int nBytes, StringBuilder pszBuffer, int nBufSize, bool bWithCompression);

        [DllImport("kernel32.dll", CharSet = CharSet.Ansi)]
        private static extern int LoadLibrary(string lpFileName);
        
        [DllImport("kernel32.dll", CharSet = CharSet.Ansi)]
        private static extern void FreeLibrary(int handle);
        
        #endregion

        #region Constructor / Destructor
        /// <summary>
        /// Constructor
        /// </summary>        
        public LlCore() 
        {
            // The optional engine libraries are loaded up front. A missing one leaves its handle
            // at 0 without raising an error.
            PreloadLibraries();
        }

        /// <summary>
        /// Constructor
        /// </summary>        
        public LlCore(ListLabel parent) 
        {
            this.m_Parent = parent;
            // Same preload as the parameterless constructor, done after the parent is stored.
            PreloadLibraries();
        }
        /// <summary>
        /// Constructor
        /// </summary>        
        internal LlCore(LlCore coreToClone)
        {
            // The clone shares only the parent. It opens its own job in the parent's language, so
            // the source core's handle is never used by this instance.
            this.m_Parent = coreToClone.m_Parent;
            LlJobOpen((int)this.m_Parent.Language);

            // Each option is read from the source job and written to the new one. LicensingInfo
            // and ProjectPassword come from the parent's properties instead of the source job.
            LlSetOption(LlOption.MaxRtfVersion, coreToClone.LlGetOption(LlOption.MaxRtfVersion));
			LlSetOption(LlOption.Units, coreToClone.LlGetOption(LlOption.Units));
			LlSetOptionString(LlOptionString.LicensingInfo, m_Parent.LicensingInfo);
            LlSetOptionString(LlOptionString.ProjectPassword, m_Parent.ProjectPassword);

			LlSetOption(LlOption.HelpAvailable, coreToClone.LlGetOption(LlOption.HelpAvailable));
			LlSetOption(LlOption.AutoMultiPage, coreToClone.LlGetOption(LlOption.AutoMultiPage));
			LlSetOption(LlOption.SpaceOptimization, coreToClone.LlGetOption(LlOption.SpaceOptimization));
			LlSetOption(LlOption.VarsCaseSensitive, coreToClone.LlGetOption(LlOption.VarsCaseSensitive));
			LlSetOption(LlOption.XlatVarnames, coreToClone.LlGetOption(LlOption.XlatVarnames));
			LlSetOption(LlOption.NoPrintJobSupervision, coreToClone.LlGetOption(LlOption.NoPrintJobSupervision));
			LlSetOption(LlOption.SetCreationInfo, coreToClone.LlGetOption(LlOption.SetCreationInfo));
			LlSetOption(LlOption.AddVarsToFields, coreToClone.LlGetOption(LlOption.AddVarsToFields));
			LlSetOption(LlOption.ConvertCRLF, coreToClone.LlGetOption(LlOption.ConvertCRLF));
			LlSetOption(LlOption.DelayTableHeader, coreToClone.LlGetOption(LlOption.DelayTableHeader));
			LlSetOption(LlOption.EmfResolution, coreToClone.LlGetOption(LlOption.EmfResolution));
			LlSetOption(LlOption.MultipleTableLines, coreToClone.LlGetOption(LlOption.MultipleTableLines));
			LlSetOption(LlOption.NewExpressions, coreToClone.LlGetOption(LlOption.NewExpressions));
			LlSetOption(LlOption.NoNoTableCheck, coreToClone.LlGetOption(LlOption.NoNoTableCheck));
			LlSetOption(LlOption.NoParameterCheck, coreToClone.LlGetOption(LlOption.NoParameterCheck));
			LlSetOption(LlOption.OpenFileDialog_Explorer, coreToClone.LlGetOption(LlOption.OpenFileDialog_Explorer));
			LlSetOption(LlOption.SortVariables, coreToClone.LlGetOption(LlOption.SortVariables));
			LlSetOption(LlOption.StorageSystem, coreToClone.LlGetOption(LlOption.StorageSystem));
			LlSetOption(LlOption.SupportPagebreak, coreToClone.LlGetOption(LlOption.SupportPagebreak));
			LlSetOption(LlOption.TableColoring, coreToClone.LlGetOption(LlOption.TableColoring));
			LlSetOption(LlOption.UseBarcodeSizes, coreToClone.LlGetOption(LlOption.UseBarcodeSizes));
			LlSetOption(LlOption.UseHostprinter, coreToClone.LlGetOption(LlOption.UseHostprinter));
			LlSetOption(LlOption.InterCharSpacing, coreToClone.LlGetOption(LlOption.InterCharSpacing));
			LlSetOption(LlOption.IncludeFontDescent, coreToClone.LlGetOption(LlOption.IncludeFontDescent));
            LlSetOption(LlOption.UseChartFields, coreToClone.LlGetOption(LlOption.UseChartFields));
            LlSetOption(LlOption.CompressStorage, coreToClone.LlGetOption(LlOption.CompressStorage));
            LlSetOption(LlOption.Preview_Zoom_Percent, coreToClone.LlGetOption(LlOption.Preview_Zoom_Percent));            
            LlSetOption(LlOption.TabStops, coreToClone.LlGetOption(LlOption.TabStops));            

            // The parent's callback is installed on the new job before the mask is set.
            // Int32.MaxValue sets every bit except the sign bit.
            LlSetNotificationCallback(this.m_Parent.GetCallback());
            LlSetOption(LlOption.CallbackMask, Int32.MaxValue);

            LlSetOption(LlOption.IncrementalPreview, coreToClone.LlGetOption(LlOption.IncrementalPreview));

            // The LLX path list is copied as a string through a buffer of m_BufferSize characters.
            LlSetOptionString(LlOptionString.LLXPathList, coreToClone.LlGetOptionString(LlOptionString.LLXPathList));
        }

        /// <summary>
        /// Destructor
        /// </summary>        
        ~LlCore() 
        {
            // Runs on the finalizer thread with disposing set to false, and still closes the
            // native job, because Dispose(bool) does not branch on that argument.
            Dispose(false);
        }

        /// <summary>
        /// Closes the job handle if one is open.
        /// </summary>
        /// <param name="disposing"></param>
        internal void Dispose(bool disposing)
        {
            // The m_bDisposed guard makes repeated calls harmless. The flag is set even when no
            // job was open.
            if (!this.m_bDisposed)
            {
                // releae all perform actions...
                if (m_hJob != -1)
                {
                    // The callback is unregistered only when a parent exists and has callbacks
                    // enabled.
                    if (this.m_Parent != null && this.m_Parent.EnableCallbacks)
                    {
                        LlSetNotificationCallback(null);
                    }
                    // LlJobClose also resets the handle to -1.
                    LlJobClose();
                }

                // Indicate that the instance has been disposed.
                this.m_bDisposed = true;
            }
        }

        /// <summary>
        /// Wrapper for Garbage Collection
        /// </summary>
        public void Dispose()
        {
            // The job is closed first. After that the finalizer is skipped, since there is nothing
            // left for it to close.
            Dispose(true);

            // This object will be cleaned up by the Dispose method.
            // Therefore, you should call GC.SupressFinalize to
            // take this object off the finalization queue
            // and prevent finalization code for this object
            // from executing a second time.
            System.GC.SuppressFinalize(this);
        }

        #endregion

        #region LL_API calls

        private void PreloadLibraries()
        {    
            // The floating-point control word is read before any library is loaded and written
            // back at the end. Any change that loading the native libraries makes to it therefore
            // does not stay in effect for the rest of the process.
            int fpuControlWord = controlfp(0,0);
            ErrorModes errorModeOld = 0; 
            // With SEM_NOOPENFILEERRORBOX set, the system shows no message box when one of the
            // libraries below cannot be found. LoadLibrary then just returns 0 and the matching
            // handle stays 0. The previous mode is kept here so it can be put back afterwards.
            errorModeOld = SetErrorMode(ErrorModes.SEM_NOOPENFILEERRORBOX);

            // Each library is loaded only while its handle is still 0. A second run of this method
            // therefore only retries the libraries that were not found the first time.
            if (xlDLLHandle == 0)
            {
                xlDLLHandle = LoadLibrary("cmll14xl.dll");
            }
            if (ocDLLHandle == 0)
            {
                ocDLLHandle = LoadLibrary("cmll14oc.llx");
            }
            if (pwDLLHandle == 0)
            {
                pwDLLHandle = LoadLibrary("cmll14pw.llx");
            }
            if (bcDLLHandle == 0)
            {
                bcDLLHandle = LoadLibrary("cmll14bc.llx");
            }
            if (htDLLHandle == 0)
            {
                htDLLHandle = LoadLibrary("cmll14ht.llx");
            }

            // Both process-wide settings are restored only after every load has been attempted,
            // whether or not any library was found.
            SetErrorMode(errorModeOld);        
            controlfp(fpuControlWord, 0xFFFFF);
        }
        
        #region proprietary ListLabel dll calls
        // Job handling functions
        
        [DllImport("cmll14.dll", EntryPoint = "LlJobOpen", ExactSpelling = true)]
        private static extern int   _LlJobOpen        ( int nLanguage );
        [DllImport("cmll14.dll", EntryPoint = "LlJobOpenLCID", ExactSpelling = true)]
        private static extern int   _LlJobOpenLCID    ( int nLCID ); 
        [DllImport("cmll14.dll", EntryPoint = "LlJobClose", ExactSpelling = true)]
        private static extern void     _LlJobClose       ( int hLlJob );

        [DllImport("cmll14.dll", EntryPoint = "LlSetDebug", ExactSpelling = true)]
        private static extern void     _LlSetDebug           ( int nOnOff );
        [DllImport("cmll14.dll", EntryPoint = "LlGetVersion", ExactSpelling = true)]
        private static extern int      _LlGetVersion         ( int nCmd );

        [DllImport("cmll14.dll", EntryPoint = "LlSetNotificationCallback")]
        private static extern int   _LlSetNotificationCallback( int hLlJob, LlCallbackHandler callback );

        // Basic Functions
        [DllImport("cmll14.dll", EntryPoint = "LlDefineFieldA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDefineField           (int hLlJob, string VarName, string Contents);

        [DllImport("cmll14.dll", EntryPoint = "LlDefineFieldExtA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDefineFieldExt        (int hLlJob, string VarName, string Contents, int lPara, int lpPtr);

        [DllImport("cmll14.dll", EntryPoint = "LlDefineFieldExtHandleA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int _LlDefineFieldExtHandle (int hLlJob, string VarName, IntPtr hContents, int lPara, int lpPtr);

        [DllImport("cmll14.dll", EntryPoint = "LlDefineFieldStart", ExactSpelling = true)]
        private static extern void     _LlDefineFieldStart    (int hLlJob);

        [DllImport("cmll14.dll", EntryPoint = "LlDefineVariableA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDefineVariable        (int hLlJob, string VarName, string Contents);
        
        [DllImport("cmll14.dll", EntryPoint = "LlDefineVariableExtA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDefineVariableExt     (int hLlJob, string VarName, string Contents, int lPara, int lpPtr);
        
        [DllImport("cmll14.dll", EntryPoint = "LlDefineVariableExtHandleA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDefineVariableExtHandle (int hLlJob, string VarName, IntPtr hContents, int lPara, int lpPtr);

        [DllImport("cmll14.dll", EntryPoint = "LlDefineVariableStart", ExactSpelling = true)]
        private static extern void     _LlDefineVariableStart (int hLlJob);

        [DllImport("cmll14.dll", EntryPoint = "LlDefineSumVariableA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDefineSumVariable     ( int hLlJob, string VarName, string Contents);
                                  
        [DllImport("cmll14.dll", EntryPoint = "LlDefineLayoutA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDefineLayout          ( int hLlJob, IntPtr hWnd, string pszTitle, int nObjType, string pszObjName);

        [DllImport("cmll14.dll", EntryPoint = "LlDlgEditLineA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlDlgEditLine           ( int hLlJob, IntPtr hWnd, string lpBuf, int nBufSize );

        [DllImport("cmll14.dll", EntryPoint = "LlDlgEditLineExA", ExactSpelling = true, CharSet = CharSet.Ansi)]
        private static extern int   _LlDlgEditLineEx         ( int hLlJob, IntPtr hWnd, StringBuilder pszBuffer, int nBufSize, int nParaTypes, string pszTitle, [MarshalAs(UnmanagedType.Bool)] bool bTable, int pvReserved);

                                  
        [DllImport("cmll14.dll", EntryPoint = "LlPreviewSetTempPathA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPreviewSetTempPath    ( int hLlJob, string pszPath);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPreviewDeleteFilesA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPreviewDeleteFiles    ( int hLlJob, string pszPrjName, string pszPath);

        [DllImport("cmll14.dll", EntryPoint = "LlPreviewDisplayA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPreviewDisplay        ( int hLlJob, string pszObjName, string pszPath, IntPtr Wnd);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPreviewDisplayExA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPreviewDisplayEx        ( int hLlJob, string pszObjName, string pszPath, IntPtr Wnd, int nOptions, int pOptions);

        [DllImport("cmll14.dll", EntryPoint = "LlPrint", ExactSpelling = true)]
        private static extern int   _LlPrint                 (int hLlJob);

		[DllImport("cmll14.dll", EntryPoint = "LlPrintAbort", ExactSpelling = true)]
		private static extern int   _LlPrintAbort			(int hLlJob);

		[DllImport("cmll14.dll", EntryPoint = "LlPrintCheckLineFit", ExactSpelling = true)]
		private static extern bool  _LlPrintCheckLineFit	(int hLlJob);
        
		[DllImport("cmll14.dll", EntryPoint = "LlPrintEnd", ExactSpelling = true)]
        private static extern int   _LlPrintEnd              (int hLlJob, int nPages);
        
		[DllImport("cmll14.dll", EntryPoint = "LlPrintFields", ExactSpelling = true)]
        private static extern int   _LlPrintFields           (int hLlJob);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintFieldsEnd", ExactSpelling = true)]
        private static extern int   _LlPrintFieldsEnd        (int hLlJob);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetCurrentPage", ExactSpelling = true)]
        private static extern int   _LlPrintGetCurrentPage   (int hLlJob);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetItemsPerPage", ExactSpelling = true)]
        private static extern int   _LlPrintGetItemsPerPage  (int hLlJob);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetItemsPerTable", ExactSpelling = true)]
        private static extern int   _LlPrintGetItemsPerTable (int hLlJob);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetRemainingItemsPerTableA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPrintGetRemainingItemsPerTable (int hLlJob, string pszField);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetOption", ExactSpelling = true)]
        private static extern int   _LlPrintGetOption        (int hLlJob, int nIndex);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetPrinterInfoA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPrintGetPrinterInfo   (int hLlJob, StringBuilder pszPrn, int nPrnLen, StringBuilder pszPort, int nPortLen);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintOptionsDialogA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPrintOptionsDialog    (int hLlJob, IntPtr hWnd, string pszText);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintSelectOffsetEx", ExactSpelling = true)]
        private static extern int   _LlPrintSelectOffsetEx   (int hLlJob, IntPtr hWnd);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintSetBoxTextA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPrintSetBoxText       (int hLlJob, string szText, int nPercentage );
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintSetOption", ExactSpelling = true)]
        private static extern int   _LlPrintSetOption        (int hLlJob, int nIndex, int nValue);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintUpdateBox", ExactSpelling = true)]
        private static extern int   _LlPrintUpdateBox        (int hLlJob);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintStartA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPrintStart            (int hLlJob, int nObjType, string pszObjName, int nPrintOptions, int dummy);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintWithBoxStartA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPrintWithBoxStart     (int hLlJob, int nObjType, string pszObjName, int nPrintOptions, int nBoxType, IntPtr hWnd, string pszTitle);

        [DllImport("cmll14.dll", EntryPoint = "LlPrinterSetupA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlPrinterSetup          (int hLlJob, IntPtr hWnd, int nObjType, string pszObjName);
        
        [DllImport("cmll14.dll", EntryPoint = "LlSelectFileDlgTitleExA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int   _LlSelectFileDlgTitleEx  (	int hLlJob, IntPtr hWnd, string pszTitle, 
                                                                int nObjType, [Out]StringBuilder pszObjName, int nBufSize, int pReserved);

        [DllImport("cmll14.dll", EntryPoint = "LlSetDlgboxMode", ExactSpelling = true)]
        private static extern void     _LlSetDlgboxMode      (	int nMode );
        [DllImport("cmll14.dll", EntryPoint = "LlGetDlgboxMode", ExactSpelling = true)]
        private static extern int      _LlGetDlgboxMode      ();

        [DllImport("cmll14.dll", EntryPoint = "LlExprParseA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlExprParse        (int hLlJob, string lpExprText, [MarshalAs(UnmanagedType.Bool)]bool bIncludeFields);
        
        [DllImport("cmll14.dll", EntryPoint = "LlExprType", ExactSpelling = true)]
        private static extern int       _LlExprType         (int hLlJob, int lpExpr);
        
        [DllImport("cmll14.dll", EntryPoint = "LlExprErrorA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern void      _LlExprError        (int hLlJob, StringBuilder pszBuf, int nBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlExprFree", ExactSpelling = true)]
        private static extern void      _LlExprFree         (int hLlJob, int lpExpr);
        
        [DllImport("cmll14.dll", EntryPoint = "LlExprEvaluateA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlExprEvaluate     (int hLlJob, int lpExpr, StringBuilder pszBuf, int nBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlExprEvaluateVar", ExactSpelling = true)]
        private static extern int       _LlExprEvaluateVar  (int hLlJob, int lpExpr, ref object pVar, int Reserved);

        [DllImport("cmll14.dll", EntryPoint = "LlSetOption", ExactSpelling = true)]
        private static extern int       _LlSetOption        (int hLlJob, int nMode,  int nValue);
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetOption", ExactSpelling = true)]
        private static extern int       _LlGetOption        (int hLlJob, int nMode);
        
        [DllImport("cmll14.dll", EntryPoint = "LlSetOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlSetOptionString  (int hLlJob, int nIndex, string pszBuffer );

        [DllImport("cmll14.dll", EntryPoint = "LlGetOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetOptionString  (int hLlJob, int nIndex, [Out] StringBuilder pszBuffer, int nBufSize );
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintSetOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintSetOptionString (int hLlJob, int nIndex, string pszBuffer );

        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintGetOptionString (int hLlJob, int nIndex, [Out] StringBuilder pszBuffer, int nBufSize );

		[DllImport("cmll14.dll", EntryPoint = "LlDesignerProhibitAction", ExactSpelling = true)]
		private static extern int       _LlDesignerProhibitAction( int hLlJob, int nMenuID );
        
		[DllImport("cmll14.dll", EntryPoint = "LlDesignerProhibitFunctionA", ExactSpelling = true, CharSet=CharSet.Ansi)]
		private static extern int       _LlDesignerProhibitFunction (int hLlJob, string pszFunction);
        
		[DllImport("cmll14.dll", EntryPoint = "LlPrintEnableObjectA", ExactSpelling = true, CharSet=CharSet.Ansi)]
		private static extern int       _LlPrintEnableObject(int hLlJob, string pszObjectName, [MarshalAs(UnmanagedType.Bool)] bool  bEnable);

		[DllImport("cmll14.dll", EntryPoint = "LlSetFileExtensionsA", ExactSpelling = true, CharSet=CharSet.Ansi)]
		private static extern int       _LlSetFileExtensions( int hLlJob, int nObjType, string pszObjectExt, string pszPrinterExt , string pszSketchExt);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintIsVariableUsedA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintIsVariableUsed(int hLlJob, string VarName);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintIsFieldUsedA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintIsFieldUsed( int hLlJob, string pszFieldName);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintOptionsDialogTitleA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintOptionsDialogTitle(int hLlJob, IntPtr hWnd, string pszTitle, string pszText);
        
        [DllImport("cmll14.dll", EntryPoint = "LlSetPrinterToDefaultA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlSetPrinterToDefault (int hLlJob, int nObjType, string pszObjName );
        
        [DllImport("cmll14.dll", EntryPoint = "LlDefineSortOrderStart", ExactSpelling = true)]
        private static extern int       _LlDefineSortOrderStart ( int hLlJob);
                
        [DllImport("cmll14.dll", EntryPoint = "LlDefineSortOrderA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlDefineSortOrder( int hLlJob, string pszIdentifier, string pszText);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetSortOrderA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintGetSortOrder (  int hLlJob, StringBuilder pszBuffer, int nBufSize );
        
        [DllImport("cmll14.dll", EntryPoint = "LlAddCtlSupportA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlAddCtlSupport(IntPtr hWnd, int nFlags, string pszInifile);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetFilterExpressionA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintGetFilterExpression(int hLlJob, StringBuilder pszBuffer, int nBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintWillMatchFilter", ExactSpelling = true)]
        private static extern int       _LlPrintWillMatchFilter(int hLlJob);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintDidMatchFilter", ExactSpelling = true)]
        private static extern int       _LlPrintDidMatchFilter(int hLlJob);
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetFieldContentsA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetFieldContents(int hLlJob, string pszName, [Out]StringBuilder pszBuffer, int nBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetVariableContentsA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetVariableContents(int hLlJob, string pszName, [Out]StringBuilder pszBuffer, int nBufSize);

        [DllImport("cmll14.dll", EntryPoint = "LlGetSumVariableContentsA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetSumVariableContents(int hLlJob, string pszName, [Out]StringBuilder pszBuffer, int nBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetUserVariableContentsA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetUserVariableContents(int hLlJob, string pszName, [Out]StringBuilder pszBuffer, int nBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetVariableTypeA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetVariableType(int hLlJob, string pszName);
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetFieldTypeA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetFieldType( int hLlJob, string pszName);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetColumnInfoA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintGetColumnInfo( int hLlJob, string pszObjectName, int nCol, [Out]LlColumn pCol);

        [DllImport("cmll14.dll", EntryPoint = "LlSetPrinterDefaultsDirA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlSetPrinterDefaultsDir( int hLlJob, string pszDir);

        [DllImport("cmll14.dll", EntryPoint = "LlCreateSketchA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlCreateSketch(int hLlJob, int nObjType, string lpszObjName);

		[DllImport("cmll14.dll", EntryPoint = "LlViewerProhibitAction", ExactSpelling = true)]
		private static extern int       _LlViewerProhibitAction( int hLlJob, int nMenuID );
        
		[DllImport("cmll14.dll", EntryPoint = "LlPrintCopyPrinterConfigurationA", ExactSpelling = true, CharSet=CharSet.Ansi)]
		private static extern int       _LlPrintCopyPrinterConfiguration( int hLlJob, string lpszFilename, int nFunction);

        // LLStgsys functions
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysStorageOpenA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LlStgsysStorageOpen  (string lpszFilename, string pszTempPath,  [MarshalAs(UnmanagedType.Bool)] bool bReadOnly, [MarshalAs(UnmanagedType.Bool)] bool bOneJobTranslation);     
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysStorageClose", ExactSpelling = true)]
        private static extern void      _LlStgsysStorageClose(int hStg);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysStorageCreateA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlStgsysStorageCreate(string lpszFilename, string pszTempPath,  IntPtr hRefDC, int prcArea, bool bPhysicalPage);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetAPIVersion", ExactSpelling = true)]
        private static extern int       _LlStgsysGetAPIVersion(int hStg);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetFileVersion", ExactSpelling = true)]
        private static extern int       _LlStgsysGetFileVersion(int hStg);

        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetFilenameA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlStgsysGetFilename(int hStg, int nJob, int nFile, StringBuilder pszBuffer, int nBufSize);
         
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetJobCount", ExactSpelling = true)]
        private static extern int       _LlStgsysGetJobCount(int hStg);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysSetJob", ExactSpelling = true)]
        private static extern int       _LlStgsysSetJob(int hStg, int nJob);

        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetPageCount", ExactSpelling = true)]
        private static extern int       _LlStgsysGetPageCount(int hStg);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetJobOptionValue", ExactSpelling = true)]
        private static extern int       _LlStgsysGetJobOptionValue(int hStg, int nOption);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetPageOptionValue", ExactSpelling = true)]
        private static extern int       _LlStgsysGetPageOptionValue(int hStg, int nPageIndex, int nOption);

		[DllImport("cmls14.dll", EntryPoint = "LlStgsysGetPageOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
		private static extern int       _LlStgsysGetPageOptionString(int hStg, int nPageIndex, int nOption, StringBuilder pszBuffer, int nBufSize);
        
		[DllImport("cmls14.dll", EntryPoint = "LlStgsysSetPageOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
		private static extern int       _LlStgsysSetPageOptionString(int hStg, int nPageIndex, int nOption, string pszBuffer);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysAppend", ExactSpelling = true)]
        private static extern int       _LlStgsysAppend(int hStg, int hStgToAppend);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysDeleteJob", ExactSpelling = true)]
        private static extern int       _LlStgsysDeleteJob(int hStg, int nJobIndex);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysDeletePage", ExactSpelling = true)]
        private static extern int       _LlStgsysDeletePage(int hStg, int nPageIndex);

        //*  brought over from win 32 functions for drawing pages
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetPageMetafile", ExactSpelling = true)]
        private static extern int       _LlStgsysGetPageMetafile(int hStg, int nPageIndex);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetPageMetafile16", ExactSpelling = true)]
        private static extern int      _LlStgsysGetPageMetafile16(int hStg, int nPageIndex);
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysDestroyMetafile", ExactSpelling = true)]
        private static extern int      _LlStgsysDestroyMetafile(int hMF);
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysDrawPage", ExactSpelling = true)]
        private static extern int      _LlStgsysDrawPage(int hStg,  IntPtr hDC, int hPrnDC,  [MarshalAs(UnmanagedType.Bool)] bool bAskPrinter, int pRC, int nPageIndex, [MarshalAs(UnmanagedType.Bool)] bool bFit, int pReserved);

        [DllImport("cmls14.dll", EntryPoint = "LlStgsysGetLastError", ExactSpelling = true)]
        private static extern int       _LlStgsysGetLastError(int hStg);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysDeleteFiles", ExactSpelling = true)]
        private static extern int       _LlStgsysDeleteFiles(int hStg);
        
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysPrintA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlStgsysPrint(int hStg, string pszPrinterName1, string pszPrinterName2, int nStartPageIndex, int nEndPageIndex, int nCopies,
            int nFlags, string pszMessage, IntPtr hWndParent);
			
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysStoragePrintA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlStgsysStoragePrint(string lpszFilename, string pszTempPath, string pszPrinterName1, string pszPrinterName2, int nStartPageIndex, int nEndPageIndex, int nCopies,
                                                              int nFlags, string pszMessage, IntPtr hWndParent);
		
        [DllImport("cmls14.dll", EntryPoint = "LlStgsysConvertA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LlStgsysConvert(int hStg, string pszDestFilename, string pszFormat);

        // E-Mail
        [DllImport("cmls14.dll", EntryPoint = "LsMailConfigurationDialogA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LsMailConfigurationDialog(IntPtr hWnd, string pszSubkey, int nFlags, int nLanguage);
        
        [DllImport("cmls14.dll", EntryPoint = "LsMailJobOpen", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LsMailJobOpen(int nLanguage);
        
        [DllImport("cmls14.dll", EntryPoint = "LsMailJobClose", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LsMailJobClose(int hMailJob);
        
        [DllImport("cmls14.dll", EntryPoint = "LsMailSetOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LsMailSetOptionString(int hMailJob, string pszOption, string pszValue);
        
        [DllImport("cmls14.dll", EntryPoint = "LsMailSendFile", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LsMailSendFile(int hMailJob, IntPtr hWnd);
        
        [DllImport("cmls14.dll", EntryPoint = "LsSetDebug", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LsSetDebug(int nEnable);

        [DllImport("cmll14.dll", EntryPoint = "LlDebugOutputA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern void      _LlDebugOutput(int nIndent, string pszText);
        
        [DllImport("cmll14.dll", EntryPoint = "LlEnumGetFirstVar", ExactSpelling = true)]
        private static extern int       _LlEnumGetFirstVar(int hLlJob, int nFlags);
        
        [DllImport("cmll14.dll", EntryPoint = "LlEnumGetFirstField", ExactSpelling = true)]
        private static extern int       _LlEnumGetFirstField(int hLlJob, int nFlags);
        
        [DllImport("cmll14.dll", EntryPoint = "LlEnumGetNextEntry", ExactSpelling = true)]
        private static extern int       _LlEnumGetNextEntry(int hLlJob, int nPos, int nFlags);
        
        [DllImport("cmll14.dll", EntryPoint = "LlEnumGetEntryA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlEnumGetEntry(int    hLlJob, int    nPos, StringBuilder pszNameBuf, int nNameBufSize, StringBuilder pszContBuf, int nContBufSize, ref int pHandle,  ref int pType);
        
        [DllImport("cmll14.dll", EntryPoint = "LlPrintResetObjectStates", ExactSpelling = true)]
        private static extern int       _LlPrintResetObjectStates( int hLlJob );
        
        [DllImport("cmll14.dll", EntryPoint = "LlXSetParameterA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlXSetParameter( int hLlJob, int nExtensionType, string pszExtensionName, string pszKey, string pszValue);

        [DllImport("cmll14.dll", EntryPoint = "LlXGetParameterA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlXGetParameter( int hLlJob, int nExtensionType, string pszExtensionName, string pszKey, StringBuilder pszBuffer, int nBufSize);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintResetProjectState", ExactSpelling = true)]
        private static extern int       _LlPrintResetProjectState (int hJob);

        [DllImport("cmll14.dll", EntryPoint = "LlDefineChartFieldStart", ExactSpelling = true)]
        private static extern void      _LlDefineChartFieldStart( int hLlJob );
        
        [DllImport("cmll14.dll", EntryPoint = "LlDefineChartFieldExtA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int		_LlDefineChartFieldExt( int hLlJob, string VarName, string pszContents, int lPara, int lpPtr);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintDeclareChartRow", ExactSpelling = true)]
        private static extern int       _LlPrintDeclareChartRow( int hLlJob, int nFlags);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetChartObjectCount", ExactSpelling=true, CharSet = CharSet.Ansi)]
        private static extern int          _LlPrintGetChartObjectCount		( int hLlJob, int nType );
    
        [DllImport("cmll14.dll", EntryPoint = "LlPrintIsChartFieldUsedA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int		_LlPrintIsChartFieldUsed(int hLlJob, string pszFieldName);
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetChartFieldContentsA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetChartFieldContents(int hLlJob, string pszName, [Out] StringBuilder pszBuffer, int nBufSize);
        [DllImport("cmll14.dll", EntryPoint = "LlEnumGetFirstChartField", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlEnumGetFirstChartField(int hLlJob, int nFlags);

        [DllImport("cmll14.dll", EntryPoint = "LlSetPrinterInPrinterFileW", ExactSpelling = true, CharSet=CharSet.Unicode)]
        private static extern int       _LlSetPrinterInPrinterFile( int hLlJob, int nObjType, string pszObjName, int nPrinter, string pszPrinter, int pDevMode );
        
        [DllImport("cmll14.dll", EntryPoint = "LlGetPrinterFromPrinterFileW", ExactSpelling = true, CharSet=CharSet.Unicode)]
        private static extern int       _LlGetPrinterFromPrinterFile  ( int hLlJob, int nObjType, string pszObjName, int nPrinter, StringBuilder pszPrinter, ref int nPrinterBufSize, IntPtr pDevMode, ref int PnDevModeBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlRTFCreateObject", ExactSpelling = true)]
        private static extern int       _LlRTFCreateObject(int hLlJob);
        
        [DllImport("cmll14.dll", EntryPoint = "LlRTFDeleteObject", ExactSpelling = true)]
        private static extern int       _LlRTFDeleteObject(int hLlJob, int hRTF);
        
        [DllImport("cmll14.dll", EntryPoint = "LlRTFSetTextA", ExactSpelling = true)]
        private static extern int       _LlRTFSetText(int hLlJob, int hRTF, String sText);
        [DllImport("cmll14.dll", EntryPoint = "LlRTFGetTextLength", ExactSpelling = true)]
        private static extern int       _LlRTFGetTextLength(int hLlJob, int hRTF, int nFlags);
        [DllImport("cmll14.dll", EntryPoint = "LlRTFGetTextA", ExactSpelling = true)]
        private static extern int       _LlRTFGetText(int hLlJob, int hRTF, int nFlags, StringBuilder pszBuffer, int nBufSize);
        [DllImport("cmll14.dll", EntryPoint = "LlRTFEditObject", ExactSpelling = true)]
        private static extern int       _LlRTFEditObject(int hLlJob, int hRTF, IntPtr hWnd, IntPtr hDC, int nProjectType, [MarshalAs(UnmanagedType.Bool)]bool bModal);
        [DllImport("cmll14.dll", EntryPoint = "LlRTFCopyToClipboard", ExactSpelling = true)]
        private static extern int       _LlRTFCopyToClipboard(int hLlJob, int hRTF);
        
        [DllImport("cmll14.dll", EntryPoint = "LlRTFDisplay", ExactSpelling = true)]
        private static extern int       _LlRTFDisplay(int hLlJob, int hRTF, IntPtr hDC, int pRC, [MarshalAs(UnmanagedType.Bool)]bool bRestart, IntPtr pnState);

        [DllImport("cmll14.dll", EntryPoint = "LlRTFEditorProhibitAction", ExactSpelling = true)]
        private static extern int       _LlRTFEditorProhibitAction(int hLlJob, int hRTF, int nControlID);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetRemainingSpacePerTableA", ExactSpelling = true)]
        private static extern int       _LlPrintGetRemainingSpacePerTable  (  int hLlJob, String sFieldName, int nDimension);

        [DllImport("cmll14.dll", EntryPoint = "LlSetDefaultProjectParameterA", ExactSpelling = true)]
        private static extern int       _LlSetDefaultProjectParameter(int hLlJob, String sParameter, String sValue, int nFlags);
        [DllImport("cmll14.dll", EntryPoint = "LlGetDefaultProjectParameterA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetDefaultProjectParameter(int hLlJob, String sParameter, StringBuilder pszBuffer, int nBufSize, ref int pnFlags);
        [DllImport("cmll14.dll", EntryPoint = "LlPrintSetProjectParameterA", ExactSpelling = true)]
        private static extern int       _LlPrintSetProjectParameter(int hLlJob, String sParameter, String sValue, int nFlags);
        [DllImport("cmll14.dll", EntryPoint = "LlPrintGetProjectParameterA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintGetProjectParameter(int hLlJob, String sParameter, int bEvaluated, StringBuilder pszBuffer, int nBufSize, int pnFlags);

        [DllImport("cmll14.dll", EntryPoint = "LlDbAddTableA", ExactSpelling = true)]
        private static extern int       _LlDbAddTable(int hLlJob, String pszTableID, String pszDisplayName);
        [DllImport("cmll14.dll", EntryPoint = "LlDbAddTableRelationA", ExactSpelling = true)]
        private static extern int       _LlDbAddTableRelation(int hLlJob, String pszTableID, String pszParentTableID, String pszRelationID, String pszRelationDisplayName);
        [DllImport("cmll14.dll", EntryPoint = "LlDbAddTableSortOrderA", ExactSpelling = true)]
        private static extern int       _LlDbAddTableSortOrder(int hLlJob, String pszTableID, String pszSortOrderID, String pszSortOrderDisplayName);
        [DllImport("cmll14.dll", EntryPoint = "LlDbSetMasterTableA", ExactSpelling = true)]
        private static extern int       _LlDbSetMasterTable(int hLlJob, String pszTableID);
        [DllImport("cmll14.dll", EntryPoint = "LlPrintDbGetCurrentTableA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlPrintDbGetCurrentTable(int hLlJob, StringBuilder pszTableID, int nTableIDLength, [MarshalAs(UnmanagedType.Bool)]bool bCompletePath);
        [DllImport("cmll14.dll", EntryPoint = "LlPrintDbGetCurrentTableRelationA", ExactSpelling = true)]
        private static extern int       _LlPrintDbGetCurrentTableRelation(int hLlJob, StringBuilder pszRelationID, int nRelationIDLength);
        [DllImport("cmll14.dll", EntryPoint = "LlPrintDbGetCurrentTableSortOrderA", ExactSpelling = true)]
        private static extern int       _LlPrintDbGetCurrentTableSortOrder(int hLlJob, StringBuilder pszSortOrderID, int nSortOrderIDLength);

        [DllImport("cmll14.dll", EntryPoint = "LlPrintDbGetRootTableCount", ExactSpelling = true)]
        private static extern int _LlPrintDbGetRootTableCount(int hLlJob);

        [DllImport("cmll14.dll", EntryPoint = "LlGetUsedIdentifiersA", ExactSpelling = true, CharSet = CharSet.Ansi)]
        private static extern int _LlGetUsedIdentifiers(int hLlJob, string pszProjectName, [Out]StringBuilder pszBuffer, int nBufSize);

        [DllImport("cmll14.dll", EntryPoint = "LlDesignerProhibitEditingObjectA", ExactSpelling = true, CharSet=CharSet.Ansi)]
		private static extern int       _LlDesignerProhibitEditingObject(int hLlJob, string pszObject);

        [DllImport("cmll14.dll", EntryPoint = "LlProjectOpenA", ExactSpelling = true)]
        private static extern int       _LlProjectOpen(int hLlJob, int nObjType, string pszProjectName, int nFlags);
        
        [DllImport("cmll14.dll", EntryPoint = "LlProjectSaveA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlProjectSave(int hLlJob, string pszProjectName);
        [DllImport("cmll14.dll", EntryPoint = "LlProjectClose", ExactSpelling = true)]
        private static extern int       _LlProjectClose(int hLlJob);

        [DllImport("cmll14.dll", EntryPoint = "LlDomGetProject", ExactSpelling = true)]
        private static extern int       _LlDomGetProject(int hLlJob, ref int hDomObj);
        [DllImport("cmll14.dll", EntryPoint = "LlDomGetPropertyA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlDomGetProperty(int hDomObj, string pszName, [Out]StringBuilder pszBuffer, int nBufferSize);
        [DllImport("cmll14.dll", EntryPoint = "LlDomSetPropertyA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlDomSetProperty(int hDomObj, string pszName, string pszValue);
        [DllImport("cmll14.dll", EntryPoint = "LlDomGetObjectA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlDomGetObject(int hDomObj, string pszName, ref int hDomSubObj);
        [DllImport("cmll14.dll", EntryPoint = "LlDomGetSubobjectCount", ExactSpelling = true)]
        private static extern int       _LlDomGetSubObjectCount(int hDomObj, ref int nCount);
        [DllImport("cmll14.dll", EntryPoint = "LlDomGetSubobject", ExactSpelling = true)]
        private static extern int       _LlDomGetSubObject(int hDomObj, int nPosition, ref int hDomSubObj);
        [DllImport("cmll14.dll", EntryPoint = "LlDomCreateSubobjectA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlDomCreateSubObject(int hDomObj, int nPosition, string pszType, ref int hDomSubObj);
        [DllImport("cmll14.dll", EntryPoint = "LlDomDeleteSubobject", ExactSpelling = true)]
        private static extern int       _LlDomDeleteSubObject(int hDomObj, int nPosition);

        // Associate a preview control
        [DllImport("cmll14.dll", EntryPoint = "LlAssociatePreviewControl", ExactSpelling = true)]
        private static extern int       _LlAssociatePreviewControl(int hLlJob, IntPtr hWndControl, int nFlags);

        [DllImport("cmll14.dll", EntryPoint = "LlGetErrortextA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int       _LlGetErrortext(int nIndex, StringBuilder pszBuffer, int nBufSize);
        
        [DllImport("cmll14.dll", EntryPoint = "LlDesignerInvokeAction", ExactSpelling = true)]
        private static extern int      _LlDesignerInvokeAction(int hLlJob, int menuId);
        [DllImport("cmll14.dll", EntryPoint = "LlDesignerRefreshWorkspace", ExactSpelling = true)]
        private static extern int      _LlDesignerRefreshWorkspace(int hLlJob);
        [DllImport("cmll14.dll", EntryPoint = "LlDesignerFileOpenA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LlDesignerFileOpen(int hLlJob, string pszFilename, int nFlags);
        [DllImport("cmll14.dll", EntryPoint = "LlDesignerFileSaveA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LlDesignerFileSave(int hLlJob, int nFlags);
        [DllImport("cmll14.dll", EntryPoint = "LlDesignerAddActionA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LlDesignerAddAction(int hLlJob, int nID, int nFlags, string pszMenuText, string pszMenuHierarchy, string pszTooltipText, int nIcon, int lpPtr);
        [DllImport("cmll14.dll", EntryPoint = "LlDesignerSetOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LlDesignerSetOptionString(int hLlJob, int nIndex, string pszBuffer);
        [DllImport("cmll14.dll", EntryPoint = "LlDesignerGetOptionStringA", ExactSpelling = true, CharSet=CharSet.Ansi)]
        private static extern int      _LlDesignerGetOptionString(int hLlJob, int nIndex, [Out] StringBuilder pszBuffer, int nBufSize);            
        #endregion

        #endregion

        #region Background LL methods        
        //*** LL_JOB_OPEN Creates a new print/preview job
        /// <summary>
        /// 	Create a new job and optionally set the language to use.
        /// </summary>
        /// <param name="language"><para>
        /// 		Language of the used resource file</para><para>
        /// 		* The language of the calling program can be determined with GetUserDefaultLangID().
        /// </para>
        /// </param>    
        public void LlJobOpen( int language )
        {
            m_hJob = _LlJobOpen(language);
            // A result of -101 starts a retry with every LlLanguage value, in the order
            // Enum.GetNames returns them (ascending value order). The first result other than -101
            // is kept. The language argument is overwritten during the loop.
            if (-101 == m_hJob)
            {
                foreach(string LL_lang in Enum.GetNames(typeof(LlLanguage)))
                {
                    language = (Int32)(LlLanguage)Enum.Parse(typeof(LlLanguage), LL_lang);
                    m_hJob = _LlJobOpen(language);
                    if (-101 != m_hJob)
                    {
                        break;
                    }
                }
            }
            // Checked once, after any retries, so the value reported is the one from the last
            // language tried.
            LLException.CheckReturn( m_hJob );
        }


        //*** LL_JOB_OPENLCID If the default language of the target system is unknown, a new job with language detection can be created
        /// <summary>
        /// 	Create a new job for the default system language.
        /// </summary>
        /// <param name="LCID"><para>
        ///		Locale-ID of the default language</para><para>
        ///		* The Locale-ID of the system can be determined with GetSystemDefaultLCID().
        /// </para>
        /// </param>
        public void LlJobOpenLCID( int LCID )
        {
            // Only -101 falls back to LlJobOpen(-1). That call tries every LlLanguage value if -1
            // also gives -101.
            m_hJob = _LlJobOpenLCID(LCID);
            if (-101 == m_hJob)
            {
                LlJobOpen( -1 );
            }
        }


        //*** LL_JOB_CLOSE Destroys a print/preview job
        /// <summary>
        /// 	Closes the current Job and frees resources.
        /// </summary>
        public void LlJobClose()
        {
            // The handle is passed as it is, even when it is already -1. Resetting it afterwards
            // keeps Dispose from closing the same job a second time.
            _LlJobClose( m_hJob );
			m_hJob = -1;
        }

        //*** LL_SET_DEBUG Enables or disables debug messages
        /// <summary>
        ///     Enables or disables debug messages.
        /// </summary>
        ///     <param name="onOff">Should the debug mode be enabled or disabled</param>
        public void           LlSetDebug( LlDebug onOff )
        {
            _LlSetDebug( (int )onOff );
        }

        //*** LL_GET_VERSION Queries the version number of List&Label
        /// <summary>
        ///     Queries version number of List&Label.
        /// </summary>
        public int           LlGetVersion( LlVersion cmd )
        {
            return _LlGetVersion( (int )cmd ); 
        }

        //*** LL_DEFINE_FIELD Defines a field reference and a field value
        /// <summary>
        ///     Define a field reference with a field value.
        /// </summary>
        /// <param name="name">Field name</param>
        /// <param name="value">Field value</param>  
        public void LlDefineField            ( string      name, string      value)
        {
            LLException.CheckReturn( _LlDefineField( m_hJob, name, value ) );
        }

        //*** LL_DEFINE_FIELD_EXT Increased functionalty compared to LL_DEFINE_FIELD: Defines a field with some more parameters
        /// <summary>
        ///     Increased functionalty compared to DefineField: Defines a field with more parameters.
        /// </summary>
        /// <param name="name">Field name</param>
        /// <param name="value">Field value</param>
        /// <param name="lPara">Field type - see LL_FIELDTYPE_</param>  
        public void LlDefineFieldExt         ( string      name, string      value, LlFieldType lPara)
        {
			LLException.CheckReturn(_LlDefineFieldExt( m_hJob, name, value, (int )lPara, 0));
		
		}

        /// <summary>
        /// handle version of plain text define field function
        /// </summary>
        /// <param name="name">Name of field to be defined</param>
        /// <param name="value">Value, must be pointer handle to allocated memory (from LlConvertStringToHGlobal)</param>
        /// <param name="lPara"></param>
        public void LlDefineFieldExtHandle(string name, IntPtr value, LlFieldType lPara)
        {
            LLException.CheckReturn(_LlDefineFieldExtHandle(m_hJob, name, value, (int)lPara, 0));
        }

        //*** LL_DEFINE_FIELD_START Activates the assignment of field values
        /// <summary>
        ///     Activates the assignment of field values. Call at this initialization function before you assign field values via LL_DEFINE.
        /// </summary>
        public void LlDefineFieldStart()
        {
             _LlDefineFieldStart( m_hJob ) ;
        }

        //*** LL_DEFINE_VARIABLE Defines a variable reference and a variable value
        /// <summary>
        ///     Define a variable reference with a variable value.
        /// </summary>
        /// <param name="name">Variable name</param>
        /// <param name="value">Variable value</param>
        public void LlDefineVariable         ( string      name, string      value )
        {
            LLException.CheckReturn( _LlDefineVariable( m_hJob, name, value ) );
        }

        //*** LL_DEFINE_VARIABLE_EXT Using variable definition/descriptors 
        /// <summary>
        ///     Define a variable reference and a variable value with some variable definition/descriptors. 
        /// </summary>
        /// <param name="name">Variable name</param>
        /// <param name="value">Variable value</param>
        /// <param name="lPara">Field type - see LL_FIELDTYPE_</param>
        public void LlDefineVariableExt      ( string      name, string      value, LlFieldType lPara)
        {
			LLException.CheckReturn( _LlDefineVariableExt( m_hJob, name, value, (int )lPara, 0 ) );
		}

        /// <summary>
        /// handle version of plain text define field function
        /// </summary>
        /// <param name="name">Name of field to be defined</param>
        /// <param name="value">Value, must be pointer handle to allocated memory (from LlConvertStringToHGlobal)</param>
        /// <param name="lPara">Field type - see LL_FIELDTYPE_</param>
        public void LlDefineVariableExtHandle(string name, IntPtr value, LlFieldType lPara)
        {
            LLException.CheckReturn(_LlDefineVariableExtHandle(m_hJob, name, value, (int)lPara, 0));
        }

        //*** LL_DEFINE_VARIABLE_START Prepare the assignment of variable values
        /// <summary>
        ///     Prepare the assignment of variable values. Call once with the parameter 0 before you call the method LL_DEFINE_VARIABLE.
        /// </summary>
        public void           LlDefineVariableStart()
        {
            _LlDefineVariableStart( m_hJob );
        }

        //*** LL_DEFINE_SUM_VARIABLE Defines a sum variable reference and a sum variable value
        /// <summary>
        ///     Define a sum variable reference with a sum variable value.
        /// </summary>
        /// <param name="name">Variable name</param>
        /// <param name="value">Variable value</param>
        public void           LlDefineSumVariable    ( string      name, string      value)
        {
            LLException.CheckReturn( _LlDefineSumVariable( m_hJob, name, value ) );
        }

        //*** LL_DEFINE_LAYOUT Opens the layout dialog of the LL designer for the specified object
        /// <summary>
        ///      Opens the Report Editor designer for the specified object.
        /// </summary>
        /// <param name="windowHandle">Parent window for the dialog</param>
        /// <param name="pszTitle">Form title</param>
        /// <param name="pszObjName">Name or full path of object</param>
        /// <param name="projectType">Project type</param>
        public void LlDefineLayout           ( IntPtr      windowHandle, string      title, LlProject projectType, string projectFile)
        {
            // The actions, functions and restrictions added below exist only for the duration of
            // the designer call. The finally block removes them whether the designer returns
            // normally or throws.
            try
            {
                // If hosting in a visual studio control, add our items
                if (this.m_Parent != null)
                {
                    // Add our actions
                    int actionId = 10100;
                    // Designer actions get consecutive menu ids starting at 10100, reassigned on
                    // every call in collection order. Three actions get 10100, 10101 and 10102.
                    foreach (DesignerAction action in this.m_Parent.DesignerActions)
                    {
                        action.MenuId = actionId;
                        action.AddAction(this.m_Parent);
                        actionId++;
                    }

                    // Add our functions
                    m_Parent.UpdateLLXBase(true);

                    // Add in our prohibited items
                    if (this.m_Parent.DesignerWorkspace.ProhibitedFunctions.Count > 0)
                    {
                        // An empty name is sent before the entries. With an empty collection no
                        // prohibit call is made at all.
                        m_Parent.Core.LlDesignerProhibitFunction(string.Empty);
                        foreach (string function in this.m_Parent.DesignerWorkspace.ProhibitedFunctions)
                        {
                            m_Parent.Core.LlDesignerProhibitFunction(function);
                        }
                    }

                    if (this.m_Parent.DesignerWorkspace.ReadOnlyObjects.Count > 0)
                    {
                        // Same pattern for read-only objects: an empty name first, then each
                        // entry.
                        m_Parent.Core.LlDesignerProhibitEditingObject(string.Empty);
                        foreach (string readOnly in this.m_Parent.DesignerWorkspace.ReadOnlyObjects)
                        {
                            m_Parent.Core.LlDesignerProhibitEditingObject(readOnly);
                        }
                    }

                    if (this.m_Parent.DesignerWorkspace.ProhibitedActions.Count > 0)
                    {
                        // Same pattern for actions: 0 first, then each prohibited action cast to
                        // its menu id.
                        m_Parent.Core.LlDesignerProhibitAction(0);
                        foreach (LlDesignerAction action in this.m_Parent.DesignerWorkspace.ProhibitedActions)
                        {
                            m_Parent.Core.LlDesignerProhibitAction((int)action);
                        }
                    }
                }

                // windowHandle is passed as given, with no fallback to ParentHandle here.
                LLException.CheckReturn(_LlDefineLayout( m_hJob, windowHandle, title, (int)projectType, projectFile ));
            }
            finally
            {
                // If hosting in a visual studio control, remove our items
                if (this.m_Parent != null)
                {
                    // removed the actions
                    m_Parent.Core.LlDesignerAddAction(0, 0, "", "", "", 0, 0);

                    // remove our functions and fields
                    m_Parent.RemoveLLXBase(true);
                }
            }
        }

        //*** LL_PREVIEW_SET_TEMPPATH Sets path used to store temporary files by the print preview
        /// <summary>
        ///     Sets path where temporary files are stored by Preview GUI.
        /// </summary>
        /// <param name="path">Path</param>
        public void           LlPreviewSetTempPath   ( string      path)
        {
			// TempPath takes the new value before the engine call, so it holds the path even if
			// the call fails.
			TempPath = path;
            LLException.CheckReturn( _LlPreviewSetTempPath( m_hJob, path ) );
        }

        //*** LL_PREVIEW_DELETEFILES Delete temporary files stored by LlPreviewDisplay
        /// <summary>
        ///     Deletes temporary files for the print preview.
        /// </summary>
        /// <param name="Name or full path of object">Name</param>
        /// <param name="path">Path</param>
        public void           LlPreviewDeleteFiles   ( string      projectFile, string      path)
        {
            LLException.CheckReturn( _LlPreviewDeleteFiles( m_hJob, projectFile, path));
        }

        // *** LL_PREVIEW_DISPLAY display a report 
        /// <summary>
        ///     Display a report in the print preview.
        /// </summary>
        /// <param name="Name or full path of object">Name</param>
        /// <param name="path">Path</param>
        /// <param name="hWindow">Parent window for preview window</param>
        public void           LlPreviewDisplay       ( string      projectFile, string      path, IntPtr       windowHandle)
        {
            LLException.CheckReturn( _LlPreviewDisplay( m_hJob, projectFile, path, windowHandle));
        }

        // *** LL_PREVIEW_DISPLAY_EX display a report 
		/// <summary>
		///     Display a report in the print preview with some more parameters.
		/// </summary>
        /// <param name="Name or full path of object">Name</param>
        /// <param name="path">Path</param>
		/// <param name="hWindow">Parent window for preview window</param>
		/// <param name="nOptions">Options for display</param>
		/// <param name="pOptions">Reserved</param>
		public void           LlPreviewDisplayEx     ( string      projectFile, string      path, IntPtr       windowHandle, int  nOptions, int  pOptions)
		{
			LLException.CheckReturn( _LlPreviewDisplayEx( m_hJob, projectFile, path, windowHandle, nOptions, pOptions ) );
		}

        //* print project
        /// <summary>
        ///     Starts printing a project.
        /// </summary>
        public bool LlPrint()
        {
			// If the result is neither 0 nor -998 while a job is active, the job is ended before
			// CheckReturn runs. IsPrinting is therefore already false when an exception reaches
			// the caller.
			int printFieldsReturn = _LlPrint(m_hJob); 
			
			if (printFieldsReturn != 0 && printFieldsReturn!= -998 && m_bPrintingActive)
            {
                // auto end the print job as it has not properly been ended.
                LlPrintEnd(0);
            }
			
			// The false result depends on CheckReturn handing back -998 instead of throwing. A
			// result of 0 returns true, and every other value goes through CheckReturn.
			if (LLException.CheckReturn((int)printFieldsReturn) == -998)
                return false;
            else
                return true;
        }

		/// <summary>
		///     Aborts the current (print) job.
		/// </summary>
		public void LlPrintAbort()
		{
			_LlPrintAbort( m_hJob );
		}

		/// <summary>
		///    Checks if the previously printed line fits along with all following fields.
		/// </summary>
		public bool LlPrintCheckLineFit()
		{
			return(_LlPrintCheckLineFit(m_hJob));
		}

		/// <summary>
		///      Ends the object output started with either LL_PRINT or LL_PRINT_START - no further pages will be defined.
		/// </summary>
        public void LlPrintEnd()
        {
            // Without an active job only the local state is reset, and no native end call is made.
            if (m_bPrintingActive)
            {
                LlPrintEnd(0);
            }

            // Reset the printing flag
            m_bPrintingActive = false;
            // Assigned to the field rather than the property, so m_UsedIdentifiers keeps its
            // contents. They are ignored while the pending name is empty.
            this.m_FileNamePendingPrint = string.Empty;
        }
        //* End printing a project
		/// <summary>
		///      Ends the object output started with either LL_PRINT or LL_PRINT_START - no further pages will be defined.
		/// </summary>
		/// <param name="pages">The number of pages to output.</param>
        public void LlPrintEnd( int pages)
        {
            // The local state is cleared before the native call. The job therefore counts as ended
            // even if _LlPrintEnd fails and CheckReturn throws.
            m_bPrintingActive = false;
            this.m_FileNamePendingPrint = string.Empty;
    
			// If using as part of VS, reset dlgbox mode to normal dialogs
			if (this.m_Parent != null)
			{
				// Counterpart of the UpdateLLXBase(false) calls in LlPrintStart,
				// LlPrintWithBoxStart and LlProjectOpen.
				this.m_Parent.RemoveLLXBase(false);
			}
            LLException.CheckReturn(_LlPrintEnd ( m_hJob, pages));
        }
        //* "advanced" print method
		/// <summary>
		///      Prints a field line and continues until 
		/// </summary>
        public int LlPrintFields()
        {
            // -998 and -996 do not end the job. Any other nonzero result while printing ends it
            // before CheckReturn. The raw code is returned whenever CheckReturn lets it through.
            int printFieldsReturn = _LlPrintFields( m_hJob );
            if (printFieldsReturn != 0 
                && printFieldsReturn != -998
                && printFieldsReturn != -996
                && m_bPrintingActive)
            {
                // auto end the print job as it has not properly been ended.
                LlPrintEnd(0);
            }

            return LLException.CheckReturn(printFieldsReturn);

        }

        //*** LL_PRINT_FIELDSEND Causes LIST&LABEL to exit the table mode
		/// <summary>
		///      Causes List &amp; Label to exit the table mode.
		/// </summary>
        public int LlPrintFieldsEnd()
        {
            // Same auto-end rule as LlPrintFields: only results other than 0, -998 and -996 end an
            // active job.
            int printFieldsReturn = _LlPrintFieldsEnd( m_hJob );
            if (printFieldsReturn != 0 
                && printFieldsReturn != -998
                && printFieldsReturn != -996
                && m_bPrintingActive)
            {
                // auto end the print job as it has not properly been ended.
                LlPrintEnd(0);
            }

            return LLException.CheckReturn(printFieldsReturn);
        }

        //*** LL_PRINT_GET_CURRENT_PAGE Request the current page number
		/// <summary>
		///      Request the current page number.
		/// </summary>
        public int LlPrintGetCurrentPage()
        {
            return _LlPrintGetCurrentPage( m_hJob );  
        }

        //*** LL_PRINT_GET_ITEMS_PER_PAGE Request the number of fields already printed on the current page
		/// <summary>
		///      Request the number of fields already printed on the current page.
		/// </summary>
        public int LlPrintGetItemsPerPage()
        {
            return _LlPrintGetItemsPerPage( m_hJob ); 
        }
        
        //*** LL_PRINT_GET_ITEMS_PER_TABLE Request the number of rows already printed into the current table level
		/// <summary>
		///      Request the number of rows already printed into the current table level.
		/// </summary>
        public int LlPrintGetItemsPerTable()
        {
            return _LlPrintGetItemsPerTable( m_hJob ); 
        }

        //*** LL_PRINT_GET_REMAINING_ITEMS_PER_TABLE Queries the remaining loops for a table level at runtime
		/// <summary>
		///     Queries the remaining loops for a table level at runtime. For the innermost table level, the function LL_PRINT_GETREMAININGITEMSPERPAGE can be used.
		/// </summary>
        public int    LlPrintGetRemainingItemsPerTable( string field)
        {
            return _LlPrintGetRemainingItemsPerTable( m_hJob, field); 
        }
        
        //*** LL_PRINT_GET_OPTION returns information about the pr
		/// <summary>
		///      Returns information about the progress of the printing.
		/// </summary>
        public int LlPrintGetOption( LlPrintOption option)
        {
            return _LlPrintGetOption( m_hJob, (int )option );
        }
        
        //*** LL_PRINT_GET_PRINTER_INFO Retrieves printer and port information from the LL object being printed
		/// <summary>
		///      Retrieves printer and port information from the List &amp; Label object being printed.
		/// </summary>
		/// <param name="printerName">at entry, contains a buffer to receive the printer name, at exit - contains the printer name</param>
		/// <param name="printerPort">at entry, contains a buffer to receive the printer port, at exit - contains the printer port</param>
        public void LlPrintGetPrinterInfo( ref string printerName, ref string printerPort )
        {
            // Both ref arguments must be non-null, because ToString is called on them. Their
            // current text seeds the buffers, which have a capacity of 16384.
            StringBuilder printerNameBuilder = new StringBuilder( printerName.ToString(), m_BufferSize );
            StringBuilder printerPortBuilder = new StringBuilder( printerPort.ToString(), m_BufferSize );

            int toReturn = _LlPrintGetPrinterInfo(m_hJob, printerNameBuilder, printerNameBuilder.Capacity, printerPortBuilder, printerPortBuilder.Capacity);

            // The outputs are written back before the result is checked, so the caller's strings
            // change even when CheckReturn throws.
            printerName = printerNameBuilder.ToString();
            printerPort = printerPortBuilder.ToString();
            LLException.CheckReturn(toReturn);
        }

        //* shows print options dialog
		/// <summary>
		///      Displays a dialog with print options (e.g. number of copies, printer, orientation etc.) to the user.
		/// </summary>
		/// <param name="windowHandle">parent window handle</param>
		/// <param name="text">dialog text</param>
        public void LlPrintOptionsDialog( IntPtr windowHandle, string text )
        {
            // Any nonzero result ends an active job before CheckReturn reports it.
            int printOptionsDiaxReturn = _LlPrintOptionsDialog( m_hJob, windowHandle, text );
            if (printOptionsDiaxReturn != 0 && m_bPrintingActive)
            {
                // auto end the print job as it has not properly been ended.
                LlPrintEnd(0);
            }
            LLException.CheckReturn(printOptionsDiaxReturn );
        }
        //*** LL_PRINT_SELECT_OFFSET_EX 
		/// <summary>
		///      Let the user select the offset for a pre-printed form.
		/// </summary>
        public void LlPrintSelectOffsetEx( IntPtr windowHandle )
        {
            LLException.CheckReturn(_LlPrintSelectOffsetEx( m_hJob, windowHandle ));
        }
        //*** LL_PRINT_SET_BOX_TEXT 
		/// <summary>
		///      Updates text and percentage of the 'Cancel printing progress box.
		/// </summary>
		/// <param name="text">status text</param>
		/// <param name="progressPercentage">Value between 0 and 101</param>
        public void LlPrintSetBoxText( string text, int progressPercentage )
        {
            // Pending window messages are processed before each update, so the application can
            // repaint between progress calls. Other event handlers can run re-entrantly at this
            // point.
            System.Windows.Forms.Application.DoEvents();
            int printSetBoxTextReturn = _LlPrintSetBoxText( m_hJob, text, progressPercentage );
            // Same auto-end rule as the options dialog: any nonzero result ends an active job.
            if (printSetBoxTextReturn != 0 && m_bPrintingActive)
            {
                // auto end the print job as it has not properly been ended.
                LlPrintEnd(0);
            }
            LLException.CheckReturn(printSetBoxTextReturn);
        }
        //*** LL_PRINT_SET_OPTION 
		/// <summary>
		///      Specifies whether the end user may change values in the dialog displayed via LL_PRINT_OPTIONS_DIALOG or LlPrinterSetup.
		/// </summary>
		/// <param name="nIndex">option index</param>
		/// <param name="nValue">option value</param>
        public void LlPrintSetOption(LlPrintOption option, int value)
        {
            LLException.CheckReturn(_LlPrintSetOption(m_hJob, (int)option, value));
        }
        public void LlPrintSetOption(int option, int value)
        {
            LLException.CheckReturn(_LlPrintSetOption(m_hJob, option, value));
        }
        //*** LL_PRINT_UPDATE_BOX 
		/// <summary>
		///      Updates the display of the 'Cancel printing' progress box, which must be enabled by LL_PRINT_WITHBOX_START.
		/// </summary>
        public void LlPrintUpdateBox()
        {
            LLException.CheckReturn( _LlPrintUpdateBox( m_hJob ) );
        }
        // Prints a file in (non) proprietary binary format.
		/// <summary>
		///      Output object for further definition of each field's contents.
		/// </summary>
		/// <param name="projectType">LL_PROJECT_XXX</param>
		/// <param name="projectFile">File name or complete path of project</param>
		/// <param name="printMode">Print mode selection - see LL_PRINTMODE_XX</param>
        public void LlPrintStart(LlProject projectType, string projectFile, LlPrintMode printMode)
        {
			// The parent's extension base is updated before the job starts, and LlPrintEnd removes
			// it again.
			if (this.m_Parent != null)
			{
				this.m_Parent.UpdateLLXBase(false);

			}
            // m_bPrintingActive is set only after CheckReturn has passed, so a failed start leaves
            // IsPrinting false.
            LLException.CheckReturn(_LlPrintStart(m_hJob, (int)projectType, projectFile, (int)printMode, 0));

            this.m_bPrintingActive = true;

            // The used-name caches are reset on every print start, because a name used by one
            // project may be unused in the next.
            m_UsedFieldsCache.Clear();
            m_UsedChartFieldsCache.Clear();
            m_UsedVariablesCache.Clear();
        }

		/// <summary>
		///      Output object with 'Cancel printing' progress box.
		/// </summary>
		/// <param name="nObjType">LL_PROJECT_XXX</param>
		/// <param name="pszObjName">File name or complete path of project</param>
		/// <param name="nPrintOptions">Print options as bit combination - see LL_PRINT_x</param>
		/// <param name="nBoxType">Box type selection - see LL_BOXTYPE_xx</param>
		/// <param name="windowHandle">Parent window handle</param>
		/// <param name="pszTitle">'Cancel printing' dialog title</param>
        public void LlPrintWithBoxStart(LlProject projectType, string projectFile, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string title)
        {
			if (this.m_Parent != null)
			{
				this.m_Parent.UpdateLLXBase(false);

			}
            int printWithBoxStartReturn = _LlPrintWithBoxStart( m_hJob, (int)projectType, projectFile, (int)printMode, (int)boxType, windowHandle, title );
           
            // A failed start clears the pending file name, so the IsXUsed methods stop answering
            // from the identifier list.
            if (printWithBoxStartReturn != 0)
            {
                this.m_FileNamePendingPrint = String.Empty;
            }

            LLException.CheckReturn(printWithBoxStartReturn);

            // As in LlPrintStart, the job counts as active only once the start call has passed
            // CheckReturn.
            this.m_bPrintingActive = true;

            m_UsedFieldsCache.Clear();
            m_UsedChartFieldsCache.Clear();
            m_UsedVariablesCache.Clear();
        }

		/// <summary>
		///      Open printer setup dialog.
		/// </summary>
		/// <param name="windowHandle">Parent window handle</param>
		/// <param name="projectType">Type of project, this determines the extension of the resulting file.</param>
		/// <param name="projectFile">File Name or complete path of project</param>
        public void LlPrinterSetup( IntPtr windowHandle, LlProject projectType, string projectFile)
        {
            LLException.CheckReturn(_LlPrinterSetup( m_hJob, windowHandle, (int )projectType, projectFile ));
        }

		/// <summary>
		///      Select LL project file via GUI file dialog.
		/// </summary>
		/// <param name="windowHandle">Parent window handle</param>
		/// <param name="title">Dialog title</param>
		/// <param name="projectType">Type of project, this determines the default extension of the resulting file.</param>
		/// <param name="projectFile">at entry, contains a buffer with the name of the input file, at exit - contains the user-selected filename/path</param>
        public void LlSelectFileDlgTitleEx( IntPtr windowHandle, string title, LlProject projectType, ref string projectFile )
        {
            // projectFile must be non-null. Its text seeds the buffer the dialog edits, and the
            // result is copied back before CheckReturn.
            StringBuilder sbProjectFile = new StringBuilder(projectFile.ToString(), m_BufferSize);
            int sbFileReturn = _LlSelectFileDlgTitleEx( m_hJob, windowHandle, title, (int)projectType, sbProjectFile, sbProjectFile.Capacity, 0 );
            projectFile = sbProjectFile.ToString();
            LLException.CheckReturn(sbFileReturn);
        }
        
        //*** LL_SETDLGBOXMODE 
		/// <summary>
		///      Set 'Modal/non-modal' dialog mode.
		/// </summary>
		/// <param name="mode">Dialog mode - see LLMODAL_XX</param>
        public void LlSetDlgboxMode( int mode)
        {
            _LlSetDlgboxMode( mode);
        }
        //*** LL_GETDLGBOXMODE 
		/// <summary>
		///      Returns modeless/modal dialog mode.
		/// </summary>
        public int LlGetDlgboxMode()
        {
            return _LlGetDlgboxMode();
        }


		/// <summary>
		///      Parse an expression.
		/// </summary>
		/// <param name="expression">Specifies the expression. The function gets also called if there are no fields/variables available. In this case, NULL should be specified.</param>
		/// <param name="includeFields">Indicates whether function should output loop variables. TRUE - Loops will be output, default is FALSE - Loops will not be output</param>
        public int LlExprParse( string expression, bool includeFields)
        {
            // The raw return is passed on without CheckReturn. Expression handles from here are
            // released with LlExprFree.
            return _LlExprParse( m_hJob, expression, includeFields);
        }
        
        //*** LL_EXPR_TYPE 
		/// <summary>
		///      Returns type of an expression.
		/// </summary>
        public LlExprType LlExprType( int hExpression)
        {
            return (LlExprType) LLException.CheckReturn(_LlExprType( m_hJob, hExpression));
        }
        
        //*** LL_EXPR_ERROR 
		/// <summary>
		///      Returns last error description.
		/// </summary>
        public string LlExprError()
        {
            StringBuilder sbRetVal = new StringBuilder(m_BufferSize);
            _LlExprError( m_hJob, sbRetVal, sbRetVal.Capacity);
            return sbRetVal.ToString();
        }
        //*** LL_EXPR_FREE 
		/// <summary>
		///      Frees the handle of an expression.
		/// </summary>
        public void LlExprFree( int hExpression)
        {
            _LlExprFree( m_hJob, hExpression);
        }
        //*** LL_EXPR_EVALUATE 
		/// <summary>
		///      Evaluates an expression and returns result in the form of a string.
		/// </summary>
		/// <param name="hExpression">handle to expression</param>
        public string LlExprEvaluate( int hExpression)
        {
            StringBuilder sbRetVal = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlExprEvaluate( m_hJob, hExpression, sbRetVal, sbRetVal.Capacity));
            return sbRetVal.ToString();
        }
        //*** LL_EXPR_EVALUATE_VAR 
		/// <summary>
		///      Evaluates an expression and returns result in the same data type as it was defined as.
		/// </summary>
		/// <param name="hExpression">handle to expression</param>
        public object LlExprEvaluateVar( int hExpression)
        {
            // pVar is passed by reference as object, which the marshaller sends as a VARIANT. The
            // engine's result replaces the null.
            object pVar = null;
            LLException.CheckReturn(_LlExprEvaluateVar( m_hJob, hExpression, ref pVar, 0));
            return pVar;
        }


        //*** LL_SETOPTION 
		/// <summary>
		///      Set an option.
		/// </summary>
        public void LlSetOption( int option, int value )
        {
            LLException.CheckReturn(_LlSetOption( m_hJob, option, value ));
        }
        public void LlSetOption( LlOption option, int value)
        {
            LLException.CheckReturn(_LlSetOption( m_hJob, (int)option, value));
        }
        //*** LL_GETOPTION 
		/// <summary>
		///      Request value of an option.
		/// </summary>
        public int LlGetOption( int option )
        {
            // Returned without CheckReturn, so a negative value reaches the caller unchanged. The
            // same holds for the enum overload below.
            return _LlGetOption( m_hJob, option );
        }
        public int LlGetOption(LlOption option)
        {
            return _LlGetOption(m_hJob, (int)option);
        }
        //*** LL_SETOPTIONSTRING 
		/// <summary>
		///      Set a string option.
		/// </summary>
        public void LlSetOptionString( LlOptionString option, string value)
        {
            LLException.CheckReturn(_LlSetOptionString( m_hJob, (int)option, value));
        }
        public void LlSetOptionString( int option, string value)
        {
            LLException.CheckReturn(_LlSetOptionString( m_hJob, option, value));
        }
        //*** LL_GETOPTIONSTRING 
		/// <summary>
		///      Request value of a string option.
		/// </summary>
        public string LlGetOptionString( LlOptionString option)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetOptionString( m_hJob, (int)option, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }
        public string LlGetOptionString( int option)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetOptionString( m_hJob, option, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }
        //*** LL_PRINT_SETOPTIONSTRING 
		/// <summary>
		///      Define a string option to settings for print properties of project.
		/// </summary>
        public void LlPrintSetOptionString( LlPrintOptionString option, string value)
        {
            LLException.CheckReturn(_LlPrintSetOptionString( m_hJob, (int)option, value));
        }
        public void LlPrintSetOptionString( int option, string value)
        {
            LLException.CheckReturn(_LlPrintSetOptionString( m_hJob, option, value));
        }
        //*** LL_PRINT_GETOPTIONSTRING 
		/// <summary>
		///      Get settings for print properties of project set by LlPrintSetOptionString.
		/// </summary>
        public string LlPrintGetOptionString( LlPrintOptionString option)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlPrintGetOptionString( m_hJob, (int)option, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }
        public string LlPrintGetOptionString( int option)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlPrintGetOptionString( m_hJob, option, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        //*** LL_DESIGNER_PROHIBIT_ACTION Prohibits specific actions in Report Editor
		/// <summary>
		///      Prohibits specific actions in Report Editor.
		/// </summary>
        public void LlDesignerProhibitAction(int menuId)
        {
            LLException.CheckReturn(_LlDesignerProhibitAction( m_hJob, menuId ));
        }
        public void LlDesignerProhibitAction(LlDesignerAction action)
        {
            LLException.CheckReturn(_LlDesignerProhibitAction( m_hJob, (int)action ));
        } 

		/// <summary>
		///      Prohibits specific functions in Report Editor.
		/// </summary>
		/// <param name="functionID">list of disabled menu actions</param>
        public void LlDesignerProhibitFunction(string functionID)
        {
                LLException.CheckReturn(_LlDesignerProhibitFunction( m_hJob, functionID));
        }

        //*** LL_PRINT_ENABLE_OBJECT Disables or enables outputting contents of a list object
		/// <summary>
		///      Disables or enables outputting contents of a list object at print time.
		/// </summary>
		/// <param name="enable">enables or disables printing</param>
        public void LlPrintEnableObject( bool enable)
        {
            LlPrintEnableObject(string.Empty, enable);
        }

        /// <summary>
        /// Disables or enables outputting contents of a list object at print time.
        /// </summary>
        /// <param name="objectName">name of object to enable</param>
        /// <param name="enable">enables or disables printing</param>
        public void LlPrintEnableObject(string objectName, bool enable)
        {
            LLException.CheckReturn(_LlPrintEnableObject(m_hJob, objectName, enable));
        }

        /// <summary>
        /// Sets file extensions used for the List &amp; Label file type
        /// </summary>
        /// <param name="projectType">object type</param>
        /// <param name="projectFileExtension"></param>
        /// <param name="printerFileExtension"></param>
        /// <param name="sketchFileExtension"></param>
        public void LlSetFileExtensions(LlProject projectType, string projectFileExtension, string printerFileExtension, string sketchFileExtension)
        {
            LLException.CheckReturn(_LlSetFileExtensions(m_hJob, (int)projectType, projectFileExtension, printerFileExtension, sketchFileExtension));
        }

        /// <summary>
        /// Returns if a given variable is used in the objects being printed. 
        /// </summary>
        /// <returns>true, if variable is to be printed.</returns>
        public bool LlPrintIsVariableUsed(string name)
        {
            // Requires a parent. When variables are not case-sensitive the name is lower-cased
            // with the current culture. LlGetUsedIdentifiers lower-cases its list the same way, so
            // the lookups match.
            if (!m_Parent.VarsCaseSensitive)
            {
                name = name.ToLower();
            }

            // Pre-scan mode: with a pending file name and a non-empty identifier list, the list
            // answers directly. Names ending in '*' skip the list and fall through to the checks
            // below.
            if (FileNamePendingPrint != null && FileNamePendingPrint.Length > 0 && !name.EndsWith("*") && this.m_UsedIdentifiers.Count > 0)
            {
                return this.m_UsedIdentifiers.Contains(name);
            }
            else if (!IsPrinting)
            {
                // Outside a print job every name counts as used.
                return true;
            }

            // Each name reaches the engine once per job, and later calls read the cached bool.
            // Only a native result of exactly 1 counts as used.
            if (!m_UsedVariablesCache.Contains(name))
            {
                bool used = _LlPrintIsVariableUsed(this.m_hJob, name) == 1;

                m_UsedVariablesCache.Add(name, used);
            }

            return (bool)m_UsedVariablesCache[name];
        }

        /// <summary>
        /// Returns if a given field is used in the objects being printed. 
        /// </summary>
        /// <returns>true, if field is to be printed.</returns>
        public bool LlPrintIsFieldUsed(string name)
        {
            // Same rules and order as LlPrintIsVariableUsed, with a separate cache for fields.
            if (!m_Parent.VarsCaseSensitive)
            {
                name = name.ToLower();
            }

            if (FileNamePendingPrint != null && FileNamePendingPrint.Length > 0 && !name.EndsWith("*") && this.m_UsedIdentifiers.Count > 0)
            {
                return this.m_UsedIdentifiers.Contains(name);
            }
            else if (!IsPrinting)
            {
                return true;
            }
            if (!m_UsedFieldsCache.Contains(name))
            {
                bool used = _LlPrintIsFieldUsed(this.m_hJob, name) == 1;

                m_UsedFieldsCache.Add(name, used);
            }

            return (bool)m_UsedFieldsCache[name];
        }

        //*** LL_PRINT_OPTIONS_DIALOG_TITLE displays print dialog
		/// <summary>
		///      Like LL_PRINT_OPTIONS_DIALOG, but specifies a dialog title.
		/// </summary>
        public void LlPrintOptionsDialogTitle( IntPtr windowHandle, string title, string text )
        {
            // Only -99 ends an active job here. In LlPrintOptionsDialog any nonzero result does.
            // Other codes go to CheckReturn while the job stays active.
            int printOptionsDiaxReturn = _LlPrintOptionsDialogTitle( m_hJob, windowHandle, title, text );
            
            if (printOptionsDiaxReturn == -99 && m_bPrintingActive)
            {
                // auto end the print job as it has not properly been ended.
                LlPrintEnd(0);
            }
            LLException.CheckReturn(printOptionsDiaxReturn);
        }

        //*** LL_SET_PRINTER_TO_DEFAULT 
		/// <summary>
		///      Initialize <object>'s printer settings.
		/// </summary>
		/// <param name="projectType">Type of object (LL_PROJECT_XXX)</param>
		/// <param name="projectFile">Filename or complete path of object</param>
        public void LlSetPrinterToDefault( LlProject projectType, string projectFile)
        {
            LLException.CheckReturn(_LlSetPrinterToDefault( m_hJob, (int)projectType, projectFile ) );
        }

        //*** LL_DEFINE_SORTORDER_START 
		/// <summary>
		///      Prepare the definition of sort order items.
		/// </summary>
        public void LlDefineSortOrderStart()
        {
            LLException.CheckReturn(_LlDefineSortOrderStart( m_hJob ));
        }

        //*** LL_DEFINE_SORTORDER 
		/// <summary>
		///      Defines a sort order procedure.
		/// </summary>
		/// <param name="identifier">Identifier of sort order item.</param>
		/// <param name="text">Sort order expression to be evaluated and used for the sort order operation.</param>
        public void LlDefineSortOrder( string identifier, string text)
        {
            LLException.CheckReturn(_LlDefineSortOrder( m_hJob, identifier, text ) );
        }

        //*** LL_PRINT_GET_SORTORDER 
		/// <summary>
		///      Queries the identifier of the selected sort order procedure.
		/// </summary>
        public string LlPrintGetSortOrder()
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlPrintGetSortOrder( m_hJob, sbValue, sbValue.Capacity ));
            return sbValue.ToString();
        }

        //*** LL_ADD_CTL_SUPPORT 
		/// <summary>
		///      Configure built-in preview toolbar buttons.
		/// </summary>
		/// <param name="flags">Bitwise ORed LLCTL_XX constants.</param>
		/// <param name="iniFile">Name or complete path of INI file.</param>
        public void LlAddCtlSupport(IntPtr windowHandle, LlCtlOption flags, string iniFile)
        {
            LLException.CheckReturn(_LlAddCtlSupport( windowHandle, (int)flags, iniFile));
        }

        //*** LL_PRINT_GET_FILTER_EXPRESSION 
		/// <summary>
		///      Queries the filter expression.
		/// </summary>
        public string LlPrintGetFilterExpression()
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlPrintGetFilterExpression( m_hJob, sbValue, sbValue.Capacity ));
            return sbValue.ToString();
        }

        //*** LL_PRINT_WILL_MATCH_FILTER 
		/// <summary>
		///      Queries whether printing conditions have been set.
		/// </summary>
        public bool LlPrintWillMatchFilter()
        {
            // Only a checked result of exactly 1 gives true.
            return (LLException.CheckReturn(_LlPrintWillMatchFilter( m_hJob )) == 1);
        }

        //*** LL_PRINT_DID_MATCH_FILTER 
		/// <summary>
		///      Queries the state of the project.conditional printing.
		/// </summary>
        public bool LlPrintDidMatchFilter()
        {
            // Only a checked result of exactly 1 gives true.
            return (LLException.CheckReturn(_LlPrintDidMatchFilter( m_hJob )) == 1);
        }

        //*** LL_GET_FIELDCONTENTS 
		/// <summary>
		///      Returns the runtime contents of a field
		/// </summary>
        /// <param name="name">Field name</param>
        public string LlGetFieldContents( string name )
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetFieldContents( m_hJob, name, sbValue, sbValue.Capacity ));
            return sbValue.ToString();
        }

        //*** LL_GET_VARIABLE_CONTENTS Queries the runtime contents of a variable
		/// <summary>
		///      Returns the runtime contents of a variable
		/// </summary>
		/// <param name="name">Variable name</param>
        public string LlGetVariableContents( string name)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetVariableContents( m_hJob, name, sbValue, sbValue.Capacity ));
            return sbValue.ToString();
        }
        //*** LL_GET_SUMVARIABLECONTENTS Queries the runtime contents of a sum variable
		/// <summary>
		///      Returns the runtime contents of a sum variable
		/// </summary>
		/// <param name="name">Variable name</param>
        public decimal LlGetSumVariableContents( string name)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetSumVariableContents( m_hJob, name, sbValue, sbValue.Capacity ));
            // Parsed with the current culture. An empty buffer, or text in a different number
            // format, makes decimal.Parse throw FormatException.
            return decimal.Parse(sbValue.ToString());
        }
        //*** LL_GET_USER_VARIABLE_CONTENTS  Queries the runtime contents of a user variable
		/// <summary>
		///      Returns the runtime contents of a user variable
		/// </summary>
		/// <param name="name">Variable name</param>
        public string LlGetUserVariableContents( string name)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetUserVariableContents( m_hJob, name, sbValue, sbValue.Capacity ));
            return sbValue.ToString();
        }

        //* Queries the type of a variable
        /// <summary>
        /// Returns the type of a defined variable
        /// </summary>
        /// <param name="name">Variable to query type of</param>
        public LlFieldType LlGetVariableType( string name )
        {
            // The raw type code goes through CheckReturn before it is cast to LlFieldType.
            int type = _LlGetVariableType( m_hJob, name );
            LLException.CheckReturn(type);
            return (LlFieldType)type;
        }
        //*** LL_GET_FIELDTYPE Queries the type of a field
        /// <summary>
        /// Returns the type of a defined field
        /// </summary>
        /// <param name="name">Field to query type of</param>
        public LlFieldType LlGetFieldType( string name )
        {
            int type = _LlGetFieldType( m_hJob, name );
            LLException.CheckReturn(type);
            return (LlFieldType)type;
        }

        // get layout for lli designer
        //*** LL_PRINT_GET_COLUMN_INFO Queries print column information
		/// <summary>
		///      Returns print column information for the object designed in the lli designer.
		/// </summary>
		/// <param name="objectName">Name of object to get design information for.</param>
		/// <param name="nCol">Column index.</param>
		/// <param name="pCol">LLcolumn structure.</param>
        public int LlPrintGetColumnInfo( string objectName, int nCol, LlColumn pCol )
        {
            return LLException.CheckReturn(_LlPrintGetColumnInfo( m_hJob, objectName,  nCol, pCol ));
	    }
        //*** LL_SET_PRINTER_DEFAULTS_DIR 
		/// <summary>
		///      Specify a directory containing project settings of the project.
		/// </summary>
        public void LlSetPrinterDefaultsDir( string directory)
        {
            LLException.CheckReturn(_LlSetPrinterDefaultsDir( m_hJob, directory));
        }
        //*** LL_CREATE_SKETCH Create sketch file
		/// <summary>
		///      Create sketch file
		/// </summary>
        public void LlCreateSketch(LlProject projectType, string projectFile)
        {
            LLException.CheckReturn(_LlCreateSketch(m_hJob, (int)projectType, projectFile ));
        }

        //*** LL_VIEWER_PROHIBIT_ACTION Prohibit specified action
		/// <summary>
		///      Prohibits specified action.
		/// </summary>
		/// <param name="menuID">Specifies the context menu entry to be prohibited.</param>
        public void LlViewerProhibitAction( int menuID)
        {
            LLException.CheckReturn(_LlViewerProhibitAction( m_hJob, menuID));
        }
        public void LlViewerProhibitAction(LlViewerAction action)
        {
            LLException.CheckReturn(_LlViewerProhibitAction(m_hJob, (int)action));
        }
        //*** LL_PRINT_COPY_PRINTER_CONFIGURATION 
		/// <summary>
		///      Provide printer configuration information for remote processing.
		/// </summary>
        public void LlPrintCopyPrinterConfiguration( string filename, LlPrinterConfiguration function)
        {
            LLException.CheckReturn(_LlPrintCopyPrinterConfiguration( m_hJob, filename, (int)function));
        }
        #endregion

        #region LL Storage System - Job handling functions
        //* open LL storage file
        public int LlStgsysStorageOpen  (string filename, string tempPath, bool readOnly, bool oneJobTranslation)
        {
            // The storage handle is returned once CheckReturn has passed, and is released with
            // LlStgsysStorageClose.
            return LLException.CheckReturn(_LlStgsysStorageOpen(filename, tempPath, readOnly, oneJobTranslation)); 
        }

        //* close LL storage file
        public void LlStgsysStorageClose(int hStg)
        {
            _LlStgsysStorageClose(hStg);  
        }
                                              
        //* create LL storage file
        public int LlStgsysStorageCreate(string filename, string tempPath)
        {
            // No reference device context and no area are passed, and the physical-page argument
            // is always true.
            return LLException.CheckReturn(_LlStgsysStorageCreate(filename, tempPath, IntPtr.Zero, 0, true));
        }

        //* return API version number
        public int LlStgsysGetAPIVersion (int hStg)
        {
            return _LlStgsysGetAPIVersion(hStg);
        }
        
        //* return File version number
        public int LlStgsysGetFileVersion(int hStg)
        {
            return _LlStgsysGetFileVersion(hStg);
        }

        //* return filename of a page
        public string LlStgsysGetFilename(int hStg, int job, int file)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlStgsysGetFilename(hStg, job, file, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        //* return number of jobs in the storage file
        public int LlStgsysGetJobCount(int hStg)
        {
            return _LlStgsysGetJobCount(hStg);
        }
        
        //* select job
        public void LlStgsysSetJob   (int hStg, int job)
        {
            LLException.CheckReturn(_LlStgsysSetJob(hStg, job));
        }

        //* determine page count
        public int LlStgsysGetPageCount(int hStg)
        {
            return _LlStgsysGetPageCount(hStg);
        }

        //* query job option
        public int LlStgsysGetJobOptionValue(int hStg, LlStgsysOption option)
        { 
            return _LlStgsysGetJobOptionValue( hStg, (int)option );
        }
        
        //* query page option
        public int LlStgsysGetPageOptionValue(int hStg, int pageIndex, LlStgsysOption option)
        { 
            return _LlStgsysGetPageOptionValue(hStg, pageIndex, (int)option);
        }

        //* query page option string
        public string LlStgsysGetPageOptionString(int hStg, int pageIndex, LlStgsysOption option)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlStgsysGetPageOptionString(hStg, pageIndex, (int)option, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }
        
        //* set page option string
        public void LlStgsysSetPageOptionString(int hStg, int pageIndex, LlStgsysOption option, string value)
        {
            LLException.CheckReturn(_LlStgsysSetPageOptionString(hStg, pageIndex, (int)option, value));
        }

        //* append LL storage file
        public void LlStgsysAppend (int hStg, int hStgToAppend)
        {
            LLException.CheckReturn(_LlStgsysAppend(hStg, hStgToAppend));
        }

        //* delete job from LL storage
        public void LlStgsysDeleteJob   (int hStg, int jobIndex)
        {
            LLException.CheckReturn(_LlStgsysDeleteJob(hStg, jobIndex));
        }

        //* delete page from LL storage
        public void LlStgsysDeletePage  (int hStg, int pageIndex)
        {
            LLException.CheckReturn(_LlStgsysDeletePage(hStg, pageIndex));
        }
        
        // brought over from win32
        //* LlStgsysGetPageMetafile :  Creates a new Metafile containing the given page
        public int LlStgsysGetPageMetafile  (int hStg, int pageIndex)
        {
            return _LlStgsysGetPageMetafile(hStg, pageIndex);
        }

        //* LlStgsysGetPage :  Creates a new Metafile containing the given page  
        public int LlStgsysGetPageMetafile16  (int hStg, int pageIndex)
        {
            return _LlStgsysGetPageMetafile16(hStg, pageIndex);
        }

        //* LlStgsysDestroyMetafile :  Destroy a Metafile created by LlStgsysGetPageMetafile16 or LlStgsysGetPageMetafile
        public void LlStgsysDestroyMetafile  (int hMF)
        {
            LLException.CheckReturn(_LlStgsysDestroyMetafile(hMF));
        }

        //* Display a page (See LL-doc for detailed information)
        public  void    LlStgsysDrawPage(int hStg,  IntPtr hDC, int hPrnDC, bool askPrinter, RECT rect, int pageIndex, bool fit)
        {
            // copy rectangle to unmanaged memory
            IntPtr pxyRegion = Marshal.AllocHGlobal(16);
            // 16 bytes hold a Win32 RECT of four 32-bit values. The block is freed right after the
            // draw call and before the result is checked, so an error result does not keep it
            // allocated.
            Marshal.StructureToPtr(rect,pxyRegion, false);
            int toReturn = _LlStgsysDrawPage(hStg,  hDC, hPrnDC, askPrinter, (int)pxyRegion, pageIndex, fit, 0);

            Marshal.FreeHGlobal(pxyRegion);
            // end pointer operations
            LLException.CheckReturn(toReturn);
        }

        //* Determine last LL storage error
        public int LlStgsysGetLastError(int hStg)
        {
            return _LlStgsysGetLastError(hStg);
        }

        //* delete all affected files 
        public void LlStgsysDeleteFiles (int hStg)
        {
            LLException.CheckReturn(_LlStgsysDeleteFiles( hStg));
        }

        //* Print 
        public void LlStgsysPrint(int hStg,
                string printerName1, string printerName2,
                int startPageIndex, int endPageIndex,
                int copies, LlStgsysPrintFlag flags,
                string message, System.IntPtr windowHandle)
        {
            LLException.CheckReturn(_LlStgsysPrint(hStg, printerName1, printerName2, startPageIndex, endPageIndex, copies, (int)flags, message, windowHandle));

        }
					
        // similar LlStgsysPrint - one line command
        public void LlStgsysStoragePrint(string filename, string tempPath,
            string printerName1, string printerName2,
            int startPageIndex, int endPageIndex,
            int copies, LlStgsysPrintFlag flags,
            string message, System.IntPtr windowHandle)
        {
            LLException.CheckReturn(_LlStgsysStoragePrint(filename, tempPath, printerName1, printerName2, startPageIndex, endPageIndex, copies, (int)flags, message, windowHandle));
        }

        //* Convert to file 
        public void LlStgsysConvert(int hStg, string destinationFilename, string destinationFormat)
        {
            LLException.CheckReturn(_LlStgsysConvert( hStg, destinationFilename, destinationFormat));
        }

        // ---- E-Mail Stuff ---- //
        public void LsMailConfigurationDialog( IntPtr windowHandle, string subkey, LsMailConfigurationFlags flags, LlLanguage language)
        {
            LLException.CheckReturn(_LsMailConfigurationDialog(windowHandle, subkey, (int)flags, (int)language));
        }

        public int LsMailJobOpen( int language )
        {
            // Same language fallback as LlJobOpen, but the final result is returned without
            // CheckReturn. The caller must test it before using it as a mail job handle.
            int result = _LsMailJobOpen(language);
            if (-101 == result)
            {
                foreach(string LL_lang in Enum.GetNames(typeof(LlLanguage)))
                {
                    language = (Int32)(LlLanguage)Enum.Parse(typeof(LlLanguage), LL_lang);
                    result = _LsMailJobOpen(language);
                    if (-101 != result)
                    {
                        break;
                    }
                }
            }
            return result;
        }

        public void LsMailJobClose( int hMailJob)
        {
            // The result of the close call is ignored.
            _LsMailJobClose(hMailJob);
        }

        public void LsMailSetOptionString( int hMailJob, string option, string value)
        {
            LLException.CheckReturn(_LsMailSetOptionString(hMailJob, option, value));
        }

        public void LsMailSendFile( int hMailJob)
        {
            // The mail dialog's owner is ParentHandle when set, otherwise the active window.
            LLException.CheckReturn(_LsMailSendFile(hMailJob, this.GetActiveWindow()));
        }

        public void LsSetDebug(bool Enable)
        {
            LLException.CheckReturn(_LsSetDebug(Enable ? 1 : 0));
        }

        public void LlDebugOutput(int indent, string value)
        {
            _LlDebugOutput(indent, value);
        }

        public void LlDebugOutput(int indent, object value)
        {
            // value must be non-null, because ToString is called on it.
            _LlDebugOutput(indent, value.ToString());
        }
        public void LlDebugOutput(string value)
        {
            _LlDebugOutput(0, value);
        }

        // output object value to debugger stdout
        public void LlDebugOutput(object value)
        {
            // value must be non-null, because ToString is called on it.
            _LlDebugOutput(0, value.ToString());
        }

        public int LlEnumGetFirstVar(LlFieldType fieldType)
        {
            return _LlEnumGetFirstVar(m_hJob, (int)fieldType);
        }

        public int LlEnumGetFirstField(LlFieldType fieldType)
        {
            return _LlEnumGetFirstField(m_hJob, (int)fieldType);
        }

        public int LlEnumGetNextEntry(int position, LlFieldType fieldType)
        {
            return _LlEnumGetNextEntry(m_hJob, position, (int)fieldType);
        }

        public void LlEnumGetEntry(int position, ref String name, ref String value, ref int handle, ref LlFieldType fieldType)
        {
            // name and value must be non-null. Their current text seeds buffers with a capacity of
            // 16384. handle and fieldType are passed in and replaced by what the engine writes
            // back.
            StringBuilder nameBuilder = new StringBuilder( name.ToString(), m_BufferSize );
            StringBuilder valueBuilder = new StringBuilder( value.ToString(), m_BufferSize );
            int newFieldType = (int)fieldType;
            LLException.CheckReturn(_LlEnumGetEntry(m_hJob, position, nameBuilder, nameBuilder.Capacity, valueBuilder, valueBuilder.Capacity, ref handle, ref newFieldType));

            // The outputs are assigned only after CheckReturn has passed, so the caller's
            // variables stay unchanged when it throws.
            fieldType = (LlFieldType)newFieldType;
            name = nameBuilder.ToString();
            value = valueBuilder.ToString();
        }

        public void LlPrintResetObjectStates()
        {
            LLException.CheckReturn(_LlPrintResetObjectStates(m_hJob));
        }

        public void LlXSetParameter(LlExtensionType extensionType, string extensionName, string name, string value)
        {
            LLException.CheckReturn(_LlXSetParameter(m_hJob, (int)extensionType, extensionName, name, value));
        }

        public string LlXGetParameter(LlExtensionType extensionType, string extensionName, string name)
        {
            StringBuilder valueBuilder = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlXGetParameter(m_hJob, (int)extensionType, extensionName, name, valueBuilder, valueBuilder.Capacity));
            return valueBuilder.ToString();
        }

        // reset project state
        // useful to reset the print project state and force LL to re-read the various print related project settings (e.g. for page width after the designer has been called)
        public void LlPrintResetProjectState()
        {
            LLException.CheckReturn(_LlPrintResetProjectState(m_hJob));
        }

        public void LlDefineChartFieldStart()
        {
            _LlDefineChartFieldStart(m_hJob);
        }

        public void LlDefineChartFieldExt(string name, string value, LlFieldType fieldType)
        {
            LLException.CheckReturn(_LlDefineChartFieldExt(m_hJob, name, value, (int)fieldType, 0));
        }

        public void LlPrintDeclareChartRow(LlDeclareChartRow flags)
        {
            LLException.CheckReturn(_LlPrintDeclareChartRow(m_hJob, (int)flags));
        }

        public int LlPrintGetChartObjectCount(LlGetChartObjectCount type)
        {
            return _LlPrintGetChartObjectCount(m_hJob, (int)type);
        }

        public bool LlPrintIsChartFieldUsed(string name)
        {
            // Same rules and order as LlPrintIsVariableUsed, with a separate cache for chart
            // fields.
            if (!m_Parent.VarsCaseSensitive)
            {
                name = name.ToLower();
            }

            if (FileNamePendingPrint != null && FileNamePendingPrint.Length > 0 && !name.EndsWith("*") && this.m_UsedIdentifiers.Count > 0)
            {
                return this.m_UsedIdentifiers.Contains(name);
            }
            else if (!IsPrinting)
            {
                return true;
            }
            if (!m_UsedChartFieldsCache.Contains(name))
            {
                bool used = _LlPrintIsChartFieldUsed(this.m_hJob, name) == 1;

                m_UsedChartFieldsCache.Add(name, used);
            }

            return (bool)m_UsedChartFieldsCache[name];
        }

        public string LlGetChartFieldContents(string name)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetChartFieldContents(m_hJob, name, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        public int LlEnumGetFirstChartField(int flags)
        {
            return _LlEnumGetFirstChartField(m_hJob, flags);
        }

        #region Printer file settings
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, LlPrinterIndex printerIndex, string printerName, DEVMODE printerSettings)
        {
			int toCheck;
            // With settings, the structure is copied into a block of Marshal.SizeOf bytes that is
            // freed right after the call. Without settings, a zero pointer is passed.
            if (printerSettings != null)
            {
				IntPtr devMode = Marshal.AllocHGlobal(Marshal.SizeOf(printerSettings));
                Marshal.StructureToPtr( printerSettings, devMode, false );
                toCheck = _LlSetPrinterInPrinterFile( m_hJob, (int)projectType, projectFile, (int)printerIndex, printerName, (int)devMode );
                Marshal.FreeHGlobal( devMode );
				}
            else
            {
                toCheck = _LlSetPrinterInPrinterFile( m_hJob, (int)projectType, projectFile, (int)printerIndex, printerName, 0 );
            }

            // -18 gets a dedicated exception with a hint about printer names before the generic
            // check runs.
            if (-18 == toCheck)
            {
                throw new LL_Parameter_Exception("Parameter error - check that printer exists and printer name is spelled correctly. Use the debug mode to determine the exact error.");
            }
            LLException.CheckReturn(toCheck);
        }

        public DEVMODE LlGetPrinterFromPrinterFile(LlProject projectType, string projectFile, LlPrinterIndex printerIndex)
        {
            int nBufferSize = 0;
            int nDevModeBufSize = 0;

            DEVMODE brReturnValue = null;

            // The first call passes null buffers and zero sizes, and the engine reports the sizes
            // it needs through the two ref arguments. The second call then gets buffers of exactly
            // those sizes. The return values of both calls are not checked.
            _LlGetPrinterFromPrinterFile (m_hJob, (int)projectType, projectFile, (int)printerIndex, null, ref nBufferSize, IntPtr.Zero, ref nDevModeBufSize);
            if (nDevModeBufSize <= 0)
            {
                return brReturnValue;
            }

            IntPtr devMode = Marshal.AllocHGlobal(nDevModeBufSize);
            StringBuilder printerBuilder = new StringBuilder(nBufferSize);

            _LlGetPrinterFromPrinterFile(m_hJob, (int)projectType, projectFile, (int)printerIndex, printerBuilder, ref nBufferSize, devMode, ref nDevModeBufSize);

			// The structure is copied out of unmanaged memory before the block is freed. The
			// printer name read into printerBuilder is not returned.
			brReturnValue = (DEVMODE)Marshal.PtrToStructure(devMode, typeof(DEVMODE));

            Marshal.FreeHGlobal( devMode );

            return brReturnValue;
        }
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, LlPrinterIndex printerIndex, string printerName, int printerSettings)
        {
            LLException.CheckReturn(_LlSetPrinterInPrinterFile( m_hJob, (int)projectType, projectFile, (int)printerIndex, printerName, printerSettings ));
        }
  
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, string printerName)
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, LlPrinterIndex.AllPages, printerName);
        }

        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, LlPrinterIndex printerIndex, string printerName)
        {
            LLException.CheckReturn(_LlSetPrinterInPrinterFile( m_hJob, (int)projectType, projectFile, (int)printerIndex, printerName, 0 ));
        }

        public void LlSetPrinterInPrinterFile( LlProject projectType, string projectFile, System.Drawing.Printing.PrinterSettings printerSettings )
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, LlPrinterIndex.AllPages, printerSettings);
        }

        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, System.Drawing.Printing.PrinterSettings printerSettings, System.Drawing.Printing.PageSettings pageSettings)
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, LlPrinterIndex.AllPages, printerSettings, pageSettings);
        }

        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, LlPrinterIndex printerIndex, System.Drawing.Printing.PrinterSettings printerSettings)
        {
            // GetHdevmode returns a global memory handle that the caller owns. It is locked to get
            // a pointer for the call, then unlocked and released with GlobalFree.
            IntPtr devMode = printerSettings.GetHdevmode();
            IntPtr lpDevMode = GlobalLock(devMode);
            try
            {
                LLException.CheckReturn(_LlSetPrinterInPrinterFile( m_hJob, (int)projectType, projectFile, (int)printerIndex, printerSettings.PrinterName, (int)lpDevMode ));
            }
            finally
            {
                GlobalUnlock(devMode);
                GlobalFree(devMode);
            }
        }

        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, LlPrinterIndex printerIndex, System.Drawing.Printing.PrinterSettings printerSettings, System.Drawing.Printing.PageSettings pageSettings)
        {
            // Same sequence as the overload above, but the page settings are merged into the
            // DEVMODE by GetHdevmode(pageSettings) before it is locked.
            IntPtr devMode = printerSettings.GetHdevmode(pageSettings);
            IntPtr lpDevMode = GlobalLock(devMode);
            try
            {
                LLException.CheckReturn(_LlSetPrinterInPrinterFile(m_hJob, (int)projectType, projectFile, (int)printerIndex, printerSettings.PrinterName, (int)lpDevMode));
            }
            finally
            {
                GlobalUnlock(devMode);
                GlobalFree(devMode);
            }
        }

        #endregion

        public void LlSetNotificationCallback(LlCallbackHandler callback)
        {
            // A delegate turned into a native function pointer is not kept alive by the
            // marshaller. The caller must hold a reference to it for as long as the job can call
            // back. Dispose passes null here before it closes the job. The return value of the
            // native call is ignored.
            _LlSetNotificationCallback(m_hJob, callback);
        }

        #region Plain text support

        public int LlRTFCreateObject()
        {
            // Returned without CheckReturn. The object belongs to this job and is released with
            // LlRTFDeleteObject.
            return _LlRTFCreateObject(m_hJob);
        }

        public void LlRTFDeleteObject(Int32 objectInstance)
        {
            _LlRTFDeleteObject(m_hJob, objectInstance);
        }

        public void LlRTFSetText(int objectInstance, string text)
        {
            _LlRTFSetText(m_hJob, objectInstance, text);
        }

        public string LlRTFGetText(Int32 objectInstance, LlRTFTextMode textMode, LlRTFContentMode contentMode)
        {
            Int32 flags = 0;
            // Flag bits: 1 for plain text, 2 for text only. Plain with TextOnly gives 3, and the
            // other modes add nothing.
            if (textMode == LlRTFTextMode.Plain)
            {
                flags = (Int32)1;
            }
            if (contentMode == LlRTFContentMode.TextOnly)
            {
                flags |= (Int32)2;
            }
            return LlRTFGetText(objectInstance, flags);
        }

        public string LlRTFGetText(Int32 objectInstance, Int32 flags)
        {
            // The length is queried with the same flags first. One extra character of capacity
            // leaves room for the terminator, so a 10-character text gets capacity 11. A negative
            // length makes the StringBuilder constructor throw ArgumentOutOfRangeException.
            int textLength = _LlRTFGetTextLength(m_hJob, objectInstance, flags);
            System.Text.StringBuilder sbValue = new StringBuilder(textLength + 1);
            LLException.CheckReturn(_LlRTFGetText(m_hJob, objectInstance, flags, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        public int LlRTFEditObject(int objectInstance, IntPtr windowHandle, IntPtr hDC, LlProject projectType, bool modal)
        {
            // Returned without CheckReturn.
            return _LlRTFEditObject(m_hJob, objectInstance, windowHandle, hDC, (int)projectType, modal);
        }

        public void LlRTFCopyToClipboard(int objectInstance)
        {
            _LlRTFCopyToClipboard(m_hJob, objectInstance);
        }

        public void LlRTFDisplay(int objectInstance, IntPtr hDC, RECT rect, bool restart, IntPtr state)
        {
            // Same 16-byte rectangle copy as in LlStgsysDrawPage. The result of the display call
            // is ignored.
            IntPtr pRC = System.Runtime.InteropServices.Marshal.AllocHGlobal(16);
            System.Runtime.InteropServices.Marshal.StructureToPtr(rect, pRC, false);

            _LlRTFDisplay(m_hJob, objectInstance, hDC, (int)pRC, restart, state);

            System.Runtime.InteropServices.Marshal.FreeHGlobal(pRC);
        }

        public void LlRTFEditorProhibitAction(int objectInstance, int controlID)
        {
            _LlRTFEditorProhibitAction(m_hJob, objectInstance, controlID);
        }

        public void LlRTFEditorProhibitAction(int objectInstance, LlRTFEditorAction action)
        {
            _LlRTFEditorProhibitAction(m_hJob, objectInstance, (int)action);
        }

        #endregion

        public int LlPrintGetRemainingSpacePerTable(string fieldName, int dimension)
        {
            return _LlPrintGetRemainingSpacePerTable(m_hJob, fieldName, dimension);
        }



        #region default project parameters methods

        public void LlSetDefaultProjectParameter(string parameter, string value, LlProjectParameterFlag flags)
        {
            LLException.CheckReturn(_LlSetDefaultProjectParameter(m_hJob, parameter, value, (int)flags));
        }

        public string LlGetDefaultProjectParameter(string parameter, ref LlProjectParameterFlag flags)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            int newFlags = (int)flags;
            LLException.CheckReturn(_LlGetDefaultProjectParameter(m_hJob, parameter, sbValue, sbValue.Capacity, ref newFlags));
            flags = (LlProjectParameterFlag)newFlags;
            return sbValue.ToString();
        }

        #endregion

        #region project parameters methods

        public void LlPrintSetProjectParameter(string parameter, string value, LlProjectParameterFlag flags)
        {
            LLException.CheckReturn(_LlPrintSetProjectParameter(m_hJob, parameter, value, (int)flags));
        }

        public string LlPrintGetProjectParameter(string parameter, bool evaluated, LlProjectParameterFlag flags)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlPrintGetProjectParameter(m_hJob, parameter, evaluated ? 1 : 0, sbValue, sbValue.Capacity, (int)flags));
            return sbValue.ToString();
        }

        #endregion

        #region database binding

        public void LlDbAddTable(string tableName)
        {
            // A null table name sends an empty display name. Otherwise the parent's dictionary
            // supplies it, which requires a parent.
            string displayName = string.Empty;
            if (tableName != null)
            {
                displayName = this.m_Parent.Dictionary.Tables.GetItemDisplayName(tableName);
            }
            
            LLException.CheckReturn(_LlDbAddTable(m_hJob, tableName, displayName));
        }

        public void LlDbSetMasterTable(string tableName)
        {
            LLException.CheckReturn(_LlDbSetMasterTable(m_hJob, tableName));
        }

        public void LlDbAddTableRelation(string tableName, string parentTableName, string relationName)
        {
            // A null relation name sends an empty display name. Otherwise the parent's dictionary
            // supplies it.
            string displayName = string.Empty;
            if (relationName != null)
            {
                displayName = this.m_Parent.Dictionary.Relations.GetItemDisplayName(relationName);
            }
            
            LLException.CheckReturn(_LlDbAddTableRelation(m_hJob, tableName, parentTableName, relationName, displayName));
        }

        internal void LlDbAddTableSortOrder(string tableName, string sortOrderName, string sortOrderDisplayName)
        {
            // A display name from the dictionary replaces the one passed in. The passed name is
            // used only when the dictionary gives an empty string.
            string displayName = string.Empty;
            if (sortOrderName != null)
            {
                displayName = this.m_Parent.Dictionary.SortOrders.GetItemDisplayName(sortOrderName);
            }

            sortOrderDisplayName = displayName.Length > 0 ? displayName : sortOrderDisplayName;
            
            LLException.CheckReturn(_LlDbAddTableSortOrder(m_hJob, tableName, sortOrderName, sortOrderDisplayName));
        }

        public void LlDbAddTableSortOrder(string tableName, string sortOrderName)
        {
            // No fallback display name is passed, so only the dictionary can supply one.
            this.LlDbAddTableSortOrder(tableName, sortOrderName, string.Empty);
        }
        
        public string LlPrintDbGetCurrentTable(bool CompletePath)
        {
            System.Text.StringBuilder sbValue = new StringBuilder(m_BufferSize);

            LLException.CheckReturn(_LlPrintDbGetCurrentTable(m_hJob, sbValue, sbValue.Capacity, CompletePath));
            return sbValue.ToString();
        }


        public string LlPrintDbGetCurrentTable()
        {
            return this.LlPrintDbGetCurrentTable(false);
        }

        public string LlPrintDbGetCurrentTableRelation()
        {
            System.Text.StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlPrintDbGetCurrentTableRelation(m_hJob, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        public string LlPrintDbGetCurrentTableSortOrder()
        {
            System.Text.StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlPrintDbGetCurrentTableSortOrder(m_hJob, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        public int LlPrintDbGetRootTableCount()
        {
            return _LlPrintDbGetRootTableCount(m_hJob);
        }


        public System.Collections.ArrayList LlGetUsedIdentifiers(string projectFile)
        {
            ArrayList identifiers = new ArrayList();
            // Starts with a 32768-character buffer, twice m_BufferSize.
            int bufferSize = 32768;
            StringBuilder sbValue = new StringBuilder(bufferSize);

            int toReturn = _LlGetUsedIdentifiers(m_hJob, projectFile, sbValue, sbValue.Capacity);

            // -44 leads to a size query with a null buffer and a retry at that capacity. Every
            // other result is checked as it is.
            if (toReturn == -44)
            {
                // resize the buffer generically
                bufferSize = _LlGetUsedIdentifiers(m_hJob, projectFile, null, 0);
                // Capacity is set to the reported size, and the same value is passed as the buffer
                // size for the retry.
                sbValue.Capacity = bufferSize;

                LLException.CheckReturn(_LlGetUsedIdentifiers(m_hJob, projectFile, sbValue, sbValue.Capacity));
            }
            else
            {
                LLException.CheckReturn(toReturn);
            }

            string identifiersBuffer = sbValue.ToString();

            if (identifiersBuffer == null || identifiersBuffer.Length == 0)
            {
                return identifiers; 
            }
            else
            {
                // A trailing ';' is dropped so that Split does not add an empty last entry.
                // "Name;City;" becomes the two items "Name" and "City". Empty text returns an
                // empty list before the parent is read.
                if (identifiersBuffer.EndsWith(";"))
                {
                    identifiersBuffer = identifiersBuffer.Substring(0, identifiersBuffer.Length - 1);    
                }
                
                // Lower-cased with the same rule and culture as the names given to the IsXUsed
                // methods, so Contains finds them.
                if (!m_Parent.VarsCaseSensitive)
                {
                    identifiersBuffer = identifiersBuffer.ToLower();
                }

                identifiers.AddRange(identifiersBuffer.Split(';')); 
            }

            return identifiers;
        }

        #endregion

        /// <summary>
        /// Method to prohibit editing of a specified object in the report editor
        /// </summary>
        /// <param name="objectName">name of object to prohibit editing in the report editor</param>
        public void LlDesignerProhibitEditingObject(string objectName)
        {
            LLException.CheckReturn(_LlDesignerProhibitEditingObject (m_hJob, objectName));
        }

        public void LlDlgEditLine(IntPtr handle, ref string formulaText, LlFieldType returnType, string title, bool useFields)
        {
            LlDlgEditLine(handle, ref formulaText, (int)returnType, title, useFields);
        }


        public void LlDlgEditLine(IntPtr handle, ref string formulaText, int returnType, string title, bool useFields)
        {
            // AddVarsToFields is raised to 1 only for the dialog and restored afterwards, before
            // CheckReturn. An error result therefore does not leave the option changed.
            int formerAddVarsToFields = this.LlGetOption(LlOption.AddVarsToFields); 
            
            if (useFields)
            {
                LlSetOption(LlOption.AddVarsToFields, 1);
            }

            // A null formulaText gives an empty buffer. The edited text is written back even when
            // the result signals an error.
            StringBuilder formula = new StringBuilder(formulaText, m_BufferSize);
            int toReturn = _LlDlgEditLineEx( m_hJob, handle, formula, formula.Capacity, returnType, title, useFields, 0);
            if (useFields)
            {
                LlSetOption(LlOption.AddVarsToFields, formerAddVarsToFields);
            }

            formulaText = formula.ToString();
            LLException.CheckReturn(toReturn);
        }

        /// <summary>
		///      Open/create List &amp; Label object (project, sketch or 
		///      printer).
		/// </summary>
		/// <param name="projectType">Type of object (LL_PROJECT_XXX)</param>
		/// <param name="projectFile">File name or complete path of object</param>
		/// <param name="nFlags">Bit combination of open mode constants (LL_OPEN_XXX)</param>
        public int LlProjectOpen(LlProject projectType, string projectFile, int flags)
        {
            // The extension base is updated before the project opens, and LlProjectClose removes
            // it.
            if (this.m_Parent != null)
            {
                this.m_Parent.UpdateLLXBase(false);
            }              
            
            // Runs only with a parent that has a data source. The first branch needs
            // AdvancedDataBinding, a DataSet or DataViewManager, a List project and AutoMasterMode
            // not Off. Every other case falls through to the later branches in order.
            if (this.m_Parent != null && this.m_Parent.DataSource != null)
            {
                // PERFORM auto-definition of variables here        
                if (this.m_Parent.AdvancedDataBinding && (this.m_Parent.DataSource is DataSet || this.m_Parent.DataSource is DataViewManager) && projectType == LlProject.List && this.m_Parent.AutoMasterMode != LlAutoMasterMode.None)
                {   
                    // Pass in data structure
                    this.m_Parent.PassDataStructure();                                                   
                }
                else if (this.m_Parent.AdvancedDataBinding && this.m_Parent.DataSource.GetType().IsGenericType && (this.m_Parent.DataSource.GetType().GetGenericTypeDefinition().Equals(typeof(List<>)) || this.m_Parent.DataSource is System.Collections.IEnumerable))
                {
                    // A generic source is turned into a DataSet built from its first generic type
                    // argument. That DataSet is set as the data source only for PassDataStructure,
                    // then the original object is put back. For List<Customer> the DataSet is
                    // built from Customer.
                    Type toEvaluate = (Type)this.m_Parent.DataSource.GetType().GetGenericArguments().GetValue(0);
                    GenericListHelper genericlist = new GenericListHelper();
                    object oldDataSource = m_Parent.DataSource;
                    DataSet m_GenericListHelperDataset = genericlist.ReturnDatasetFromEnumInterface(this.m_Parent.DataSource as IEnumerable, toEvaluate, this.m_Parent.DataMember);
                    this.m_Parent.DataSource = m_GenericListHelperDataset;
                    this.m_Parent.PassDataStructure();                                                   
                    this.m_Parent.DataSource = oldDataSource;

                }
                else
                {
                    // Fallback: the parent raises its auto-define events. Fields are defined only
                    // for List projects.
                    this.m_Parent.IsAutoDefineMode = true;
                    this.m_Parent.InitDataBinding(true);
                    this.m_Parent.OnAutoDefineVariables(new DefineElementsEventArgs(0, true, 0, false, false));

                    if (projectType == LlProject.List)
                    {
                        this.m_Parent.OnAutoDefineFields(new DefineElementsEventArgs(0, true, 0, false, false));
                    }
                }
            }

            // The raw result is returned once CheckReturn lets it through.
            int toReturn = _LlProjectOpen(this.m_hJob, (int)projectType, projectFile, flags);

            LLException.CheckReturn(toReturn);
            return toReturn;
        }

        public void LlProjectSave(string projectFile)
        {
            int toReturn = _LlProjectSave(this.m_hJob, projectFile);
            LLException.CheckReturn(toReturn);
        }

        public void LlProjectClose()
        {            
            // RemoveLLXBase runs before the result is checked, so the extension base is removed
            // even when closing fails.
            int toReturn = _LlProjectClose(this.m_hJob);

            if (this.m_Parent != null)
            {
                this.m_Parent.RemoveLLXBase(false);       
            }
            LLException.CheckReturn(toReturn);
        }

        internal int LlDomGetProject()
        {
            int newDomObject = 0;
            LLException.CheckReturn( _LlDomGetProject(m_hJob, ref newDomObject) );
            return newDomObject;
        }

        internal string LlDomGetProperty(int domObject, string propertyName)
        {
            StringBuilder sbBuffer = null;
            
            // in order to decrease the number of calls to the LL API, we try a 1kb buffer first and only resize it if it is too small
            sbBuffer = new StringBuilder(1024); 
            // On -44 the needed size is queried with a null buffer and the call is repeated with
            // that capacity. Any other nonzero code goes through CheckReturn, and if CheckReturn
            // returns, the result is an empty string.
            int toReturn = _LlDomGetProperty(domObject, propertyName, sbBuffer, 1024);
            if (toReturn == 0)
            {
                return sbBuffer.ToString();                
            }
            else if (toReturn == -44)
            {
                // resize the buffer generically
                toReturn = _LlDomGetProperty(domObject, propertyName, null, 0);
                sbBuffer.EnsureCapacity(toReturn);

                LLException.CheckReturn( _LlDomGetProperty(domObject, propertyName, sbBuffer, toReturn) );

                return sbBuffer.ToString(); 
            }
            else
            {
                LLException.CheckReturn( toReturn );
            }

            return string.Empty;            
        }

        internal bool ObjectExists(int domObject, string objectName)
        {
            int domSubObj = 0;
            int toReturn = _LlDomGetObject(domObject, objectName, ref domSubObj);
            // Any non-negative result counts as existing, and the sub-object handle is discarded.
            return (toReturn >= 0 ? true : false);
        }
        
        internal bool PropertyExists(int domObject, string propertyName)
        {
            // A zero-length value still counts as present, since only a negative result means
            // absent.
            int toReturn = _LlDomGetProperty(domObject, propertyName, null, 0);
            // returns the length of the property's value
            return (toReturn >= 0 ? true : false);
        }

        internal void LlDomSetProperty(int domObject, string propertyName, string propertyValue)
        {
            LLException.CheckReturn( _LlDomSetProperty(domObject, propertyName, propertyValue) );
        }

        internal int LlDomGetObject(int domObject, string objectName)
        {
            int domSubObj = 0;
            LLException.CheckReturn(_LlDomGetObject(domObject, objectName, ref domSubObj));
            return domSubObj;
        }

        internal int LlDomGetSubObjectCount(int domObject)
        {
            int nCount = 0;
            LLException.CheckReturn(_LlDomGetSubObjectCount(domObject, ref nCount));
            return nCount;
        }

        internal int LlDomGetSubObject(int domObject, int index)
        {
            int domSubObj = 0;
            LLException.CheckReturn(_LlDomGetSubObject(domObject, index, ref domSubObj));
            return domSubObj;
        }

        internal int LlDomCreateSubObject(int domObject, int index, string objectType)
        {
            int domSubObj = 0;
            LLException.CheckReturn(_LlDomCreateSubObject(domObject, index, objectType, ref domSubObj));
            return domSubObj;
        }

        internal void LlDomDeleteSubObject(int domObject, int index)
        {
            LLException.CheckReturn(_LlDomDeleteSubObject(domObject, index));
        }

        /// <summary>
        /// Associates preview controls with the preview tabs and it can be used to associate multiple preview tabs with a single preview control.
        /// </summary>
        /// <param name="controlHandle">Handle to the target control</param>
        /// <param name="flags">Zero for NOT ACTIVATE TAB AFTER ASSOCIATION or LLCTLASSOC_ACTIVATETAB for ACTIVATE</param>
        public void LlAssociatePreviewControl(IntPtr controlHandle, int flags)
        {
            LLException.CheckReturn(_LlAssociatePreviewControl(m_hJob, controlHandle, flags));
        }

        /// <summary>
        /// Retrieves a error description of a List&amp;Label error using the Resources from a language dll.
        /// </summary>
        /// <param name="errorCode">Long or Integer with the error code to retrieve.</param>
        /// <returns></returns>
        public string LlGetErrortext(int errorCode)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlGetErrortext(errorCode, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        #region Designer Integration

        /// <summary>
        /// method to invoke the a designer action on the current print job
        /// </summary>
        /// <param name="menuId">id of menu to invoke</param>
        internal void LlDesignerInvokeAction(int menuId)
        {
            LLException.CheckReturn(_LlDesignerInvokeAction (m_hJob, menuId));
        }

        /// <summary>
        /// Method to refresh the workspace of the LiveDesigner.
        /// </summary>
        internal void LlDesignerRefreshWorkspace()
        {
            LLException.CheckReturn(_LlDesignerRefreshWorkspace(m_hJob));
        }

        /// <summary>
        /// Instructs the LiveDesigner to load the specified project/print/sketch file.
        /// </summary>
        /// <param name="fileName">file to open/load in the designer</param>
        /// <param name="flags">flag indicating load type LL_OPEN_DEFAULT (0x0), LL_OPEN_PROJECT (0x1), LL_OPEN_PRINTER (0x8) </param>
        /// <returns>Returns true if the operation was successful.</returns>
        internal bool LlDesignerFileOpen(string fileName, int flags)
        {
            try
            {
                // Only LL_Expression_Exception becomes false. Other exceptions from CheckReturn
                // reach the caller.
                LLException.CheckReturn(_LlDesignerFileOpen(m_hJob, fileName, flags));
                return true;
            }
            catch (LL_Expression_Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Instructs the LiveDesigner to save the active workspace project.
        /// </summary>
        /// <param name="flags">Flag indicating desired save operation.  Contstants defined as LL_SAVE_xxx where xxx is NORMAL, SAVEAS, EXPORT.</param>
        internal void LlDesignerFileSave(int flags)
        {
            LLException.CheckReturn(_LlDesignerFileSave(m_hJob, flags));            
        }

        /// <summary>
        /// Registers a specific action which will be rendered in the designer for interaction.
        /// </summary>
        /// <param name="actionID">Integer value for a specific action</param>
        /// <param name="flags">Flags defining action behavior (eg. LL_CTLTRANSFER_ACTIONSET or LL_CTLTRANSFER_RESOURCEDLL)</param>
        /// <param name="menuText">Text displayed on context menu.  Ex- Help and Designer Templates </param>
        /// <param name="menuHierarchy">Specific menu level the action is presented at.</param>
        /// <param name="tooltipText">Tooltip for the specified action.  It is displayed at the bottom of the UI.</param>
        /// <param name="iconId">Id of where in the icon list the specified menu item resides, normally an semantic value LL_ICON_HELP or LL_ICON_SQLASSISTANT</param>
        /// <param name="voidPointer">void pointer, never presently used, set to null or 0.</param>
        internal void LlDesignerAddAction(int actionID, int flags, string menuText, string menuHierarchy, string tooltipText, int iconId, int voidPointer)
        {
            LLException.CheckReturn(_LlDesignerAddAction(m_hJob, actionID, flags, menuText, menuHierarchy, tooltipText, iconId, voidPointer));
        }

        /// <summary>
        /// Sets a designer option based on the passed in string.
        /// </summary>
        /// <param name="option">The name of the designer option to set.</param>
        /// <param name="value">The new value of the designer option.</param>
        internal void LlDesignerSetOptionString(int option, string value)
        {
            LLException.CheckReturn(_LlDesignerSetOptionString(m_hJob, option, value));
        }

        /// <summary>
        /// Retrieves a user selection from the Designer UI type window.
        /// </summary>
        /// <param name="option">Reference caller defined integer value to retrieve value selection from.</param>
        /// <returns></returns>
        internal string LlDesignerGetOptionString(int option)
        {
            StringBuilder sbValue = new StringBuilder(m_BufferSize);
            LLException.CheckReturn(_LlDesignerGetOptionString(m_hJob, option, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }

        #endregion

        #region Project Parameters

        /// <summary>
        /// Returns the contents of a LIST&amp;LABEL project property.
        /// </summary>
        /// <param name="projectFile"></param>
        /// <param name="parameter"></param>
        /// <returns></returns>
        public string LlGetProjectParameter(string projectFile, string parameter)
        {
            // A size query with a null buffer comes first. A negative result makes the
            // StringBuilder constructor throw ArgumentOutOfRangeException before CheckReturn sees
            // the code.
            int toReturn = _LlGetProjectParameter(m_hJob, projectFile, parameter, null, 0);
            StringBuilder sbValue = new StringBuilder(toReturn);
            LLException.CheckReturn(_LlGetProjectParameter(m_hJob, projectFile, parameter, sbValue, sbValue.Capacity));
            return sbValue.ToString();
        }
        #endregion

        #region Utility methods
        internal static string LlConvertBLOBToString  (IntPtr start, int size, bool withCompression)
        {
            // Same two-call pattern: the size is queried with a null buffer, then the conversion
            // is repeated into a buffer of that capacity.
            int bufferSize = _LlConvertBLOBToString(start, size, null, 0, withCompression);
            StringBuilder sbBuffer = new StringBuilder(bufferSize);
            LLException.CheckReturn(_LlConvertBLOBToString(start, size, sbBuffer, sbBuffer.Capacity, withCompression));
            return sbBuffer.ToString();
        }
        #endregion
        #endregion

        #region properties

        /// <summary>
        /// Returns the internal Job-Handle used by the component. Important: Property changes if Language property is changed.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Description("Gets the internal Job-Handle used by the component. Important: Property changes if Language property is changed.")]
        public int Handle
        {
            get
            {
                // Changes whenever a job is opened or closed, and is -1 when none is open.
                return this.m_hJob;
            }
        }

        /// <summary>
        /// Returns if the component is currently printing.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Description("Returns if the component is currently printing.")]
        public bool IsPrinting
        {
            get
            {
                // True from a successful print start until LlPrintEnd, including the automatic end
                // after a failing print call.
                return this.m_bPrintingActive;
            }
        }
        #endregion
    }
}
