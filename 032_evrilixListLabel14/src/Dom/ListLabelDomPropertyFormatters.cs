/*
 * Wraps a field's output formatter node and its typed views.
 * ListLabelDomPropertyOutputFormatterBase holds the FormatterType tag. Each typed subclass passes
 * its own tag, such as "DOUBLE" or "DATETIME", to the base constructor, which writes it to the
 * node when it differs. Every typed property builds its key by prefixing that tag, so
 * CountOfDecimals on a currency formatter reads "CURRENCY.CountOfDecimals". CopyFrom switches the
 * tag before copying when the types differ, and GenerateCode emits code only for formatters whose
 * tag is neither empty nor "GENERIC".
 */
using System;
using System.CodeDom;
using System.Collections;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Base view of a formatter node; the typed subclasses read and write keys prefixed with its
	/// FormatterType.
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterBase : ListLabelDomItem
	{
		#region methods for internal use

		/// <summary>
		/// Used by typed subclasses to retag the node; the current tag is compared first, so an
		/// item already of the requested type is not written to.
		/// </summary>
		internal ListLabelDomPropertyOutputFormatterBase (string formatterType, ListLabelDomItem item)
			: base (item.Parent, item.Handle)
		{
			// For example, wrapping a node tagged "DATE" with the currency constructor finds
			// "DATE" differs from "CURRENCY" and sets the tag to "CURRENCY". A node already tagged
			// "CURRENCY" is left as is.
			if (FormatterType != formatterType)
				FormatterType = formatterType;
		}

		/// <summary>
		/// Wraps the node without touching its tag; ChartTitle uses this form before handing the
		/// wrapper to SafeFormatterCast.
		/// </summary>
		internal ListLabelDomPropertyOutputFormatterBase (ListLabelDomItem item)
			: base (item.Parent, item.Handle)
		{
		}

		#endregion

		#region Code generation

		/// <summary>
		/// Emits code only for a concrete formatter. The declaration of a variable named by
		/// ListLabelCodeDomHelper is added to the method first, so statements that
		/// base.GenerateCode writes under that name come after it.
		/// </summary>
		internal override void GenerateCode (CodeMemberMethod method, string prefix, Hashtable objectNames)
		{
			// An empty tag or "GENERIC" produces no statements at all, not even a declaration.
			if (FormatterType != string.Empty && FormatterType != "GENERIC")
			{
				string objName = ListLabelCodeDomHelper.GetObjectName (this, ref objectNames, true);
				// ToString() of this wrapper supplies the type text of the declaration.
				CodeVariableDeclarationStatement decl = ListLabelCodeDomHelper.DeclareVariables (ToString (), objName, prefix, null);
				method.Statements.Add (decl);
				base.GenerateCode (method, objName, objectNames);
			}
		}
		#endregion

		#region public properties

		#region Scripting properties "DOUBLE", "CURRENCY", "DATE", "TIME",
			// "DATETIME", "PERCENTAGE","", "GENERIC","DEGREE","DATEDIFF","BIGFORMATTER"

		internal string FormatterType
		{
			get
			{
				return GetProperty ("FormatterType");
			}
			set
			{
				// Setting the tag changes the prefix every typed property uses; for example,
				// "PERCENTAGE" makes CountOfDecimals address "PERCENTAGE.CountOfDecimals".
				SetProperty ("FormatterType", value);
			}
		}

		#endregion
		#region Copy functionality

		/// <summary>
		/// When source and this differ in type, copies the source's tag onto this node first. It
		/// then lets the view returned by SafeFormatterCast for this item run CopyFrom against the
		/// source. Otherwise the base copy runs directly.
		/// </summary>
		public override void CopyFrom (ListLabelDomItem source)
		{
			if (! ListLabelDomHelper.ObjectsAreOfEqualType (source, this))
			{
				// The tag is written before SafeFormatterCast is called, so the cast is made from
				// this node already carrying the source's tag.
				FormatterType = (source as ListLabelDomPropertyOutputFormatterBase).FormatterType;
				ListLabelDomPropertyOutputFormatterBase retVal = ListLabelDomHelper.SafeFormatterCast (this);
				// The typed view inherits this same method, so when its type now matches the
				// source it takes the equal-type branch and ends in the base copy.
				retVal.CopyFrom (source);
			}
			else
				base.CopyFrom (source);
		}
		#endregion

		#endregion
	}

	/// <summary>
	/// &lt;para&gt;Provides access to the formatter properties used for inserting Double data in a list or label project field.&lt;/para&gt;
	/// &lt;para&gt;Please see also the &lt;a href=&quot;ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_number.htm&quot;&gt;general output formatter explanation&lt;/a&gt;.&lt;/para&gt;
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterDouble : ListLabelDomPropertyOutputFormatterBase
	{
		#region methods for internal use

		/// <summary>
		/// Public entry for a Double view: it tags the node "DOUBLE" through the internal
		/// constructor.
		/// </summary>
		public ListLabelDomPropertyOutputFormatterDouble (ListLabelDomPropertyOutputFormatterBase item)
			: this ("DOUBLE", item)
		{
		}

		/// <summary>
		/// Lets subclasses such as the currency formatter reuse all Double properties under their
		/// own tag.
		/// </summary>
		internal ListLabelDomPropertyOutputFormatterDouble (string formatterType, ListLabelDomItem item)
			: base (formatterType, item)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties DOUBLE, PERCENTAGE, CURRENCY, DEGREE

		#region CountOfDecimals

		public string CountOfDecimals
		{
			get
			{
				// The key is the tag plus ".CountOfDecimals", for example "DOUBLE.CountOfDecimals"
				// for this class.
				return GetProperty (FormatterType + ".CountOfDecimals");
			}
			set
			{
				SetProperty (FormatterType + ".CountOfDecimals", value);
			}
		}
		#endregion

		#region DecimalSeparatorCharType

		public string DecimalSeparatorCharType
		{
			get
			{
				return GetProperty (FormatterType + ".DecimalSeparatorCharType");
			}
			set
			{
				SetProperty (FormatterType + ".DecimalSeparatorCharType", value);
			}
		}
		#endregion

		#region EmptyStringIfZero

		public string EmptyStringIfZero
		{
			get
			{
				return GetProperty (FormatterType + ".EmptyStringIfZero");
			}
			set
			{
				SetProperty (FormatterType + ".EmptyStringIfZero", value);
			}
		}
		#endregion

		#region ForceZeroBeforeDecimalSeparator

		public string ForceZeroBeforeDecimalSeparator
		{
			get
			{
				return GetProperty (FormatterType + ".ForceZeroBeforeDecimalSeparator");
			}
			set
			{
				SetProperty (FormatterType + ".ForceZeroBeforeDecimalSeparator", value);
			}
		}
		#endregion

		#region NegativeFormatType

		public string NegativeFormatType
		{
			get
			{
				return GetProperty (FormatterType + ".NegativeFormatType");
			}
			set
			{
				SetProperty (FormatterType + ".NegativeFormatType", value);
			}
		}
		#endregion

		#region ThousandsSeparatorCharType

		public string ThousandsSeparatorCharType
		{
			get
			{
				return GetProperty (FormatterType + ".ThousandsSeparatorCharType");
			}
			set
			{
				SetProperty (FormatterType + ".ThousandsSeparatorCharType", value);
			}
		}
		#endregion

		#region ExponentialFormat

		public string ExponentialFormat
		{
			get
			{
				return GetProperty (FormatterType + ".ExponentialFormat");
			}
			set
			{
				SetProperty (FormatterType + ".ExponentialFormat", value);
			}
		}
		#endregion

		#region Unit

		public string Unit
		{
			get
			{
				// Unlike the other keys, Unit is checked with PropertyExists first and reads as an
				// empty string when the prefixed key is absent; the setter has no such check.
				if (! PropertyExists(FormatterType + ".Unit"))
					return string.Empty;
				return GetProperty (FormatterType + ".Unit");
			}
			set
			{
				SetProperty (FormatterType + ".Unit", value);
			}
		}
		#endregion
		#endregion

		#endregion
	}

	/// <summary>
	/// <para>Provides access to the formatter properties used for inserting Currency data in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_number.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterCurrency : ListLabelDomPropertyOutputFormatterDouble
	{
		#region methods for internal use

		/// <summary>
		/// Passes "CURRENCY" through the Double constructor, so every inherited number property
		/// addresses a key prefixed "CURRENCY.".
		/// </summary>
		public ListLabelDomPropertyOutputFormatterCurrency (ListLabelDomPropertyOutputFormatterBase item)
			: base ("CURRENCY", item)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties DOUBLE, PERCENTAGE, CURRENCY, DEGREE

		#region CurrencySymbol

		public string CurrencySymbol
		{
			get
			{
				return GetProperty (FormatterType + ".CurrencySymbol");
			}
			set
			{
				SetProperty (FormatterType + ".CurrencySymbol", value);
			}
		}
		#endregion

		#region PositiveFormatType

		public string PositiveFormatType
		{
			get
			{
				return GetProperty (FormatterType + ".PositiveFormatType");
			}
			set
			{
				SetProperty (FormatterType + ".PositiveFormatType", value);
			}
		}
		#endregion

		#endregion

		#endregion
		#region Internal methods

		#region Unit

		/// <summary>
		/// Hides the inherited Unit with new: it always returns an empty string and discards
		/// writes. Because this hides rather than overrides, a reference typed as the Double
		/// formatter still calls the Double Unit and reads "CURRENCY.Unit".
		/// </summary>
		public new string Unit
		{
			get
			{
				return string.Empty;
			}
			set
			{
			}
		}
		#endregion
		#endregion

	}

	/// <summary>
	/// <para>Provides access to the formatter properties for inserting Date data in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_date.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterDate : ListLabelDomPropertyOutputFormatterBase
	{
		#region methods for internal use

		/// <summary>
		/// Tags the node "DATE"; FormatTemplate and FormatType then address "DATE.FormatTemplate"
		/// and "DATE.FormatType".
		/// </summary>
		public ListLabelDomPropertyOutputFormatterDate (ListLabelDomPropertyOutputFormatterBase item)
			: base ("DATE", item)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties DATE, TIME

		#region FormatTemplate

		public string FormatTemplate
		{
			get
			{
				return GetProperty (FormatterType + ".FormatTemplate");
			}
			set
			{
				SetProperty (FormatterType + ".FormatTemplate", value);
			}
		}
		#endregion

		#region FormatType

		public string FormatType
		{
			get
			{
				return GetProperty (FormatterType + ".FormatType");
			}
			set
			{
				SetProperty (FormatterType + ".FormatType", value);
			}
		}
		#endregion

		#endregion

		#endregion
	}

	/// <summary>
	/// <para>Provides access to the formatter properties for inserting ****.****.*** in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_dateandtime.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyDateTimeFormat : ListLabelDomItem
	{
		#region methods for internal use

		/// <summary>
		/// When built by the date-time formatter, this wraps the sub-object returned for
		/// "DATETIME.Date" or "DATETIME.Time", which is why its keys carry no tag prefix.
		/// </summary>
		public ListLabelDomPropertyDateTimeFormat (ListLabelDomItem item)
			: base (item.Parent, item.Handle)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties DATE, TIME

		#region FormatTemplate

		public string FormatTemplate
		{
			get
			{
				// Unprefixed: reads "FormatTemplate" directly on the wrapped node.
				return GetProperty ("FormatTemplate");
			}
			set
			{
				SetProperty ("FormatTemplate", value);
			}
		}
		#endregion

		#region FormatType

		public string FormatType
		{
			get
			{
				return GetProperty ("FormatType");
			}
			set
			{
				SetProperty ("FormatType", value);
			}
		}
		#endregion

		#endregion

		#endregion
	}

	/// <summary>
	/// <para>Provides access to the formatter properties for inserting Time data in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_time.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterTime : ListLabelDomPropertyOutputFormatterBase
	{
		#region methods for internal use

		/// <summary>
		/// Tags the node "TIME", so its two properties use keys prefixed "TIME.".
		/// </summary>
		public ListLabelDomPropertyOutputFormatterTime (ListLabelDomPropertyOutputFormatterBase item)
			: base ("TIME", item)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties DATE, TIME

		#region FormatTemplate

		public string FormatTemplate
		{
			get
			{
				return GetProperty (FormatterType + ".FormatTemplate");
			}
			set
			{
				SetProperty (FormatterType + ".FormatTemplate", value);
			}
		}
		#endregion

		#region FormatType

		public string FormatType
		{
			get
			{
				return GetProperty (FormatterType + ".FormatType");
			}
			set
			{
				SetProperty (FormatterType + ".FormatType", value);
			}
		}
		#endregion

		#endregion

		#endregion
	}

	/// <summary>
	/// <para>Provides access to the formatter properties for inserting Date data and Time data in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_dateandtime.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterDateTime : ListLabelDomPropertyOutputFormatterBase
	{
		#region methods for internal use

		/// <summary>
		/// Tags the node "DATETIME"; the date and time parts are reached as separate sub-objects,
		/// not as prefixed string keys.
		/// </summary>
		public ListLabelDomPropertyOutputFormatterDateTime (ListLabelDomPropertyOutputFormatterBase item)
			: base ("DATETIME", item)
		{
		}

		#endregion

		#region public properties

		#region Scripting properties DATETIME

		#region Date

		public ListLabelDomPropertyDateTimeFormat Date
		{
			get
			{
				// GetObject is asked for "DATETIME.Date", and the result is wrapped fresh on each
				// read.
				return new ListLabelDomPropertyDateTimeFormat (GetObject (FormatterType + ".Date"));
			}
		}
		#endregion

		#region Time

		public ListLabelDomPropertyDateTimeFormat Time
		{
			get
			{
				return new ListLabelDomPropertyDateTimeFormat (GetObject (FormatterType + ".Time"));
			}
		}
		#endregion

		#region Separator

		public string Separator
		{
			get
			{
				// Separator and TimeAtLeft are plain strings on the formatter node itself, under
				// keys prefixed "DATETIME.".
				return GetProperty (FormatterType + ".Separator");
			}
			set
			{
				SetProperty (FormatterType + ".Separator", value);
			}
		}
		#endregion

		#region TimeAtLeft

		public string TimeAtLeft
		{
			get
			{
				return GetProperty (FormatterType + ".TimeAtLeft");
			}
			set
			{
				SetProperty (FormatterType + ".TimeAtLeft", value);
			}
		}
		#endregion

		#endregion

		#endregion
	}

	/// <summary>
	/// <para>Provides access to the formatter properties for inserting percentage values in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_number.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterPercentage : ListLabelDomPropertyOutputFormatterBase
	{
		#region methods for internal use

		/// <summary>
		/// Derives from the base, not from the Double formatter. It therefore carries its own
		/// copies of the number properties under keys prefixed "PERCENTAGE." and has no Unit
		/// property.
		/// </summary>
		public ListLabelDomPropertyOutputFormatterPercentage (ListLabelDomPropertyOutputFormatterBase item)
			: base ("PERCENTAGE", item)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties DOUBLE, PERCENTAGE, CURRENCY, DEGREE

		#region CountOfDecimals

		public string CountOfDecimals
		{
			get
			{
				// Follows the same key pattern as the Double formatter, giving
				// "PERCENTAGE.CountOfDecimals".
				return GetProperty (FormatterType + ".CountOfDecimals");
			}
			set
			{
				SetProperty (FormatterType + ".CountOfDecimals", value);
			}
		}
		#endregion

		#region DecimalSeparatorCharType

		public string DecimalSeparatorCharType
		{
			get
			{
				return GetProperty (FormatterType + ".DecimalSeparatorCharType");
			}
			set
			{
				SetProperty (FormatterType + ".DecimalSeparatorCharType", value);
			}
		}
		#endregion

		#region EmptyStringIfZero

		public string EmptyStringIfZero
		{
			get
			{
				return GetProperty (FormatterType + ".EmptyStringIfZero");
			}
			set
			{
				SetProperty (FormatterType + ".EmptyStringIfZero", value);
			}
		}
		#endregion

		#region ForceZeroBeforeDecimalSeparator

		public string ForceZeroBeforeDecimalSeparator
		{
			get
			{
				return GetProperty (FormatterType + ".ForceZeroBeforeDecimalSeparator");
			}
			set
			{
				SetProperty (FormatterType + ".ForceZeroBeforeDecimalSeparator", value);
			}
		}
		#endregion

		#region NegativeFormatType

		public string NegativeFormatType
		{
			get
			{
				return GetProperty (FormatterType + ".NegativeFormatType");
			}
			set
			{
				SetProperty (FormatterType + ".NegativeFormatType", value);
			}
		}
		#endregion

		#region ThousandsSeparatorCharType

		public string ThousandsSeparatorCharType
		{
			get
			{
				return GetProperty (FormatterType + ".ThousandsSeparatorCharType");
			}
			set
			{
				SetProperty (FormatterType + ".ThousandsSeparatorCharType", value);
			}
		}
		#endregion

		#endregion

		#endregion
	}

	/// <summary>
	/// <para>Provides access to the formatter properties for inserting angle values in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_angle.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterDegree : ListLabelDomPropertyOutputFormatterBase
	{
		#region methods for internal use

		/// <summary>
		/// Tags the node "DEGREE". It shares three number keys with the Double formatter and adds
		/// FormatType, InputDataType and OmitEmptyParts.
		/// </summary>
		public ListLabelDomPropertyOutputFormatterDegree (ListLabelDomPropertyOutputFormatterBase item)
			: base ("DEGREE", item)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties DOUBLE, PERCENTAGE, CURRENCY, DEGREE

		#region CountOfDecimals

		public string CountOfDecimals
		{
			get
			{
				return GetProperty (FormatterType + ".CountOfDecimals");
			}
			set
			{
				SetProperty (FormatterType + ".CountOfDecimals", value);
			}
		}
		#endregion

		#region DecimalSeparatorCharType

		public string DecimalSeparatorCharType
		{
			get
			{
				return GetProperty (FormatterType + ".DecimalSeparatorCharType");
			}
			set
			{
				SetProperty (FormatterType + ".DecimalSeparatorCharType", value);
			}
		}
		#endregion

		#region EmptyStringIfZero

		public string EmptyStringIfZero
		{
			get
			{
				return GetProperty (FormatterType + ".EmptyStringIfZero");
			}
			set
			{
				SetProperty (FormatterType + ".EmptyStringIfZero", value);
			}
		}
		#endregion
		#endregion

		#region Scripting Properties only DEGREE

		#region FormatType

		public string FormatType
		{
			get
			{
				// With the "DEGREE" tag this reads "DEGREE.FormatType".
				return GetProperty (FormatterType + ".FormatType");
			}
			set
			{
				SetProperty (FormatterType + ".FormatType", value);
			}
		}
		#endregion

		#region InputDataType

		public string InputDataType
		{
			get
			{
				return GetProperty (FormatterType + ".InputDataType");
			}
			set
			{
				SetProperty (FormatterType + ".InputDataType", value);
			}
		}
		#endregion

		#region OmitEmptyParts

		public string OmitEmptyParts
		{
			get
			{
				return GetProperty (FormatterType + ".OmitEmptyParts");
			}
			set
			{
				SetProperty (FormatterType + ".OmitEmptyParts", value);
			}
		}
		#endregion

		#endregion

		#endregion
	}

	/// <summary>
	/// <para>Provides access to the formatter properties for inserting the difference between two dates ("datediff") in a list or label project field.</para>
	/// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_printcalc_datetimediff.htm">general output formatter explanation</a>.</para>
	/// </summary>
	public class ListLabelDomPropertyOutputFormatterDateTimeDiff : ListLabelDomPropertyOutputFormatterBase
	{
		#region methods for internal use

		/// <summary>
		/// Tags the node "DATEDIFF", so its key is prefixed "DATEDIFF.".
		/// </summary>
		public ListLabelDomPropertyOutputFormatterDateTimeDiff (ListLabelDomPropertyOutputFormatterBase item)
			: base ("DATEDIFF", item)
		{
		}

		#endregion

		#region public properties

		#region Scripting Properties only DATEDIFF

		#region FormatType

		public string FormatType
		{
			get
			{
				return GetProperty (FormatterType + ".FormatTemplate");
			}
			set
			{
				SetProperty (FormatterType + ".FormatTemplate", value);
			}
		}
		#endregion

		#endregion

		#endregion
	}
}
