/*
 * Serves localized strings through a resource manager that is created on first use, and models one
 * boundary face of a finite-volume heat problem. The Set methods choose the boundary kind and fill
 * in the matching temperature, heat transfer coefficient or heat flux. FillColor combines the
 * kind, the stored temperature, and the attached FvmTemperatureField's minimum and span to choose
 * a display color. Cell must be assigned before FillColor can return anything other than its
 * fallback color.
 */
using System;
using System.Drawing;

namespace A
{
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    internal class FemResources
    {
        /// <summary>
        /// Built on first access of ResourceManager and then reused for every string lookup.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        /// <summary>
        /// Null until Culture is set, and passed to every GetString call, so null means the current
        /// UI culture is used.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;
		internal FemResources() { }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // The manager is built from the assembly containing FemResources and is kept for
                // all later calls.
                if ((resourceMan == null))
                {
                    resourceMan = new global::System.Resources.ResourceManager(OO.L(5536), typeof(FemResources).Assembly);
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        /// <summary>
        /// Each string property does a fresh lookup on every read, using whatever Culture holds at
        /// that moment.
        /// </summary>
        internal static string _str_author
        {
            get
            {
                return ResourceManager.GetString(OO.L(5545), resourceCulture);
            }
        }

        internal static string _str_Boundarys_Faces
        {
            get
            {
                return ResourceManager.GetString(OO.L(5568), resourceCulture);
            }
        }

        internal static string _str_cgp_generate_matrix_A
        {
            get
            {
                return ResourceManager.GetString(OO.L(5609), resourceCulture);
            }
        }

        internal static string _str_cgp_method
        {
            get
            {
                return ResourceManager.GetString(OO.L(5662), resourceCulture);
            }
        }

        internal static string _str_Elements
        {
            get
            {
                return ResourceManager.GetString(OO.L(5693), resourceCulture);
            }
        }

        internal static string _str_max_placed
        {
            get
            {
                return ResourceManager.GetString(OO.L(5720), resourceCulture);
            }
        }

        internal static string _str_no_symetic
        {
            get
            {
                return ResourceManager.GetString(OO.L(5751), resourceCulture);
            }
        }

        internal static string _str_References
        {
            get
            {
                return ResourceManager.GetString(OO.L(5782), resourceCulture);
            }
        }
    }
}

namespace A
{
    internal class FvmBoundaryCell : DraraLio.FVM.IFvmBoundary, DraraLio.FVM.IFvmCellData
    {
		internal double temperature;
		/// <summary>
		/// The 0.1 default stays until SetAsRobin overwrites it, because SetAsAdiabat and
		/// SetHeatFlux leave this field unchanged.
		/// </summary>
		internal double heatTransferCoefficient = 0.1;
		internal double heatFlux;
		/// <summary>
		/// Holds the enum default until a Set method runs, and FillColor treats that default the
		/// same as FvmBoundaryKind.U.
		/// </summary>
		internal FvmBoundaryKind boundaryType;
		internal DraraLio.FemMath.FemVector direction;
		private FvmTemperatureField cell;

        public FvmBoundaryCell(double dirX, double dirY)
        {
            direction = new DraraLio.FemMath.FemVector(dirX, dirY);
        }

        internal FvmTemperatureField Cell
        {
            get { return cell; }
            set { cell = value; }
        }

        /// <summary>
        /// Gives the same state as SetHeatFlux(0.0): kind U with zero flux.
        /// </summary>
        public void SetAsAdiabat()
        {
			boundaryType = FvmBoundaryKind.U;
			heatFlux = 0.0;
        }

        /// <summary>
        /// Robin cond:
        /// qs = (t-Temp)/Rs
        /// </summary>
        public void SetAsRobin(double t, double Rs)
        {
			// Surface resistances at or below 1E-3 in magnitude are not inverted, which keeps 1/Rs
			// bounded; such a face becomes a FvmBoundaryKind.F boundary with the temperature stored and a
			// coefficient of zero.
			if (Math.Abs(Rs) > 1E-3)
			{
				// For example, Rs = 0.5 gives a coefficient of 2.0, and Rs = -0.01 passes the
				// check and gives -100.
				boundaryType = FvmBoundaryKind.P;
				temperature = t;
				heatTransferCoefficient = 1.0 / Rs;
			}
			else
			{
				boundaryType = FvmBoundaryKind.F;
				temperature = t;
				heatTransferCoefficient = 0.0;
			}
        }

        public void SetHeatFlux(double q)
        {
			boundaryType = FvmBoundaryKind.U;
			heatFlux = q;
        }

        /// <summary>
        /// L and F both return the stored temperature, whatever the boundary kind is.
        /// </summary>
        public double L()
        {
            return temperature;
        }

        public double F()
        {
            return temperature;
        }

        public Color FillColor
        {
            get
            {
                // Blue is the result whenever no Cell is attached.
                Color white = Color.Blue;
                if (cell != null)
                {
					try
					{
						// Flux boundaries and unset boundaries are drawn gray, whatever their
						// temperature.
						if (boundaryType == FvmBoundaryKind.U || boundaryType == default(FvmBoundaryKind))
						{
						white = Color.DarkGray;
						}
						else
						{
						// For example, temperature 30, minimum 10 and span 40 give u = 30, v = 10
						// and dt = 25 for CalcColor.
						float u = (float)temperature;
						float v = (float)cell.MinTemperature;
						// If cell.TemperatureSpan is zero, float division yields infinity rather than throwing,
						// so the value still reaches CalcColor.
						float dt = 1000f / (float)cell.TemperatureSpan;
						white = DraraLio.Fem2DHeat.Plot.PlotManager.CalcColor(u, v, dt);
						}
					}
					catch
					{
					// Any exception thrown while reading the field or computing the color is
					// caught and shown as cyan.
					white = Color.Cyan;
					}
                }
                return white;
            }
        }
    }
}
