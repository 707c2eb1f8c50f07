/*
 * Wraps the settings of each chart engine kind as typed properties over a report DOM item, plus
 * the chart row entry that the row collection holds. Each engine class passes a fixed chart type,
 * data mode and flat string to ListLabelDomPropertyChartEngineBase, and every property reads or
 * writes a string value by key through the inherited GetProperty and SetProperty, or wraps a
 * nested object returned by GetObject in a typed class. Nothing is cached here: each read of an
 * axis, filling or gradient property builds a new wrapper. ListLabelDomChartRow either wraps an
 * existing item or creates one in a ListLabelDomCollectionChartRows and inserts itself there.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Web.UI;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Engine with chart type "1", data mode "0" and flat "False"; unlike the other "1" engines it
	/// has one category X axis and an array of value Y axes, with no Z axes.
	/// </summary>
	public class ListLabelDomPropertyChartEngineBar3D : ListLabelDomPropertyChartEngineBase
	{
		/// <summary>
		/// Takes an existing engine, passes it as the DOM item, and fixes the three engine strings,
		/// so callers cannot choose different ones through this constructor.
		/// </summary>
		public ListLabelDomPropertyChartEngineBar3D(ListLabelDomPropertyChartEngineBase item) : this("1", "0", "False", (ListLabelDomItem)item)
		{
		}

    /// <summary>
    /// Forwards all four values unchanged to the base, which lets code in this assembly build the
    /// same wrapper with other engine strings.
    /// </summary>
    internal ListLabelDomPropertyChartEngineBar3D(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    /// <summary>
    /// Builds a fresh wrapper on every read around the object that GetObject returns for "XAxis";
    /// the wrapper holds no value of its own.
    /// </summary>
    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    /// <summary>
    /// Wrapped as an array type, so several value axes can be reached through one property.
    /// </summary>
    public ListLabelDomPropertyValueAxisArray YAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("YAxes"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    /// <summary>
    /// Values pass through as strings under the key of the same name, with no conversion or range
    /// check on either side here; the remaining string properties of this class work the same way.
    /// </summary>
    public string Isotropic
    {
      get
      {
        return GetProperty("Isotropic");
      }
      set
      {
        SetProperty("Isotropic", value);
      }
    }

    public string Perspective
    {
      get
      {
        return GetProperty("Perspective");
      }
      set
      {
        SetProperty("Perspective", value);
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }

    public string XRotation
    {
      get
      {
        return GetProperty("XRotation");
      }
      set
      {
        SetProperty("XRotation", value);
      }
    }

    public string ZRotation
    {
      get
      {
        return GetProperty("ZRotation");
      }
      set
      {
        SetProperty("ZRotation", value);
      }
    }

    public string Orientation
    {
      get
      {
        return GetProperty("Orientation");
      }
      set
      {
        SetProperty("Orientation", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "1", data mode "2" and flat "False"; holds a ZAxes value array and
  /// category X and Y axes, and is the only "1" engine here with ColorMode.
  /// </summary>
  public class ListLabelDomPropertyChartEngineBar3DClustered : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineBar3DClustered(ListLabelDomPropertyChartEngineBase item) : this("1", "2", "False", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineBar3DClustered(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}
    
    /// <summary>
    /// Wraps the object GetObject returns for "ZAxes"; in the clustered, multi-row and stacked
    /// engines the value axes sit under this key rather than under "YAxes".
    /// </summary>
    public ListLabelDomPropertyValueAxisArray ZAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("ZAxes"));
      }
    }

    public ListLabelDomPropertyCategoryAxis YAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("YAxis"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    /// <summary>
    /// Uses the key "ColorMode", while the pie engines map their ColorMode property to
    /// "ColorModePie".
    /// </summary>
    public string ColorMode
    {
      get
      {
        return GetProperty("ColorMode");
      }
      set
      {
        SetProperty("ColorMode", value);
      }
    }

    public string Isotropic
    {
      get
      {
        return GetProperty("Isotropic");
      }
      set
      {
        SetProperty("Isotropic", value);
      }
    }

    public string Perspective
    {
      get
      {
        return GetProperty("Perspective");
      }
      set
      {
        SetProperty("Perspective", value);
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }

    public string XRotation
    {
      get
      {
        return GetProperty("XRotation");
      }
      set
      {
        SetProperty("XRotation", value);
      }
    }
    public string ZRotation
    {
      get
      {
        return GetProperty("ZRotation");
      }
      set
      {
        SetProperty("ZRotation", value);
      }
    }

    public string Orientation
    {
      get
      {
        return GetProperty("Orientation");
      }
      set
      {
        SetProperty("Orientation", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "1", data mode "1" and flat "False"; same members as the clustered
  /// engine except ColorMode.
  /// </summary>
  public class ListLabelDomPropertyChartEngineBar3DMultiRow : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineBar3DMultiRow(ListLabelDomPropertyChartEngineBase item) : this("1", "1", "False", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineBar3DMultiRow(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    /// <summary>
    /// New wrapper on each read, as for the other object properties of this engine.
    /// </summary>
    public ListLabelDomPropertyValueAxisArray ZAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("ZAxes"));
      }
    }

    public ListLabelDomPropertyCategoryAxis YAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("YAxis"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    public string Isotropic
    {
      get
      {
        return GetProperty("Isotropic");
      }
      set
      {
        SetProperty("Isotropic", value);
      }
    }

    public string Perspective
    {
      get
      {
        return GetProperty("Perspective");
      }
      set
      {
        SetProperty("Perspective", value);
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }

    public string XRotation
    {
      get
      {
        return GetProperty("XRotation");
      }
      set
      {
        SetProperty("XRotation", value);
      }
    }
    public string ZRotation
    {
      get
      {
        return GetProperty("ZRotation");
      }
      set
      {
        SetProperty("ZRotation", value);
      }
    }

    public string Orientation
    {
      get
      {
        return GetProperty("Orientation");
      }
      set
      {
        SetProperty("Orientation", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "1", data mode "3" and flat "False"; its members match the multi-row
  /// engine, only declared in a different order.
  /// </summary>
  public class ListLabelDomPropertyChartEngineBar3DStacked : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineBar3DStacked(ListLabelDomPropertyChartEngineBase item) : this("1", "3", "False", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineBar3DStacked(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    /// <summary>
    /// Value axes are reached through "ZAxes", with X and Y both category axes below.
    /// </summary>
    public ListLabelDomPropertyValueAxisArray ZAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("ZAxes"));
      }
    }

    public ListLabelDomPropertyCategoryAxis YAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("YAxis"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    public string Isotropic
    {
      get
      {
        return GetProperty("Isotropic");
      }
      set
      {
        SetProperty("Isotropic", value);
      }
    }

    public string Orientation
    {
      get
      {
        return GetProperty("Orientation");
      }
      set
      {
        SetProperty("Orientation", value);
      }
    }

    public string Perspective
    {
      get
      {
        return GetProperty("Perspective");
      }
      set
      {
        SetProperty("Perspective", value);
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }

    public string XRotation
    {
      get
      {
        return GetProperty("XRotation");
      }
      set
      {
        SetProperty("XRotation", value);
      }
    }
    public string ZRotation
    {
      get
      {
        return GetProperty("ZRotation");
      }
      set
      {
        SetProperty("ZRotation", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "1", data mode "4" and flat "False"; members match the stacked engine.
  /// </summary>
  public class ListLabelDomPropertyChartEngineBar3DStackedRelative : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineBar3DStackedRelative(ListLabelDomPropertyChartEngineBase item) : this("1", "4", "False", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineBar3DStackedRelative(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    /// <summary>
    /// Same "ZAxes" mapping as the stacked engine.
    /// </summary>
    public ListLabelDomPropertyValueAxisArray ZAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("ZAxes"));
      }
    }

    public ListLabelDomPropertyCategoryAxis YAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("YAxis"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    public string Isotropic
    {
      get
      {
        return GetProperty("Isotropic");
      }
      set
      {
        SetProperty("Isotropic", value);
      }
    }

    public string Orientation
    {
      get
      {
        return GetProperty("Orientation");
      }
      set
      {
        SetProperty("Orientation", value);
      }
    }

    public string Perspective
    {
      get
      {
        return GetProperty("Perspective");
      }
      set
      {
        SetProperty("Perspective", value);
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }

    public string XRotation
    {
      get
      {
        return GetProperty("XRotation");
      }
      set
      {
        SetProperty("XRotation", value);
      }
    }
    public string ZRotation
    {
      get
      {
        return GetProperty("ZRotation");
      }
      set
      {
        SetProperty("ZRotation", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "2", data mode "3" and flat "True"; beyond the axes, filling and
  /// secondary axis it exposes only UseLightEffect, with no rotation, perspective or orientation
  /// properties.
  /// </summary>
  public class ListLabelDomPropertyChartEngineLineStacked : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineLineStacked(ListLabelDomPropertyChartEngineBase item) : this("2", "3", "True", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineLineStacked(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    /// <summary>
    /// Wraps the object GetObject returns for "SecondaryValueAxis", new on each read.
    /// </summary>
    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyCategoryAxis YAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("YAxis"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    /// <summary>
    /// As with the "1" engines that use a Z axis array, the value axes come from "ZAxes" while X
    /// and Y are category axes.
    /// </summary>
    public ListLabelDomPropertyValueAxisArray ZAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("ZAxes"));
      }
    }

    /// <summary>
    /// The only string setting of this engine, stored under "UseLightEffect".
    /// </summary>
    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "2", data mode "4" and flat "True"; members match the stacked line
  /// engine.
  /// </summary>
  public class ListLabelDomPropertyChartEngineLineStackedRelative : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineLineStackedRelative(ListLabelDomPropertyChartEngineBase item) : this("2", "4", "True", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineLineStackedRelative(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyCategoryAxis YAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("YAxis"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    /// <summary>
    /// Same "ZAxes" mapping as the stacked line engine.
    /// </summary>
    public ListLabelDomPropertyValueAxisArray ZAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("ZAxes"));
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "2", data mode "1" and flat "True"; like the stacked line engines, with
  /// LinearAxis added.
  /// </summary>
  public class ListLabelDomPropertyChartEngineLineMultiRow : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineLineMultiRow(ListLabelDomPropertyChartEngineBase item) : this("2", "1", "True", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineLineMultiRow(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyCategoryAxis YAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("YAxis"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    public ListLabelDomPropertyValueAxisArray ZAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("ZAxes"));
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }

    /// <summary>
    /// Stored as a string under "LinearAxis"; only the multi-row and simple line engines expose it.
    /// </summary>
    public string LinearAxis
    {
      get
      {
        return GetProperty("LinearAxis");
      }
      set
      {
        SetProperty("LinearAxis", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "2", data mode "0" and flat "True"; like the "0" data mode bar engine
  /// it uses one category X axis and a "YAxes" value array instead of Z axes.
  /// </summary>
  public class ListLabelDomPropertyChartEngineLineSimple : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEngineLineSimple(ListLabelDomPropertyChartEngineBase item) : this("2", "0", "True", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEngineLineSimple(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
    {
      get
      {
        return new ListLabelDomPropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis"));
      }
    }

    public ListLabelDomPropertyFilling Filling
    {
      get
      {
        return new ListLabelDomPropertyFilling(GetObject("Filling"));
      }
    }

    public ListLabelDomPropertyCategoryAxis XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxis(GetObject("XAxis"));
      }
    }

    /// <summary>
    /// Value axes sit under "YAxes" here, unlike the other line engines, which use "ZAxes".
    /// </summary>
    public ListLabelDomPropertyValueAxisArray YAxes
    {
      get
      {
        return new ListLabelDomPropertyValueAxisArray(GetObject("YAxes"));
      }
    }

    public string UseLightEffect
    {
      get
      {
        return GetProperty("UseLightEffect");
      }
      set
      {
        SetProperty("UseLightEffect", value);
      }
    }

    /// <summary>
    /// Same "LinearAxis" key as the multi-row line engine.
    /// </summary>
    public string LinearAxis
    {
      get
      {
        return GetProperty("LinearAxis");
      }
      set
      {
        SetProperty("LinearAxis", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "0", data mode "0" and flat "True"; exposes pie-specific axis wrappers,
  /// a gradient and separator lines, with ZRotation as its only rotation.
  /// </summary>
  public class ListLabelDomPropertyChartEnginePie2D : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEnginePie2D(ListLabelDomPropertyChartEngineBase item) : this("0", "0", "True", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEnginePie2D(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    /// <summary>
    /// The public name is ColorMode, but the value is stored under "ColorModePie", so code reading
    /// the key directly must use that name.
    /// </summary>
    public string ColorMode
    {
      get
      {
        return GetProperty("ColorModePie");
      }
      set
      {
        SetProperty("ColorModePie", value);
      }
    }

    /// <summary>
    /// Wraps the object GetObject returns for "Gradient"; only the pie engines expose it.
    /// </summary>
    public ListLabelDomPropertyGradient Gradient
    {
      get
      {
        return new ListLabelDomPropertyGradient(GetObject("Gradient"));
      }
    }

    public ListLabelDomPropertyCategoryAxisPie XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxisPie(GetObject("XAxis"));
      }
    }

    /// <summary>
    /// Wraps "YAxes" as an array and returns element 0 on each read, so only the first value axis
    /// is reachable through this property.
    /// </summary>
    public ListLabelDomPropertyValueAxisPie2D YAxis
    {
      get
      {
        return (new ListLabelDomPropertyValueAxisPie2DArray(GetObject("YAxes")))[0];
      }
    }

    public string ShowSeparatorLines
    {
      get
      {
        return GetProperty("ShowSeparatorLines");
      }
      set
      {
        SetProperty("ShowSeparatorLines", value);
      }
    }

    public string ZRotation
    {
      get
      {
        return GetProperty("ZRotation");
      }
      set
      {
        SetProperty("ZRotation", value);
      }
    }
  }

  /// <summary>
  /// Engine with chart type "0", data mode "0" and flat "False"; same as the 2D pie apart from the
  /// flat string, the 3D value axis type and the added XRotation and Perspective.
  /// </summary>
  public class ListLabelDomPropertyChartEnginePie3D : ListLabelDomPropertyChartEngineBase
  {
    public ListLabelDomPropertyChartEnginePie3D(ListLabelDomPropertyChartEngineBase item) : this("0", "0", "False", (ListLabelDomItem)item)
		{
		}

    internal ListLabelDomPropertyChartEnginePie3D(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(chartType, dataMode, flat, item)
		{
		}

    /// <summary>
    /// Like the 2D pie, this maps ColorMode to the key "ColorModePie".
    /// </summary>
    public string ColorMode
    {
      get
      {
        return GetProperty("ColorModePie");
      }
      set
      {
        SetProperty("ColorModePie", value);
      }
    }

    public ListLabelDomPropertyGradient Gradient
    {
      get
      {
        return new ListLabelDomPropertyGradient(GetObject("Gradient"));
      }
    }

    public ListLabelDomPropertyCategoryAxisPie XAxis
    {
      get
      {
        return new ListLabelDomPropertyCategoryAxisPie(GetObject("XAxis"));
      }
    }

    /// <summary>
    /// Returns element 0 of the "YAxes" array, typed as the 3D pie value axis.
    /// </summary>
    public ListLabelDomPropertyValueAxisPie3D YAxis
    {
      get
      {
        return (new ListLabelDomPropertyValueAxisPie3DArray(GetObject("YAxes")))[0];
      }
    }

    public string ShowSeparatorLines
    {
      get
      {
        return GetProperty("ShowSeparatorLines");
      }
      set
      {
        SetProperty("ShowSeparatorLines", value);
      }
    }

    public string ZRotation
    {
      get
      {
        return GetProperty("ZRotation");
      }
      set
      {
        SetProperty("ZRotation", value);
      }
    }

    public string XRotation
    {
      get
      {
        return GetProperty("XRotation");
      }
      set
      {
        SetProperty("XRotation", value);
      }
    }

    public string Perspective
    {
      get
      {
        return GetProperty("Perspective");
      }
      set
      {
        SetProperty("Perspective", value);
      }
    }
  }

	/// <summary>
	/// A single data row of a chart, either wrapping an existing DOM item or created new in a chart
	/// row collection.
	/// </summary>
	public class ListLabelDomChartRow : ListLabelDomItem
	{
		/// <summary>
		/// Takes the parent and handle of an existing item, so the new wrapper reads and writes the
		/// same DOM object.
		/// </summary>
		internal ListLabelDomChartRow(ListLabelDomItem item) : base(item.Parent, item.Handle)
		{
		}

		/// <summary>
		/// Creates the underlying item in the collection at the given index, adopts its handle and
		/// parent in place of the 0 handle the constructor started with, then inserts this wrapper
		/// at that same index.
		/// </summary>
		protected void Initialize(ListLabelDomCollectionChartRows rowCollection, int index)
		{
			// The empty string is passed as the second argument of NewItem.
			ListLabelDomItem newItem = rowCollection.NewItem(index, "");

			// Until this assignment the wrapper still has the handle 0 from the base constructor,
			// so no property may be touched before Initialize finishes.
			this.domHandle = newItem.Handle;

			this.internalParentComponent = newItem.Parent;
			// Runs after the handle and parent are set, so the collection receives a fully bound
			// wrapper.
			rowCollection.Insert(index, this);
		}

		/// <summary>
		/// Passing the current Count as the index appends the row; with three rows it is created
		/// and inserted at index 3.
		/// </summary>
		public ListLabelDomChartRow(ListLabelDomCollectionChartRows rowCollection) : base(rowCollection.DomItem.Parent, 0)
		{
			Initialize(rowCollection, rowCollection.Count);
		}

    /// <summary>
    /// Inserts at a caller-given position; the index goes unchecked here to both NewItem and
    /// Insert.
    /// </summary>
    public ListLabelDomChartRow(ListLabelDomCollectionChartRows rowCollection, int index) : base(rowCollection.DomItem.Parent, 0)
		{
			Initialize(rowCollection, index);
		}

    /// <summary>
    /// Stored as a string under "Color"; this and the other string properties of the row pass
    /// values through unconverted.
    /// </summary>
    public string Color
    {
      get
      {
        return GetProperty("Color");
      }
      set
      {
        this.SetProperty("Color", value);
      }
    }

    public string CoordinateLabel
    {
      get
      {
        return GetProperty("CoordinateLabel");
      }
      set
      {
        this.SetProperty("CoordinateLabel", value);
      }
    }

    /// <summary>
    /// Wraps the object GetObject returns for "CoordinateLabelOnObject", new on each read.
    /// </summary>
    public ListLabelDomPropertyChartLabelCoordinateOnObject CoordinateLabelOnObject
    {
      get
      {
        return new ListLabelDomPropertyChartLabelCoordinateOnObject(GetObject("CoordinateLabelOnObject"));
      }
    }

    public string Name
    {
      get
      {
        return GetProperty("Name");
      }
      set
      {
        this.SetProperty("Name", value);
      }
    }

    public string Value
    {
      get
      {
        return GetProperty("Value");
      }
      set
      {
        this.SetProperty("Value", value);
      }
    }

    public string Visual
    {
      get
      {
        return GetProperty("Visual");
      }
      set
      {
        this.SetProperty("Visual", value);
      }
    }

    public string Width
    {
      get
      {
        return GetProperty("Width");
      }
      set
      {
        this.SetProperty("Width", value);
      }
    }

    /// <summary>
    /// Stored as a string under "ValueAxisAssignment", with no check here against the axes of the
    /// engine.
    /// </summary>
    public string ValueAxisAssignment
    {
      get
      {
        return GetProperty("ValueAxisAssignment");
      }
      set
      {
        this.SetProperty("ValueAxisAssignment", value);
      }
    }
  }
}
