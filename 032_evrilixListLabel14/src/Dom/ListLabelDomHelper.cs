/*
 * Converts the raw string codes held by List & Label DOM objects into typed wrapper objects or
 * LlChartType values, and converts chart types back into those codes. The formatter, chart-engine
 * and button-action casts each read one or three string properties from the given object. A
 * recognised code produces a specialised wrapper built from that object; any other code returns
 * the object unchanged. SafeChartTypeCast and SafeChartEngineCast walk the same ChartType,
 * DataMode and Flat decision tree. AdjustChartDefinitionSettings writes back exactly the
 * combination that this tree decodes to the same chart type.
 */
using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Class with additional helper functions for working with the List &amp; Label DOM.</span>
	/// </summary>
	internal class ListLabelDomHelper
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomHelper"/>.
		/// </summary>
		private ListLabelDomHelper(){}

		/// <summary>
		/// <span class="keyword">Function to safely cast the OutputFormatter.Object into the corresponding ListLabelDom object.</span>
		/// </summary>
		/// <param name="input">Object to cast</param>
		public static ListLabelDomPropertyOutputFormatterBase SafeFormatterCast(ListLabelDomPropertyOutputFormatterBase input)
		{
			// String matching is exact and case-sensitive, so "date" does not match "DATE". Each
			// recognised code wraps the same input in a subclass, so "DATE" yields a
			// ListLabelDomPropertyOutputFormatterDate built from the input.
			switch (input.FormatterType)
			{
				case "DOUBLE":
					return new ListLabelDomPropertyOutputFormatterDouble(input);
				case "CURRENCY":
					return new ListLabelDomPropertyOutputFormatterCurrency(input);
				case "DATE":
					return new ListLabelDomPropertyOutputFormatterDate(input);
				case "TIME":
					return new ListLabelDomPropertyOutputFormatterTime(input);
				case "DATETIME":
					return new ListLabelDomPropertyOutputFormatterDateTime(input);
				case "PERCENTAGE":
					return new ListLabelDomPropertyOutputFormatterPercentage(input);
				case "DEGREE":
					return new ListLabelDomPropertyOutputFormatterDegree(input);
				case "DATEDIFF":
					return new ListLabelDomPropertyOutputFormatterDateTimeDiff(input);
				// An unrecognised code returns the original base instance instead of a new
				// wrapper.
				default:
					return input;
			}
		}

		/// <summary>
		/// <span class="keyword">Function to safely cast the ChartType into the corresponding LlChartType enum value.</span>
		/// </summary>
		/// <param name="input">Object to cast</param>
		public static LlChartType SafeChartTypeCast(ListLabelDomPropertyChartEngineBase input)
		{
			// ChartType chooses the group (pie, bar or line), DataMode chooses the variant and
			// Flat chooses 2D or 3D. For example, "1", "2", "False" takes the bar branch, then the
			// clustered case, then the else branch, giving Bar3DClustered.
			switch (input.ChartType)
			{
				case "0":
					// A pie is produced only for DataMode "0". Any Flat value other than exactly
					// "True", including "False", yields Pie3D.
					if (input.DataMode == "0")
						if (input.Flat == "True")
							return LlChartType.Pie2D;
						else
							return LlChartType.Pie3D;
					// Any other pie DataMode breaks out to the Bar2D fallback below.
					break;
				case "1":
					switch (input.DataMode)
					{
						case "0":
							if (input.Flat == "True")
								return LlChartType.Bar2D;
							else
								return LlChartType.Bar3D;
						case "1":
							// Multi-row bars exist only in 3D, so "1", "1", "True" falls through
							// to the Bar2D fallback.
							if (input.Flat == "False")
								return LlChartType.Bar3DMultiRow;
							break;
						case "2":
							if (input.Flat == "True")
								return LlChartType.Bar2DClustered;
							else
								return LlChartType.Bar3DClustered;
						case "3":
							if (input.Flat == "True")
								return LlChartType.Bar2DStacked;
							else
								return LlChartType.Bar3DStacked;
						case "4":
							if (input.Flat == "True")
								return LlChartType.Bar2DStackedRelative;
							else
								return LlChartType.Bar3DStackedRelative;
					}
					break;
				case "2":
					// The line group has no case for DataMode "2".
					switch (input.DataMode)
					{
						case "0":
							// Line types are produced only when Flat is "True"; any other Flat
							// value breaks out to the fallback.
							if (input.Flat == "True")
								return LlChartType.LineSimple;
							break;
						case "1":
							if (input.Flat == "True")
								return LlChartType.LineMultiRow;
							break;
						case "3":
							if (input.Flat == "True")
								return LlChartType.LineStacked;
							break;
						case "4":
							if (input.Flat == "True")
								return LlChartType.LineStackedRelative;
							break;
					}
					break;
			}
			
			// default value
			return LlChartType.Bar2D;
		}

		/// <summary>
		/// <span class="keyword">Function to safely cast the ChartEngine.Object into the corresponding ListLabelDom object.</span>
		/// </summary>
		/// <param name="input">Object to cast</param>
		public static ListLabelDomPropertyChartEngineBase SafeChartEngineCast(ListLabelDomPropertyChartEngineBase input)
		{
			// This uses the same tree as SafeChartTypeCast, so for each recognised combination the
			// wrapper class matches the LlChartType reported for the same input. Unrecognised
			// combinations return the input itself instead of a Bar2D wrapper.
			switch (input.ChartType)
			{
				case "0":
					if (input.DataMode == "0")
						if (input.Flat == "True")
							return new ListLabelDomPropertyChartEnginePie2D(input);
						else
							return new ListLabelDomPropertyChartEnginePie3D(input);
					break;
				case "1":
					switch (input.DataMode)
					{
						case "0":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineBar2D(input);
							else
								return new ListLabelDomPropertyChartEngineBar3D(input);
						case "1":
							// As in SafeChartTypeCast, a multi-row engine is built only when Flat
							// is "False".
							if (input.Flat == "False")
								return new ListLabelDomPropertyChartEngineBar3DMultiRow(input);
							break;
						case "2":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineBar2DClustered(input);
							else
								return new ListLabelDomPropertyChartEngineBar3DClustered(input);
						case "3":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineBar2DStacked(input);
							else
								return new ListLabelDomPropertyChartEngineBar3DStacked(input);
						case "4":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineBar2DStackedRelative(input);
							else
								return new ListLabelDomPropertyChartEngineBar3DStackedRelative(input);
					}
					break;
				case "2":
					switch (input.DataMode)
					{
						case "0":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineLineSimple(input);
							break;
						case "1":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineLineMultiRow(input);
							break;
						case "3":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineLineStacked(input);
							break;
						case "4":
							if (input.Flat == "True")
								return new ListLabelDomPropertyChartEngineLineStackedRelative(input);
							break;
					}
					break;
			}
			
			// default value
			return input;
		}

		/// <summary>
		/// <span class="keyword">Function to safely cast the InputButton.Action.Object into the corresponding ListLabelDom object.</span>
		/// </summary>
		/// <param name="input">Object to cast</param>
		public static ListLabelDomPropertyInputButtonActionBase SafeButtonActionCast(ListLabelDomPropertyInputButtonActionBase input)
		{
			// Codes "0" to "3" select a specialised action wrapper. Any other code, or none,
			// reaches the return of the unchanged input.
			switch (input.ActionType)
			{
				case "0":
					return new ListLabelDomPropertyInputButtonActionSendTo(input);
				case "1":
					return new ListLabelDomPropertyInputButtonActionSaveAs(input);
				case "2":
					return new ListLabelDomPropertyInputButtonActionHttpPost(input);
				case "3":
					return new ListLabelDomPropertyInputButtonActionLink(input);
			}
			
			// default value
			return input;
		}

		/// <summary>
		/// <span class="keyword">Function to do quick comparison if the specified objects are of equal type.</span>
		/// </summary>
		/// <param name="object1">First object</param>
		/// <param name="object2">Second object</param>
		public static bool ObjectsAreOfEqualType(object object1, object object2)
		{
			// Both arguments must be non-null, because calling GetType on null throws
			// NullReferenceException.
			Type type1 = (Type) object1.GetType();
			Type type2 = (Type) object2.GetType();

			// The comparison is on exact runtime types, so a derived wrapper compared with its
			// base class gives false.
			return type1 == type2;
		}

		/// <summary>
		/// <span class="keyword">Function to adjust the relevant settings of the chart definition when setting the chart type.</span>
		/// </summary>
		/// <param name="chartType">Chart type</param>
		/// <param name="definition">Chart definition which should be changed</param>
		public static void AdjustChartDefinitionSettings(LlChartType chartType, ListLabelDomPropertyChartDefinition definition)
		{
			// This is the inverse of SafeChartTypeCast: it writes the three codes that decode back
			// to the same chart type. For example, Bar3DStacked writes "1", "3", "False", which
			// the decoder maps to Bar3DStacked again. Enum values without a case leave the
			// definition unchanged.
			switch (chartType)
			{
				case LlChartType.Bar2D:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "0";
					definition.ChartEngine.Flat      = "True";
					break;

				case LlChartType.Bar2DClustered:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "2";
					definition.ChartEngine.Flat      = "True";
					break;

				case LlChartType.Bar2DStacked:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "3";
					definition.ChartEngine.Flat      = "True";
					break;

				case LlChartType.Bar2DStackedRelative:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "4";
					definition.ChartEngine.Flat      = "True";
					break;
					
				case LlChartType.Bar3D:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "0";
					definition.ChartEngine.Flat      = "False";
					break;

				case LlChartType.Bar3DClustered:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "2";
					definition.ChartEngine.Flat      = "False";
					break;

				// Flat must be "False" here, because the decoder accepts the multi-row bar only in
				// 3D.
				case LlChartType.Bar3DMultiRow:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "1";
					definition.ChartEngine.Flat      = "False";
					break;

				case LlChartType.Bar3DStacked:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "3";
					definition.ChartEngine.Flat      = "False";
					break;

				case LlChartType.Bar3DStackedRelative:
					definition.ChartEngine.ChartType = "1";
					definition.ChartEngine.DataMode  = "4";
					definition.ChartEngine.Flat      = "False";
					break;

				// Every line type writes Flat "True", the only Flat value for which the decoder
				// returns a line type.
				case LlChartType.LineStacked:
					definition.ChartEngine.ChartType = "2";
					definition.ChartEngine.DataMode  = "3";
					definition.ChartEngine.Flat      = "True";
					break;

				case LlChartType.LineStackedRelative:
					definition.ChartEngine.ChartType = "2";
					definition.ChartEngine.DataMode  = "4";
					definition.ChartEngine.Flat      = "True";
					break;

				case LlChartType.LineMultiRow:
					definition.ChartEngine.ChartType = "2";
					definition.ChartEngine.DataMode  = "1";
					definition.ChartEngine.Flat      = "True";
					break;

				case LlChartType.LineSimple:
					definition.ChartEngine.ChartType = "2";
					definition.ChartEngine.DataMode  = "0";
					definition.ChartEngine.Flat      = "True";
					break;

				// Pie types write DataMode "0", the only DataMode the decoder maps to a pie.
				case LlChartType.Pie2D:
					definition.ChartEngine.ChartType = "0";
					definition.ChartEngine.DataMode  = "0";
					definition.ChartEngine.Flat      = "True";
					break;

				case LlChartType.Pie3D:
					definition.ChartEngine.ChartType = "0";
					definition.ChartEngine.DataMode  = "0";
					definition.ChartEngine.Flat      = "False";
					break;
			}
		}
	};
}
