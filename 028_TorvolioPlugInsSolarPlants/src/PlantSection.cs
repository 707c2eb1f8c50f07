namespace Torvolio.PlugIns.SolarPlants
{
	using System;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.RoofPanels;
	using Torvolio.CyMath;
	using Torvolio.PrilaZo;
	using Torvolio.PlugIns.SolarPlants.Resources;

	/// <summary>
	/// Represents a PlantSection which is a part of a Plant.
	/// </summary>
	public class PlantSection
	{
		/// <summary>
		/// The SolarResultsProperties this section belongs to.
		/// </summary>
		private readonly SolarResultProperties parentProps;

		/// <summary>
		/// The Slope of modules.
		/// </summary>
		private double slope;

		/// <summary>
		/// The Azimuth of modules.
		/// </summary>
		private double azimuth;

		/// <summary>
		/// The Azimuth of the opposed modules.
		/// </summary>
		private double azimuthOpposed;

		/// <summary>
		/// Specifies if these modules are flat-opposed.
		/// </summary>
		private bool flatOpposed;

		/// <summary>
		/// Power of one module.
		/// </summary>
		private double peakPower;

		/// <summary>
		/// The Width of modules.
		/// </summary>
		private double width;

		/// <summary>
		/// The Height of modules.
		/// </summary>
		private double height;

		/// <summary>
		/// Specifies the number of modules in this section.
		/// </summary>
		private int numberOfModules;

		/// <summary>
		/// Efficiency of the modules based on the slope and azimuth.
		/// </summary>
		private double effectivity;

		/// <summary>
		/// The System Losses of modules based on the slope and azimuth.
		/// </summary>
		private double systemLosses;

		/// <summary>
		/// The EffectiveYield of modules based on the slope and azimuth.
		/// </summary>
		private double effectiveYield;

		#region != Construction

		/// <summary>
		/// Standard Construction.
		/// </summary>
		/// <param name="parentProps"></param>
		/// <param name="roofPanel"></param>
		/// <param name="dirSouth"></param>
		public PlantSection(SolarResultProperties parentProps, BaseRoofPanel roofPanel,
			Vector3 dirSouth)
		{
			if (parentProps == null)
			{
				throw new BaseArgumentNullException(nameof(parentProps));
			}

			if (roofPanel == null)
			{
				throw new BaseArgumentNullException(nameof(roofPanel));
			}

			this.parentProps = parentProps;

			// calculate the slope

			if (roofPanel.ParentRoofCrease != null)
			{
				this.slope = roofPanel.ParentRoofCrease.Pitch;
			}
			else
			{
				// The inverted RefNormal is used as the outward normal of the panel.
				Vector3 panelRefNormal = roofPanel.RefNormal.Inverted();

				// A normal with z near plus or minus one is a flat panel and gives a slope of 0;
				// a normal with z near zero gives a slope of pi/2.
				if (Util.NearEqual(panelRefNormal.z, +1) || Util.NearEqual(panelRefNormal.z, -1))
				{
					this.slope = 0.0;
				}
				else if (Util.NearZero(panelRefNormal.z))
				{
					this.slope = Math.PI / 2.0;
				}
				else
				{
					Vector3 panelRefNormalXY = new Vector3(panelRefNormal);
					panelRefNormalXY.z = 0;
					panelRefNormalXY.Normalize();
					// The slope is the complement of the angle between the normal and its
					// horizontal projection; a normal 30 degrees above horizontal gives 60
					// degrees.
					this.slope = Math.PI / 2.0 - panelRefNormal.GetAngleTo(panelRefNormalXY);
				}
			}

			// calculate the azimuth

			if (dirSouth != null)
			{
				Vector3 panelRefNormal = roofPanel.RefNormal.Inverted();

				// For a normal pointing straight up there is no horizontal direction to measure,
				// so azimuth is set to 0.
				if (Util.NearEqual(panelRefNormal.z, +1.0))
				{
					this.azimuth = 0.0;
				}
				else
				{
					panelRefNormal.z = 0;
					panelRefNormal.Normalize();

					this.azimuth = Util.Abs(dirSouth.GetAngleTo(panelRefNormal));
					// The angle is folded into the range 0 to pi, so the page never shows an
					// azimuth above pi, which is its MaxValue.
					while (this.azimuth > Math.PI)
					{
						this.azimuth -= Math.PI;
					}
				}
			}
			else
			{
				this.azimuth = 0;
			}

			// get mount-item size / power

			BaseSolarPanelProperties props = null;
			BaseSolarPanel baseSolarPanel = roofPanel as BaseSolarPanel;
			if (baseSolarPanel != null)
			{
				props = baseSolarPanel.SolarPanelProps;
			}
			// If a roof panel is both a BaseSolarPanel and a BaseSolarPlant, the plant's
			// properties and module count win because they are assigned last.
			BaseSolarPlant baseSolarPlant = roofPanel as BaseSolarPlant;
			if (baseSolarPlant != null)
			{
				props = baseSolarPlant.PanelProps;
			}
			// Without panel properties, width, height and peak power stay 0, so area and section
			// power show 0.
			if (props != null)
			{
				this.width = ((BaseRoofPanelProperties)props).Width;
				this.height = ((BaseRoofPanelProperties)props).Height;
				this.peakPower = props.PeakPower;
			}

			if (baseSolarPanel != null)
			{
				this.numberOfModules = 1;
			}

			if (baseSolarPlant != null)
			{
				this.numberOfModules = baseSolarPlant.PlantProps.GetNumberOfModules();
			}

			this.CalculateYields();
		}

		/// <summary>
		/// Initializes a new instance of the PlantSection class.
		/// </summary>
		/// <param name="parentProps"></param>
		/// <param name="solarArea"></param>
		/// <param name="dirSouth"></param>
		public PlantSection(SolarResultProperties parentProps, Flat.BaseSolarArea solarArea,
			Vector3 dirSouth)
		{
			if (parentProps == null)
			{
				throw new BaseArgumentNullException(nameof(parentProps));
			}
			if (solarArea == null)
			{
				throw new BaseArgumentNullException(nameof(solarArea));
			}

			this.parentProps = parentProps;

			this.numberOfModules = solarArea.Props.Grid.ModuleCntCommon;

			Flat.GenericFlatStandard.GenericFlatProperties genStdProps =
				solarArea.IPlantProperties as Flat.GenericFlatStandard.GenericFlatProperties;
			if (genStdProps != null)
			{
				this.width = ((BaseRoofPanelProperties)genStdProps).Width;
				this.height = ((BaseRoofPanelProperties)genStdProps).Height;
				this.peakPower = genStdProps.PeakPower;

				// flat standard
				this.slope = Util.DegreesToRadians(genStdProps.ModuleSlope);
			}

			Flat.GenericFlatOpposed.GenericFlatOpposedProperties genOppProps =
				solarArea.IPlantProperties as Flat.GenericFlatOpposed.GenericFlatOpposedProperties;
			if (genOppProps != null)
			{
				this.width = ((BaseRoofPanelProperties)genOppProps).Width;
				this.height = ((BaseRoofPanelProperties)genOppProps).Height;
				this.peakPower = genOppProps.PeakPower;

				// flat opposed
				this.flatOpposed = true;
				this.slope = Util.DegreesToRadians(genOppProps.ModuleSlope);

				// An opposed layout holds two modules per grid position, one facing each way, so
				// the grid count is doubled.
				this.numberOfModules = solarArea.Props.Grid.ModuleCntCommon * 2;
			}

			if (dirSouth != null)
			{
				// The module rows run along Grid.DirX; turning that direction by -90 degrees gives
				// the direction the modules face.
				Vector3 solarLines = new Vector3(solarArea.Props.Grid.DirX);
				solarLines.RotateZ(-Math.PI / 2.0);

				this.azimuth = Util.Abs(dirSouth.GetAngleTo(solarLines));
				while (this.azimuth > Math.PI)
				{
					this.azimuth -= Math.PI;
				}

				if (this.flatOpposed)
				{
					// The opposed side faces the other way; its angle to south is pi minus the
					// first side's angle, so it stays within 0 to pi.
					this.azimuthOpposed = Math.PI - this.azimuth;
				}
			}

			this.CalculateYields();
		}

		/// <summary>
		/// Initializes a new instance of the PlantSection class.
		/// </summary>
		/// <param name="newParentProps"></param>
		/// <param name="source"></param>
		public PlantSection(SolarResultProperties newParentProps, PlantSection source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException(nameof(source));
			}

			this.parentProps = newParentProps;
			this.slope = source.slope;
			this.azimuth = source.azimuth;
			this.azimuthOpposed = source.azimuthOpposed;
			this.flatOpposed = source.flatOpposed;
			this.peakPower = source.peakPower;
			this.width = source.width;
			this.height = source.height;
			this.numberOfModules = source.numberOfModules;
			this.effectivity = source.effectivity;
			this.systemLosses = source.systemLosses;
			this.effectiveYield = source.effectiveYield;
		}

		#endregion

		#region != Public properties

		/// <summary>
		/// The Slope of the modules.
		/// </summary>
		public double Slope
		{
			get { return this.slope; }
			set { this.slope = value; }
		}

		/// <summary>
		/// The Azimuth of the modules.
		/// </summary>
		public double Azimuth
		{
			get { return this.azimuth; }
			set { this.azimuth = value; }
		}

		/// <summary>
		/// Power of one module.
		/// </summary>
		public double PeakPower
		{
			get { return this.peakPower; }
			set { this.peakPower = value; }
		}

		/// <summary>
		/// The Width of the modules.
		/// </summary>
		public double Width
		{
			get { return this.width; }
			set { this.width = value; }
		}

		/// <summary>
		/// The Height of the modules.
		/// </summary>
		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		/// <summary>
		/// The number of modules belonging to this section.
		/// </summary>
		public int NumberOfModules
		{
			get { return this.numberOfModules; }
			set { this.numberOfModules = value; }
		}

		/// <summary>
		/// The Efficiency of the modules based on the slope and azimuth.
		/// </summary>
		public double Effectivity
		{
			get { return this.effectivity; }
		}

		/// <summary>
		/// The System Losses of the modules based on the slope and azimuth.
		/// </summary>
		public double SystemLosses
		{
			get { return this.systemLosses; }
		}

		/// <summary>
		/// The effective yield of the modules based on the slope and azimuth.
		/// </summary>
		public double EffectiveYield
		{
			get { return this.effectiveYield; }
		}

		/// <summary>
		/// Specifies if the modules are flat-opposed.
		/// </summary>
		public bool IsFlatOpposed
		{
			get { return this.flatOpposed; }
			set { this.flatOpposed = value; }
		}

		/// <summary>
		/// The Azimuth of the opposed modules.
		/// </summary>
		public double AzimuthOpposed
		{
			get { return this.azimuthOpposed; }
			set { this.azimuthOpposed = value; }
		}

		#endregion

		#region - Internals

		/// <summary>
		/// Calculates the yields.
		/// </summary>
		internal void CalculateYields()
		{
			// The losses are computed first because both yield formulas below subtract them.
			this.CalculatePerformanceRatio();
			this.CalculateEfficiency(this.azimuth);
			this.effectiveYield = (this.effectivity - this.systemLosses) *
				this.parentProps.RegionalSolarYields;

			if (this.flatOpposed)
			{
				// The first side's efficiency is saved because the next CalculateEfficiency call
				// overwrites the field.
				double otherEffectivity = this.effectivity;

				this.CalculateEfficiency(this.azimuthOpposed);

				// The yield of an opposed section is the mean of the two sides, each side being
				// (efficiency - losses) * regional yield.
				this.effectiveYield = (this.effectiveYield +
					(this.effectivity - this.systemLosses) *
					this.parentProps.RegionalSolarYields) / 2.0;

				this.effectivity = (this.effectivity + otherEffectivity) / 2.0;
			}
		}

		/// <summary>
		/// Calculates effectivity.
		/// </summary>
		/// <param name="azimuth"></param>
		private void CalculateEfficiency(double azimuth)
		{
			this.effectivity = 0.0;

			double slopeDeg = Util.RadiansToDegrees(this.slope);
			double aziDeg = Util.RadiansToDegrees(azimuth);

			// The table has one row per 10 degrees of slope (0 to 90) and one column per 10
			// degrees of azimuth (0 to 180); the row index is the slope and the column index is
			// the azimuth.
			double daz = 0.1 * slopeDeg;
			double dal = 0.1 * aziDeg;

			// Indices are clamped to the table bounds, so slopes and azimuths outside the table
			// use the edge values and never index out of range.
			int i1 = Util.Max(0, Util.Min(9, (int)daz));
			int i2 = Util.Max(0, Util.Min(9, i1 + 1));
			int i3 = Util.Max(0, Util.Min(18, (int)dal));
			int i4 = Util.Max(0, Util.Min(18, i3 + 1));

			// These are the fractions between neighbouring cells, clamped to 0 to 1. Example: a 35
			// degree slope gives i1 = 3, i2 = 4 and a fraction of 0.5.
			daz = Util.Max(0.0, Util.Min(1.0, (daz - Util.Round(i1))));
			dal = Util.Max(0.0, Util.Min(1.0, (dal - Util.Round(i3))));

			double fw1 = BiLinElement(i1, i3) + dal * (BiLinElement(i1, i4) - BiLinElement(i1, i3));
			double fw2 = BiLinElement(i2, i3) + dal * (BiLinElement(i2, i4) - BiLinElement(i2, i3));

			// Bilinear interpolation: first along azimuth within both slope rows, then between the
			// two rows by the slope fraction.
			this.effectivity = fw1 + daz * (fw2 - fw1);
		}

		/// <summary>
		/// Calculates the performance ratio.
		/// </summary>
		private void CalculatePerformanceRatio()
		{
			this.systemLosses = 0.0;

			if (this.parentProps == null)
			{
				return;
			}

			// The system losses are 1 minus the performance ratio, e.g. 0.8 gives 0.2; without
			// parent properties they stay 0.
			this.systemLosses += 1.0 - this.parentProps.PerformanceRatio;
		}

		/// <summary>
		/// Gets an Element of the efficiency matrix.
		/// </summary>
		/// <param name="row">Slope index.</param>
		/// <param name="column">Azimuth index.</param>
		/// <returns></returns>
		private static double BiLinElement(int row, int column)
		{
			// The entries are percentages, so 87 becomes 0.87.
			return 0.01 * Util.Round(mbl[row, column]);
		}

		/// <summary>
		/// Efficiency matrix indexed by slope and azimuth.
		/// </summary>
		private static byte[,] mbl = new byte[,]
	{
		{87,87,87,87,87,87,87,87,87,87,87,87,87,87,87,87,87,87,87},
		{93,93,93,92,92,91,90,89,88,86,85,84,83,81,81,80,79,79,79},
		{97,97,97,96,95,93,91,89,87,85,82,80,77,75,73,71,70,70,70},
		{100,99,99,97,96,94,91,88,85,82,79,75,72,69,66,64,62,61,61},
		{100,99,99,97,95,93,90,86,83,79,75,71,67,63,59,56,54,52,52},
		{98,97,96,95,93,90,87,83,79,75,70,66,61,56,52,48,45,44,43},
		{94,93,92,91,88,85,82,78,74,70,65,60,55,50,46,41,38,36,35},
		{88,87,86,85,82,79,76,72,68,70,58,54,49,44,39,35,32,29,28},
		{80,79,78,77,75,72,68,65,61,56,51,47,42,37,33,29,26,24,23},
		{69,69,69,67,65,63,60,56,53,48,44,40,35,31,27,24,21,19,18}
	};

		#endregion

		#region != Comparers

		/// <summary>
		/// Two PlantSections are considered equal, if they have the same properties.
		/// </summary>
		/// <param name="section1"></param>
		/// <param name="section2"></param>
		/// <returns></returns>
		public static bool operator ==(PlantSection section1, PlantSection section2)
		{
			// The casts to object force reference comparison and avoid calling this operator
			// again.
			if (((object)section1 == null) && ((object)section2 == null))
			{
				return true;
			}
			if ((object)section1 == null)
			{
				return false;
			}
			return section1.Equals(section2);
		}

		/// <summary>
		/// Two PlantSections are considered equal, if they have the same properties.
		/// </summary>
		/// <param name="section1"></param>
		/// <param name="section2"></param>
		/// <returns></returns>
		public static bool operator !=(PlantSection section1, PlantSection section2)
		{
			return !(section1 == section2);
		}

		/// <summary>
		/// Two PlantSections are considered equal, if they have the same properties.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public override bool Equals(object obj)
		{
			// If parameter is null or not a PlantSection, return false.
			PlantSection section = (obj as PlantSection);

			if ((object)section == null)
			{
				return false;
			}

			// Return true if it is the same instance:
			if (ReferenceEquals(this, section))
			{
				return true;
			}

			// Equality covers only geometry and module data; module count, efficiency, losses and
			// the opposed flag are ignored.
			if (!Util.NearEqual(section.Slope, this.Slope) ||
				!Util.NearEqual(section.Azimuth, this.Azimuth))
			{
				return false;
			}

			if (!Util.NearEqual(section.Height, this.Height) || !Util.NearEqual(section.Width, this.Width) ||
				!Util.NearEqual(section.PeakPower, this.PeakPower))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Returns a Hashcode corresponding to this object.
		/// </summary>
		/// <returns></returns>
		public override int GetHashCode()
		{
			// The hash uses the same five fields as Equals, but exact hashes of NearEqual values
			// may differ.
			return this.slope.GetHashCode() ^
				this.azimuth.GetHashCode() ^
				this.height.GetHashCode() ^
				this.width.GetHashCode() ^
				this.peakPower.GetHashCode();
		}

		/// <summary>
		/// Returns a short description of this section.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return String.Format("PlantSection ({0:##0}x {1:#0.00}x{2:#0.00}m, {3:##00}W)",
				numberOfModules, width, height, peakPower);
		}

		#endregion
	}
}
