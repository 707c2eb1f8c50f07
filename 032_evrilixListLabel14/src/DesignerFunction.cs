/*
 * Exposes a user-defined function to the List & Label designer through ILLXFunction, and bundles
 * it with parameter descriptors, event-argument classes and a typed collection. The host asks the
 * component for its name, signature text, group, parameter counts and types, and visibility, all
 * taken from designer-editable properties. CheckSyntax and Execute each wrap their inputs in event
 * args, raise CheckFunctionSyntax or EvaluateFunction, and copy the handler's results back into
 * the out parameters. GetParaValueHint raises ParameterAutoComplete to collect value suggestions.
 * SetOption with option 1 stores the language that GetDescr later uses for type names, and every
 * interface method returns 0.
 */
namespace evrilix.ListLabel14
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Collections;
	using System.Diagnostics;

	[ToolboxItem(false)]
	[DesignTimeVisible(true)]
	[DebuggerDisplay("Custom List & Label Function ( {FunctionName} )")]
	[ToolboxBitmap(typeof(resfinder), "listlabel14.ListLabel.bmp")]
	[CLSCompliant (true)]
	[DefaultEvent("EvaluateFunction")]
	[DefaultProperty("FunctionName")]
	public class DesignerFunction : System.ComponentModel.Component, ILLXFunction
	{
		/// <summary>
		/// Gives each of the four parameter slots a descriptor labelled "Parameter N" with type
		/// All, so Parameter1 to Parameter4 are non-null until a setter replaces them; the result
		/// type also starts as All.
		/// </summary>
		public DesignerFunction()
		{
			m_Parameter1 = new DesignerFunctionParameter("Parameter 1");
			m_Parameter2 = new DesignerFunctionParameter("Parameter 2");
			m_Parameter3 = new DesignerFunctionParameter("Parameter 3");
			m_Parameter4 = new DesignerFunctionParameter("Parameter 4");

			m_ResultType = LlParamType.All;
		}

		// ILLXFunction implementation

		int ILLXFunction.SetLLJob(int hLLJob, int pLLBase)
		{
			// Ignores both the job handle and the base pointer; the component keeps no job state.
			return 0;
		}

		int ILLXFunction.SetOption(int nOption, int nValue)
		{
			// Option 1 is the only option acted on. Its value is cast to LlLanguage and stored in
			// Language, which GetParameterTypeText reads to choose German or English type names.
			// Any other option is ignored.
			if (nOption == 1)
			{
				Language = (LlLanguage)nValue;
			}

			return 0;
		}

		int ILLXFunction.GetOption(int nOption, out int pnValue)
		{
			// Reports 0 for any requested option.
			pnValue = 0;
			return 0;
		}
		int ILLXFunction.GetName(out string pbsName)
		{
			pbsName = FunctionName;

			return 0;
		}
		int ILLXFunction.GetDescr(out string pbsDescr)
		{
			// Builds the signature text. A doubled brace escapes a literal brace, so "{{{0}}}"
			// yields e.g. "{Numeric}". Parameters up to MaximumParameters are appended; those
			// whose position exceeds MinimalParameters are wrapped in square brackets as optional.
			// Example in English with Min=1, Max=3 and types Double, Date, All: param becomes
			// "{Numeric}, [{Date}], [{All}]".
			string resultType = string.Format("{{{0}}}", GetParameterTypeText(ResultType));
			string param = string.Empty;
			if ( this.MaximumParameters >= 1 )
			{
				if ( this.MinimalParameters < 1 )
				{
					param += string.Format("[{{{0}}}]", GetParameterTypeText(Parameter1.Type));
				}
				else
				{
					param += string.Format("{{{0}}}", GetParameterTypeText(Parameter1.Type));
				}
			}
			if ( this.MaximumParameters >= 2 )
			{
				if ( this.MinimalParameters < 2 )
				{
					param += string.Format(", [{{{0}}}]", GetParameterTypeText(Parameter2.Type));
				}
				else 
				{
					param += string.Format(", {{{0}}}", GetParameterTypeText(Parameter2.Type));
				}
			}
			if ( this.MaximumParameters >= 3 )
			{
				if ( this.MinimalParameters < 3 )
				{
					param += string.Format(", [{{{0}}}]", GetParameterTypeText(Parameter3.Type));
				}
				else
				{
					param += string.Format(", {{{0}}}", GetParameterTypeText(Parameter3.Type));
				}
			}
			if ( this.MaximumParameters >= 4 )
			{
				if ( this.MinimalParameters < 4 )
				{
					param += string.Format(", [{{{0}}}]", GetParameterTypeText(Parameter4.Type));
				}
				else
				{
					param += string.Format(", {{{0}}}", GetParameterTypeText(Parameter4.Type));
				}
			}
	
			// Tab-separated fields: name with parameter list, result type, description. Continuing
			// the example with FunctionName "Add", ResultType Double and Description "Sum":
			// "Add({Numeric}, [{Date}], [{All}])\t{Numeric}\tSum".
			pbsDescr = string.Format("{0}({1})\t{2}\t{3}", FunctionName, param, resultType, Description);

			return 0;
		}
		/// <summary>
		/// Maps a parameter type to display text. German is used only when Language equals German;
		/// any other value gives English. The string entry at index 3 has no case of its own and is
		/// reached through default, so any type not listed below shows as "String" or "Text".
		/// </summary>
		protected virtual string GetParameterTypeText(LlParamType type)
		{
			string[] parameterTypes;
			if (Language==LlLanguage.German)
			{
				parameterTypes = new string[]{"Alle", "Numerisch", "Datum", "Text", "Logisch", "Zeichnung", "Barcode"};
			}
			else
			{
				parameterTypes = new string[]{"All","Numeric", "Date", "String", "Bool", "Drawing", "Barcode"};
			}
			switch (type)
			{
				case LlParamType.All:
					return parameterTypes[0];
				case LlParamType.Double:
					return parameterTypes[1];
				case LlParamType.Date:
					return parameterTypes[2];
				case LlParamType.Bool:
					return parameterTypes[4];
				case LlParamType.Drawing:
					return parameterTypes[5];
				case LlParamType.Barcode:
					return parameterTypes[6];
				default:
					return parameterTypes[3];
			}
		}
		int ILLXFunction.GetGroups(out string pbsGroups)
		{
			// Reports a single group, the GroupName value.
			pbsGroups = GroupName;
			return 0;
		}
		int ILLXFunction.GetGroupDescr(string bsGroup, out string pbsDescr)
		{
			// Ignores bsGroup and returns the group name itself as the group's description.
			pbsDescr = GroupName;
			return 0;
		}
		int ILLXFunction.GetParaCount(out int pnMinParas, out int pnMaxParas)
		{
			// Passes the properties through unchecked; a minimum above the maximum is not rejected
			// here.
			pnMinParas = MinimalParameters;
			pnMaxParas = MaximumParameters;
			return 0;
		}
		int ILLXFunction.GetParaTypes(out int pnTypeRes, out int pnTypeArg1, out int pnTypeArg2, out int pnTypeArg3, out int pnTypeArg4)
		{
			// Reports all four parameter types as their integer enum values, even for slots beyond
			// MaximumParameters.
			pnTypeRes = (int)ResultType;
			pnTypeArg1 = (int)Parameter1.Type;
			pnTypeArg2 = (int)Parameter2.Type;
			pnTypeArg3 = (int)Parameter3.Type;
			pnTypeArg4 = (int)Parameter4.Type;
			return 0;
		}
		int ILLXFunction.CheckSyntax(ref string pbsError, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4)
		{
			// The args start valid with empty error text, so without a handler every call passes.
			// A handler may mark the call invalid, set an error text, or change the result type
			// and decimal count.
			CheckFunctionSyntaxEventArgs checkSyntax = new CheckFunctionSyntaxEventArgs(ResultType, pnDecs, nArgs,VarArg1, VarArg2, VarArg3, VarArg4);
			OnCheckFunctionSyntax(checkSyntax);

			// When valid, the error is null and the result type is reported; when invalid,
			// ErrorText is returned and the type is -1. The field type and decimal count are
			// copied in both cases.
			pbsError = checkSyntax.IsValid?null:checkSyntax.ErrorText;
			pnTypeRes = checkSyntax.IsValid ? (int)checkSyntax.ResultType : -1;
			pnTypeResLL = (int)GetLlFieldTypeFromParamType(checkSyntax.ResultType);
			pnDecs = checkSyntax.DecimalPositions;

			return 0;
		}
		int ILLXFunction.Execute(out object pVarRes, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4)
		{
			// The args start with a null ResultValue; the EvaluateFunction handler is expected to
			// fill it in.
			EvaluateFunctionEventArgs evalFunction = new EvaluateFunctionEventArgs(ResultType, pnDecs, nArgs,VarArg1, VarArg2, VarArg3, VarArg4);
			OnEvaluateFunction(evalFunction);

			// The result is always handed back as text from ToString, with null becoming an empty
			// string, while pnTypeRes still reports the handler's ResultType.
			pVarRes = evalFunction.ResultValue==null?string.Empty:evalFunction.ResultValue.ToString();
			pnTypeRes = (int)evalFunction.ResultType;
			pnTypeResLL = (int)GetLlFieldTypeFromParamType(evalFunction.ResultType);
			pnDecs = evalFunction.DecimalPositions;

			return 0;
		}
		/// <summary>
		/// Barcode, Drawing, Bool, Date and Double map to their field types; everything else,
		/// including All, falls through to Text.
		/// </summary>
		protected LlFieldType GetLlFieldTypeFromParamType(LlParamType type)
		{
			if (type==LlParamType.Barcode)
			{
				return LlFieldType.Barcode;
			}
			if (type==LlParamType.Drawing)
			{
				return LlFieldType.Drawing;
			}
			if (type==LlParamType.Bool)
			{
				return LlFieldType.Boolean;
			}
			if (type==LlParamType.Date)
			{
				return LlFieldType.Date;
			}
			if (type==LlParamType.Double)
			{
				return LlFieldType.Numeric;
			}
			return LlFieldType.Text;
		}
		int ILLXFunction.GetVisibleFlag(out bool pbVisible)
		{
			pbVisible = Visible;
			return 0;
		}

		int ILLXFunction.GetParaValueHint(int nPara, out string pbsHint, out string pbsTabbedList)
		{
			pbsHint = string.Empty;
			// nPara is zero-based: 0 to 3 select the descriptions of Parameter1 to Parameter4.
			// Outside that range the hint stays empty, but the autocomplete event is still raised
			// with that index.
			if (nPara >= 0 && nPara <= 3 )
			{
				string[] parameterDesc = {Parameter1.Description, Parameter2.Description, Parameter3.Description, Parameter4.Description };
				pbsHint = parameterDesc[nPara];
			}
			ParameterAutoCompleteEventArgs autoComplete = new ParameterAutoCompleteEventArgs(nPara);
			OnParameterAutoComplete(autoComplete);
			// ArrayList.Adapter wraps the IList so ToArray(typeof(string)) can copy it into a
			// string array, which is then joined with tabs. An empty list gives an empty string.
			pbsTabbedList = string.Join("\t", (string[])ArrayList.Adapter(autoComplete.Values).ToArray(typeof(string)));

			return 0;
		}

		private DesignerFunctionParameter m_Parameter1;
		private DesignerFunctionParameter m_Parameter2;
		private DesignerFunctionParameter m_Parameter3;
		private DesignerFunctionParameter m_Parameter4;
		private string m_FunctionName = string.Empty;
		private string m_Description = string.Empty;
		private string m_GroupName = string.Empty;
		private bool m_Visible = true;
		private int m_MinimalParameters;
		private int m_MaximumParameters;
		private LlParamType m_ResultType;

		/// <summary>
		/// Zero-initialised by default until SetOption(1) assigns it; being protected, subclasses
		/// can also set it.
		/// </summary>
		protected LlLanguage Language;
		[Category("Designer")]
		[Description("Name of the designer function")]
		[DefaultValue("")]
		public string FunctionName
		{
			get
			{
				return m_FunctionName;
			}
			set
			{
				m_FunctionName = value;
			}
		}
		[Category("Designer")]
		[Description("Description of the designer function")]
		[DefaultValue("")]
		public string Description
		{
			get
			{
				return m_Description;
			}
			set
			{
				m_Description = value;
			}
		}
		[Category("Designer")]
		[Description("Name of the designer function group")]
		[DefaultValue("")]
		public string GroupName
		{
			get
			{
				return m_GroupName;
			}
			set
			{
				m_GroupName = value;
			}
		}
		[Category("Designer")]
		[Description("Determines whether the function is visible or hidden")]
		[DefaultValue(true)]
		public bool Visible
		{
			get
			{
				return m_Visible;
			}
			set
			{
				m_Visible = value;
			}
		}
		[Category("Parameters")]
		[Description("Minimal count of parameters")]
		[DefaultValue(0)]
		public int MinimalParameters
		{
			get
			{
				return m_MinimalParameters;
			}
			set
			{
				// Accepts 0 to 4 inclusive and throws LL_Parameter_Exception for anything else. No
				// check against MaximumParameters is made.
				if (value < 0 || value > 4)
				{
                    throw new LL_Parameter_Exception("MinimalParameters must be greater or equal than 0 and smaller than 4");
				}
				m_MinimalParameters = value;
			}
		}
		[Category("Parameters")]
		[Description("Maximum count of parameters")]
		[DefaultValue(0)]
		public int MaximumParameters
		{
			get
			{
				return m_MaximumParameters;
			}
			set
			{
				// Same 0 to 4 range check as MinimalParameters, also without cross-checking the
				// minimum.
				if (value < 0 || value > 4)
				{
                    throw new LL_Parameter_Exception("MaximumParameters must be greater or equal than 0 and smaller than 4");
				}
				m_MaximumParameters = value;
			}
		}
		[Category("Parameters")]
		[Description("Type of the result value")]
		[DefaultValue(LlParamType.All)]
		public LlParamType ResultType
		{
			get
			{
				return m_ResultType;
			}
			set
			{
				m_ResultType = value;
			}
		}
		/// <summary>
		/// Content serialization makes the designer write out the descriptor's own properties
		/// instead of replacing the object, and the converter controls how it appears in the
		/// property grid.
		/// </summary>
		[Category("Parameters")]
		[Description("First function parameter")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[TypeConverter(typeof(evrilix.ListLabel14.Design.DesignerFunctionParameterConverter))]
		public DesignerFunctionParameter Parameter1
		{
			get
			{
				return m_Parameter1;
			}
			set
			{
				m_Parameter1 = value;
			}
		}
		[Category("Parameters")]
		[Description("Second function parameter")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[TypeConverter(typeof(evrilix.ListLabel14.Design.DesignerFunctionParameterConverter))]
		public DesignerFunctionParameter Parameter2
		{
			get
			{
				return m_Parameter2;
			}
			set
			{
				m_Parameter2 = value;
			}
		}
		[Category("Parameters")]
		[Description("Third function parameter")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[TypeConverter(typeof(evrilix.ListLabel14.Design.DesignerFunctionParameterConverter))]
		public DesignerFunctionParameter Parameter3
		{
			get
			{
				return m_Parameter3;
			}
			set
			{
				m_Parameter3 = value;
			}
		}
		[Category("Parameters")]
		[Description("Fourth function parameter")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[TypeConverter(typeof(evrilix.ListLabel14.Design.DesignerFunctionParameterConverter))]
		public DesignerFunctionParameter Parameter4
		{
			get
			{
				return m_Parameter4;
			}
			set
			{
				m_Parameter4 = value;
			}
		}
		[Browsable(true)]
		[Description("Event to evaluate the custom designer functions")]
		public event EvaluateFunctionHandler EvaluateFunction;
		protected virtual void OnEvaluateFunction(EvaluateFunctionEventArgs e)
		{
			// Raised only when a handler is attached. With none, Execute returns an empty-string
			// result, the configured ResultType and the incoming decimal count.
			if (EvaluateFunction != null)
			{
				EvaluateFunction(this, e);
			}
		}
		[Browsable(true)]
		[Description("Syntax check before evaluating the custom designer functions")]
		public event CheckFunctionSyntaxHandler CheckFunctionSyntax;
		protected virtual void OnCheckFunctionSyntax(CheckFunctionSyntaxEventArgs e)
		{
			// With no handler attached, the args keep IsValid true, so every syntax check
			// succeeds.
			if (CheckFunctionSyntax != null)
			{
				CheckFunctionSyntax(this, e);
			}
		}
		[Browsable(true)]
		[Description("Provide auto complete values for function parameters")]
		public event ParameterAutoCompleteHandler ParameterAutoComplete;
		protected virtual void OnParameterAutoComplete(ParameterAutoCompleteEventArgs e)
		{
			// With no handler attached, the suggestion list stays empty.
			if (ParameterAutoComplete != null)
			{
				ParameterAutoComplete(this, e);
			}
		}
	}
	/// <summary>
	/// Holds a parameter's type and hint text. The parameterless constructor uses type All with an
	/// empty description; the other constructor sets the description.
	/// </summary>
	public class DesignerFunctionParameter
	{
		public DesignerFunctionParameter()
		{
			m_Type = LlParamType.All;
			m_Description = string.Empty;
		}
		public DesignerFunctionParameter(string description)
		{
			m_Type = LlParamType.All;
			m_Description = description;
		}
		private LlParamType m_Type;
		private string m_Description;
		[Description("Type of the parameter")]
		[DefaultValue(LlParamType.All)]
		public LlParamType Type
		{
			get
			{
				return m_Type;
			}
			set
			{
				m_Type = value;
			}
		}
		[Description("Description of the parameter")]
		[DefaultValue("")]
		public string Description
		{
			get
			{
				return m_Description;
			}
			set
			{
				m_Description = value;
			}
		}
	}
	/// <summary>
	/// Event data for Execute: the host's arguments are read-only, while ResultValue, ResultType
	/// and DecimalPositions are writable outputs that Execute copies back. Parameters holds the
	/// host's argument count, which tells how many of Parameter1 to Parameter4 were supplied.
	/// </summary>
	public class EvaluateFunctionEventArgs : EventArgs
	{
		private object _ResultValue;
		private LlParamType _ResultType;
		private int _DecimalPositions;

		private int _Parameters;
		private object _Parameter1;
		private object _Parameter2;
		private object _Parameter3;
		private object _Parameter4;

		public EvaluateFunctionEventArgs(LlParamType resultType, int decimalPositions, int parameters, object parameter1, object parameter2, object parameter3, object parameter4)
		{
			_ResultType=resultType;
			_DecimalPositions = decimalPositions;
			_Parameters = parameters;
			_Parameter1 = parameter1;
			_Parameter2 = parameter2;
			_Parameter3 = parameter3;
			_Parameter4 = parameter4;
		}
		public object ResultValue
		{
			get
			{
				return _ResultValue;
			}
			set
			{
				_ResultValue=value;
			}
		}
		public LlParamType ResultType
		{
			get
			{
				return _ResultType;
			}
			set
			{
				_ResultType=value;
			}
		}
		public int DecimalPositions
		{
			get
			{
				return _DecimalPositions;
			}
			set
			{
				_DecimalPositions = value;
			}
		}

		public int Parameters
		{
			get
			{
				return _Parameters;
			}
		}
		public object Parameter1
		{
			get
			{
				return _Parameter1;
			}
		}
		public object Parameter2
		{
			get
			{
				return _Parameter2;
			}
		}
		public object Parameter3
		{
			get
			{
				return _Parameter3;
			}
		}
		public object Parameter4
		{
			get
			{
				return _Parameter4;
			}
		}
	}

	/// <summary>
	/// Event data for CheckSyntax: it carries the same inputs as evaluation and starts as IsValid
	/// true with empty ErrorText. A handler reports problems by clearing IsValid and setting
	/// ErrorText.
	/// </summary>
	public class CheckFunctionSyntaxEventArgs : EventArgs
	{
		private bool _IsValid;
		private string _ErrorText;
		private LlParamType _ResultType;
		private int _DecimalPositions;

		private int _Parameters;
		private object _Parameter1;
		private object _Parameter2;
		private object _Parameter3;
		private object _Parameter4;

		public CheckFunctionSyntaxEventArgs(LlParamType resultType, int decimalPositions, int parameters, object parameter1, object parameter2, object parameter3, object parameter4)
		{
			_IsValid = true;
			_ErrorText = string.Empty;
			_ResultType=resultType;
			_DecimalPositions = decimalPositions;
			_Parameters = parameters;
			_Parameter1 = parameter1;
			_Parameter2 = parameter2;
			_Parameter3 = parameter3;
			_Parameter4 = parameter4;
		}
		public bool IsValid
		{
			get
			{
				return _IsValid;
			}
			set
			{
				_IsValid=value;
			}
		}
		public string ErrorText
		{
			get
			{
				return _ErrorText;
			}
			set
			{
				_ErrorText=value;
			}
		}
		public LlParamType ResultType
		{
			get
			{
				return _ResultType;
			}
			set
			{
				_ResultType=value;
			}
		}
		public int DecimalPositions
		{
			get
			{
				return _DecimalPositions;
			}
			set
			{
				_DecimalPositions = value;
			}
		}

		public int Parameters
		{
			get
			{
				return _Parameters;
			}
		}
		public object Parameter1
		{
			get
			{
				return _Parameter1;
			}
		}
		public object Parameter2
		{
			get
			{
				return _Parameter2;
			}
		}
		public object Parameter3
		{
			get
			{
				return _Parameter3;
			}
		}
		public object Parameter4
		{
			get
			{
				return _Parameter4;
			}
		}
	}
	/// <summary>
	/// ParameterIndex is the zero-based nPara from GetParaValueHint. Values is a StringCollection
	/// exposed as IList, and its entries become the tab-joined suggestion list.
	/// </summary>
	public class ParameterAutoCompleteEventArgs : EventArgs
	{
		private int _ParameterIndex;
		private IList _Values;

		public ParameterAutoCompleteEventArgs(int parameterIndex)
		{
			_ParameterIndex = parameterIndex;
			_Values = new System.Collections.Specialized.StringCollection();
		}
		public int ParameterIndex
		{
			get
			{
				return _ParameterIndex;
			}
			set
			{
				_ParameterIndex=value;
			}
		}
		public IList Values
		{
			get
			{
				return _Values;
			}
		}
	}
	/// <summary>
	/// Typed wrapper over CollectionBase; the indexer and enumerator cast the stored entries back
	/// to DesignerFunction.
	/// </summary>
	public class DesignerFunctionCollection : CollectionBase
	{
		public DesignerFunction this[int index]
		{
			get
			{
				return ((DesignerFunction)List[index]);
			}
			set
			{
				List[index] = value;
			}
		}

		public int Add(DesignerFunction value)
		{
			return List.Add(value);
		}

		/// <summary>
		/// Adds elements one at a time through Add, in array order.
		/// </summary>
		public void AddRange(DesignerFunction[] value)
		{
			for (int i = 0; i < value.Length; i++)
			{
				Add(value[i]);
			}
		}

		public void AddRange(DesignerFunctionCollection value)
		{
			for (int i = 0; i < value.Count; i++)
			{
				Add(value[i]);
			}
		}

		public bool Contains(DesignerFunction value)
		{
			return List.Contains(value);
		}

		public void CopyTo(DesignerFunction[] array, int index)
		{
			List.CopyTo(array, index);
		}

		public int IndexOf(DesignerFunction value)
		{
			return List.IndexOf(value);
		}

		public void Insert(int index, DesignerFunction value)
		{
			List.Insert(index, value);
		}

		/// <summary>
		/// Returning the typed enumerator lets foreach yield DesignerFunction without a cast.
		/// </summary>
		public DesignerFunctionEnumerator GetEnumerator()
		{
			return new DesignerFunctionEnumerator(this);
		}

		public void Remove(DesignerFunction value)
		{
			List.Remove(value);
		}

		/// <summary>
		/// Wraps CollectionBase's own enumerator. The public and explicit MoveNext and Reset
		/// members all forward to the same inner enumerator, so they share one position.
		/// </summary>
		public class DesignerFunctionEnumerator : System.Collections.IEnumerator
		{
			System.Collections.IEnumerator baseEnumerator;
			System.Collections.IEnumerable temp;

			public DesignerFunctionEnumerator(DesignerFunctionCollection mappings)
			{
				// The cast to IEnumerable reaches CollectionBase's GetEnumerator; calling
				// GetEnumerator on mappings directly would bind to the typed method and construct
				// another wrapper endlessly.
				temp = (System.Collections.IEnumerable)(mappings);
				this.baseEnumerator = temp.GetEnumerator();
			}

			public DesignerFunction Current
			{
				get
				{
					// Casts the inner enumerator's current entry back to DesignerFunction.
					return (DesignerFunction)(baseEnumerator.Current);
				}
			}

			object System.Collections.IEnumerator.Current
			{
				get
				{
					return baseEnumerator.Current;
				}
			}

			public bool MoveNext()
			{
				return baseEnumerator.MoveNext();
			}

			bool System.Collections.IEnumerator.MoveNext()
			{
				return baseEnumerator.MoveNext();
			}

			public void Reset()
			{
				baseEnumerator.Reset();
			}

			void System.Collections.IEnumerator.Reset()
			{
				baseEnumerator.Reset();
			}
		}
	}

}
