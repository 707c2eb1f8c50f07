/*
 * Wraps the settings tree of a chart. The definition gives access to the title, background,
 * colors, conditional colors and the engine. The engine base class holds three selector settings,
 * ChartType, DataMode and Flat, and each typed 2D bar subclass presets them to choose its variant.
 * Simple, clustered, stacked and relative stacked all use ChartType "1" and Flat "True" and differ
 * only in DataMode ("0", "2", "3", "4"). CopyFrom retypes an engine by copying the selectors
 * before the rest, and GenerateCode emits a typed variable for the engine before its properties.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Provides access to the settings for a chart
	/// </summary>
	public class ListLabelDomPropertyChartDefinition : ListLabelDomItem
	{
        /// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="TitlePosition"]'/>
		public string TitlePosition
        {
            // Maps to "TitlePosition" as plain text.
            get { return this.GetProperty("TitlePosition"); }
            set { this.SetProperty("TitlePosition", value); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="Background"]'/>
        public ListLabelDomPropertyBackground Background
        {
            // Builds a fresh background wrapper on every read.
            get { return new ListLabelDomPropertyBackground(this.GetObject("Background")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="ChartEngine"]'/>
		public ListLabelDomPropertyChartEngineBase ChartEngine {
			// Passes the base engine wrapper through the helper cast, so callers may receive a
			// subclass such as the 2D bar engine. A new wrapper is made on each read.
			get { return ListLabelDomHelper.SafeChartEngineCast(new ListLabelDomPropertyChartEngineBase(this.GetObject("ChartEngine"))); }
		}


		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="Colors"]'/>
        public ListLabelDomPropertyChartColorArray Colors
        {
            // Builds a fresh color array wrapper on every read.
            get { return new ListLabelDomPropertyChartColorArray(this.GetObject("Colors")); }
        }

		/// <summary>
		/// Holds the conditional colors collection once it has been built.
		/// </summary>
		private ListLabelDomCollectionChartConditionalColors _conditionalColors;
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="ConditionalColors"]'/>
        public ListLabelDomCollectionChartConditionalColors ConditionalColors
        {
            get
            {
				// The handle is checked before the cache. A zero handle therefore returns null
				// even if a collection was cached earlier.
				if (this.domHandle == 0) return null;
				// Created once, on the first read with a non-zero handle, and reused afterwards.
				if (this._conditionalColors == null) _conditionalColors = new ListLabelDomCollectionChartConditionalColors(this.GetObject("ConditionalColors"));
                return _conditionalColors;
            }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="Title"]'/>
        public ListLabelDomPropertyChartTitle Title
        {
            // Builds a fresh title wrapper on every read.
            get { return new ListLabelDomPropertyChartTitle(this.GetObject("Title")); }
        }


		/// <summary>
		/// Refers to the same parent and handle as the given item, so the definition is a second
		/// view of that item, not a copy.
		/// </summary>
		internal ListLabelDomPropertyChartDefinition(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}



	/// <summary>
	/// Provides access to a chart engine object
	/// </summary>
	public class ListLabelDomPropertyChartEngineBase : ListLabelDomItem
	{
		/// <summary>
		/// Writes each selector only when its current value differs. An engine already at "1", "0",
		/// "True" gets no SetProperty call from the Bar2D constructor.
		/// </summary>
		internal ListLabelDomPropertyChartEngineBase(string chartType, string dataMode, string flat, ListLabelDomItem item) : base(item.Parent, item.Handle) {
			if (this.ChartType != chartType) this.ChartType = chartType;
			if (this.DataMode != dataMode) this.DataMode = dataMode;
			if (this.Flat != flat) this.Flat = flat;
		}
		
		/// <summary>
		/// Wraps the engine without touching any selector.
		/// </summary>
		internal ListLabelDomPropertyChartEngineBase(ListLabelDomItem item) : base(item.Parent, item.Handle) {}


		/// <summary>
		/// Internal, so outside code cannot change the variant directly; it does so by constructing
		/// a typed engine.
		/// </summary>
		internal string ChartType {
			get { return GetProperty("ChartType"); }
			set { this.SetProperty("ChartType", value); }
		}

		internal string DataMode {
			get { return GetProperty("DataMode"); }
			set { this.SetProperty("DataMode", value); }
		}

		internal string Flat {
			get { return GetProperty("Flat"); }
			set { this.SetProperty("Flat", value); }
		}

		/// <summary>
		/// Declares a variable for this engine in the generated method, writes its secondary value
		/// axis if the type has one, and lets the base class write the remaining properties against
		/// that variable. The variable name is registered in objectNames.
		/// </summary>
		internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, System.Collections.Hashtable objectNames)
		{	string name = ListLabelCodeDomHelper.GetObjectName(this.GetType().ToString(), ref objectNames, true);

			System.CodeDom.CodeVariableDeclarationStatement target;
			// The 3D multi-row bar engine is declared with a new expression that receives the
			// chart's engine, not with a cast.
			if (this is ListLabelDomPropertyChartEngineBar3DMultiRow)
			{	//bar 3d multi rows requires a reference to the base chart engine as argument
				System.CodeDom.CodeSnippetExpression chartEngine;
				// The presence of the key "objListLabelDomObjectChart" in objectNames picks that
				// variable for the snippet. Otherwise the snippet refers to
				// "objListLabelDomSubItemChart".
				if (objectNames.ContainsKey("objListLabelDomObjectChart"))
					chartEngine = new System.CodeDom.CodeSnippetExpression("objListLabelDomObjectChart.Definition.ChartEngine");
				else
					chartEngine = new System.CodeDom.CodeSnippetExpression("objListLabelDomSubItemChart.Definition.ChartEngine");
				target = new System.CodeDom.CodeVariableDeclarationStatement(this.GetType(), name, 
					new System.CodeDom.CodeObjectCreateExpression(typeof(ListLabelDomPropertyChartEngineBar3DMultiRow), chartEngine));
			}
			else
			{
				// Every other engine type is declared by casting the prefix expression to its
				// runtime type.
				System.CodeDom.CodeCastExpression castExp = new System.CodeDom.CodeCastExpression(this.GetType().ToString(), new System.CodeDom.CodeSnippetExpression(prefix));
				target = new System.CodeDom.CodeVariableDeclarationStatement(this.GetType(), name, castExp);
			}
			method.Statements.Add(target);
			
			//secondary value axis
			try
			{	
				// Looked up by reflection because only some engine types declare
				// SecondaryValueAxis, and pi is null when the type does not. Any exception while
				// reading the axis or generating its code is caught, and generation goes on.
				System.Reflection.PropertyInfo pi = this.GetType().GetProperty("SecondaryValueAxis");
				if (pi != null)
				{	ListLabelDomItem value = (ListLabelDomItem)pi.GetValue(this,null);
					if (value != null)
					{
						// The axis code is written under the new variable, as
						// name.SecondaryValueAxis, not under prefix.
						value.GenerateCode(method, name + "." + pi.Name, objectNames);
					}
				}
			}
			catch {/*swallowed*/}

			// Passes name as the prefix, so the remaining properties are assigned through the
			// typed variable.
			base.GenerateCode(method, name, objectNames);
		}
		
        /// <summary>
        /// The source must be a chart engine. When the helper reports differing types, this engine
        /// takes on the source's three selectors, is recast to the matching subclass, and the copy
        /// goes into that wrapper.
        /// </summary>
        public override void CopyFrom(ListLabelDomItem source)
        {
            if (!ListLabelDomHelper.ObjectsAreOfEqualType(source, this))
            {
                ListLabelDomPropertyChartEngineBase potentialSource = source as ListLabelDomPropertyChartEngineBase;
                // The selectors are written first so that the cast below sees the source's
                // variant. For example, copying a stacked engine ("1", "3", "True") into a simple
                // one sets DataMode to "3" before the cast.
                this.ChartType = potentialSource.ChartType;
                this.DataMode = potentialSource.DataMode;
                this.Flat = potentialSource.Flat;

                // The cast wrapper refers to this engine's item and has the type that matches the
                // new selectors.
                ListLabelDomPropertyChartEngineBase target = ListLabelDomHelper.SafeChartEngineCast(this);
                // The typed wrapper now matches the source, so this nested call takes the
                // equal-type path to base.CopyFrom.
                target.CopyFrom(source);
                return;
            }
            // This is the equal-type path: the base class copies the settings directly.
            base.CopyFrom(source);
        }
    }


	/// <summary>
	/// Provides access to a simple 2d bar chart
	/// </summary>
	public class ListLabelDomPropertyChartEngineBar2D : ListLabelDomPropertyChartEngineBase
	{
        /// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChart"]/member[@name="cctor"]'/>
		public ListLabelDomPropertyChartEngineBar2D(ListLabelDomPropertyChartEngineBase item) 
			: this("1", "0", "True", item) {}

		/// <summary>
		/// The public constructor passes "1", "0", "True". The base constructor writes only the
		/// selectors that differ.
		/// </summary>
		internal ListLabelDomPropertyChartEngineBar2D(string chartType, string dataMode, string flat, ListLabelDomItem item) 
			: base(chartType, dataMode, flat, item) {}

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChart"]/member[@name="SecondaryValueAxis"]'/>
        public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
        {
            // This is the property that GenerateCode looks up by reflection and writes under the
            // engine variable.
            get { return new ListLabelDomPropertyChartSecondaryValueAxis(this.GetObject("SecondaryValueAxis")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChart"]/member[@name="Filling"]'/>
        public ListLabelDomPropertyFilling Filling
        {
            // Builds a fresh filling wrapper on every read.
            get { return new ListLabelDomPropertyFilling(this.GetObject("Filling")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChart"]/member[@name="XAxis"]'/>
		public ListLabelDomPropertyCategoryAxis XAxis
		{
			// In the simple bar engine, the X axis is the category axis and the values sit on
			// YAxes.
			get { return new ListLabelDomPropertyCategoryAxis(this.GetObject("XAxis")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChart"]/member[@name="YAxes"]'/>
        public ListLabelDomPropertyValueAxisArray YAxes
        {
            // Returns the value axis array over "YAxes", built anew on each read.
            get { return new ListLabelDomPropertyValueAxisArray(this.GetObject("YAxes")); }
        }
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChart"]/member[@name="Orientation"]'/>
		public string Orientation
		{
            // Maps to "Orientation" as text.
            get { return this.GetProperty("Orientation"); }
            set { this.SetProperty("Orientation", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChart"]/member[@name="useLightEffect"]'/>
		public string UseLightEffect
		{
            // Maps to the "UseLightEffect" setting.
            get { return this.GetProperty("UseLightEffect"); }
            set { this.SetProperty("UseLightEffect", value); }
		}
	}


	/// <summary>
	/// Provides access to a clustered 2d bar chart
	/// </summary>
	public class ListLabelDomPropertyChartEngineBar2DClustered : ListLabelDomPropertyChartEngineBase
	{
        /// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="cctor"]'/>
		public ListLabelDomPropertyChartEngineBar2DClustered(ListLabelDomPropertyChartEngineBase item) 
			: this("1", "2", "True", (ListLabelDomItem)item) {}

		/// <summary>
		/// The public constructor passes "1", "2", "True", which differs from the simple bar only
		/// in DataMode.
		/// </summary>
		internal ListLabelDomPropertyChartEngineBar2DClustered(string chartType, string dataMode, string flat, ListLabelDomItem item) 
			: base(chartType, dataMode, flat, item) {}

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="SecondaryValueAxis"]'/>
        public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
        {
            // Found by reflection in GenerateCode, as on the simple bar engine.
            get { return new ListLabelDomPropertyChartSecondaryValueAxis(this.GetObject("SecondaryValueAxis")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="Filling"]'/>
        public ListLabelDomPropertyFilling Filling
        {
            get { return new ListLabelDomPropertyFilling(this.GetObject("Filling")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="YAxis"]'/>
        public ListLabelDomPropertyCategoryAxis YAxis
		{
			// The clustered engine has two category axes, Y and X, and its values sit on ZAxes.
			get { return new ListLabelDomPropertyCategoryAxis(this.GetObject("YAxis")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="XAxis"]'/>
		public ListLabelDomPropertyCategoryAxis XAxis
		{
			get { return new ListLabelDomPropertyCategoryAxis(this.GetObject("XAxis")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="ZAxes"]'/>
        public ListLabelDomPropertyValueAxisArray ZAxes
        {
            // Returns the value axis array over "ZAxes", built anew on each read.
            get { return new ListLabelDomPropertyValueAxisArray(this.GetObject("ZAxes")); }
        }		

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="Orientation"]'/>
		public string Orientation
		{
            // Maps to "Orientation" as text.
            get { return this.GetProperty("Orientation"); }
            set { this.SetProperty("Orientation", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartCluster"]/member[@name="useLightEffect"]'/>
		public string UseLightEffect
		{
            // Maps to "UseLightEffect" as text.
            get { return this.GetProperty("UseLightEffect"); }
            set { this.SetProperty("UseLightEffect", value); }
		}
	}


	/// <summary>
	/// Provides access to a stacked 2d bar chart
	/// </summary>
	public class ListLabelDomPropertyChartEngineBar2DStacked : ListLabelDomPropertyChartEngineBase
	{
        /// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="cctor"]'/>
		public ListLabelDomPropertyChartEngineBar2DStacked(ListLabelDomPropertyChartEngineBase item) 
			: this("1", "3", "True", (ListLabelDomItem)item) {}

		/// <summary>
		/// The public constructor passes "1", "3", "True", so the stacked variant is selected by
		/// DataMode "3".
		/// </summary>
		internal ListLabelDomPropertyChartEngineBar2DStacked(string chartType, string dataMode, string flat, ListLabelDomItem item) 
			: base(chartType, dataMode, flat, item) {}

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="SecondaryValueAxis"]'/>
        public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
        {
            // Found by reflection in GenerateCode and written under the engine variable.
            get { return new ListLabelDomPropertyChartSecondaryValueAxis(this.GetObject("SecondaryValueAxis")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="Filling"]'/>
        public ListLabelDomPropertyFilling Filling
        {
            get { return new ListLabelDomPropertyFilling(this.GetObject("Filling")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="YAxis"]'/>
        public ListLabelDomPropertyCategoryAxis YAxis
		{
			// Y is a category axis here, as in the clustered engine.
			get { return new ListLabelDomPropertyCategoryAxis(this.GetObject("YAxis")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="XAxis"]'/>
		public ListLabelDomPropertyCategoryAxis XAxis
		{
			get { return new ListLabelDomPropertyCategoryAxis(this.GetObject("XAxis")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="ZAxes"]'/>
        public ListLabelDomPropertyValueAxisArray ZAxes
        {
            // Values sit on ZAxes, built anew on each read.
            get { return new ListLabelDomPropertyValueAxisArray(this.GetObject("ZAxes")); }
        }		

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="Orientation"]'/>
		public string Orientation
		{
            // Maps to "Orientation" as text.
            get { return this.GetProperty("Orientation"); }
            set { this.SetProperty("Orientation", value); }
		}

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStacked"]/member[@name="useLightEffect"]'/>
		public string UseLightEffect
		{
            get { return this.GetProperty("UseLightEffect"); }
            set { this.SetProperty("UseLightEffect", value); }
		}
	}		


	/// <summary>
	/// Provides access to a relative stacked 2d bar chart
	/// </summary>
	public class ListLabelDomPropertyChartEngineBar2DStackedRelative : ListLabelDomPropertyChartEngineBase
	{
        /// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="cctor"]'/>
		public ListLabelDomPropertyChartEngineBar2DStackedRelative(ListLabelDomPropertyChartEngineBase item) 
			: this("1", "4", "True", (ListLabelDomItem)item) {}

		/// <summary>
		/// The public constructor passes "1", "4", "True", so DataMode "4" selects the relative
		/// stacked variant.
		/// </summary>
		internal ListLabelDomPropertyChartEngineBar2DStackedRelative(string chartType, string dataMode, string flat, ListLabelDomItem item) 
			: base(chartType, dataMode, flat, item) {}

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="SecondaryValueAxis"]'/>
        public ListLabelDomPropertyChartSecondaryValueAxis SecondaryValueAxis
        {
            // Found by reflection in GenerateCode, like the other bar engines.
            get { return new ListLabelDomPropertyChartSecondaryValueAxis(this.GetObject("SecondaryValueAxis")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="Filling"]'/>
        public ListLabelDomPropertyFilling Filling
        {
            get { return new ListLabelDomPropertyFilling(this.GetObject("Filling")); }
        }		

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="YAxis"]'/>
        public ListLabelDomPropertyCategoryAxis YAxis
		{
			// The relative stacked engine keeps the same Y and X category axes as the stacked one.
			get { return new ListLabelDomPropertyCategoryAxis(this.GetObject("YAxis")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="XAxis"]'/>
		public ListLabelDomPropertyCategoryAxis XAxis
		{
			get { return new ListLabelDomPropertyCategoryAxis(this.GetObject("XAxis")); }
		}

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="ZAxes"]'/>
        public ListLabelDomPropertyValueAxisArray ZAxes
        {
            // Returns the value axis array over "ZAxes".
            get { return new ListLabelDomPropertyValueAxisArray(this.GetObject("ZAxes")); }
        }

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="Orientation"]'/>
		public string Orientation
		{
            // Maps to "Orientation" as text.
            get { return this.GetProperty("Orientation"); }
            set { this.SetProperty("Orientation", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_2DBarChartStackedRel"]/member[@name="useLightEffect"]'/>
		public string UseLightEffect
		{
            // Maps to "UseLightEffect" as text.
            get { return this.GetProperty("UseLightEffect"); }
            set { this.SetProperty("UseLightEffect", value); }
		}
	}
}
