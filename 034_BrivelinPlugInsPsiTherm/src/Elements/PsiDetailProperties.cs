/*
 * Holds the settings of one thermal bridge detail and moves them between three places: other
 * instances (Copy, the copy constructor and Clone), the serialized file (GetObjectData and the
 * deserialization constructor) and a configuration category for defaults (ReadConfig and
 * WriteConfig). GetValues builds one key-to-value dictionary that both the file and the
 * configuration write, and ReadValue is the one reader that maps a key back onto its field, so a
 * key added to one must be added to the other. Enums are stored as int and cast back, and the
 * two-element free isotherm arrays are split into keys ending in 0 and 1. The protocol, room
 * matrix, origin, picture settings and texts go only to the file. The fRsiCalc values and the
 * element scale are only copied between instances. SetDrawingElementsModus switches groups of
 * drawing flags at once for a drawing state.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Brivelin.PlugIns.PsiTherm.L2DMatrix;
using DraraLio.FemMath;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Properties of a thermal bridge detail: the calculation settings (type, mode, climate,
	/// convergence), what is drawn of the detail and its results, the f-value (fRsi) settings, the
	/// printout settings and the position lettering.
	/// </summary>
	[Serializable]
	public class PsiDetailProperties : PsiThermProperties
	{
		#region fields

		// calculation
		private ePsiThermTypeOfCalculation calcType = ePsiThermTypeOfCalculation.psiValue;
		/// <summary>
		/// These initializers are the defaults that every constructor starts from. C# runs field
		/// initializers before the base constructor, so the deserialization constructor and
		/// ReadConfig overwrite only the keys they actually find.
		/// </summary>
		private ePsiThermModus modus = ePsiThermModus.psiTherm;
		private bool calcWithMultiTemp;
		private bool calcWithFemCalculation = true;
		private bool calcCheckConvergence;
		private bool calcWithAutoRefine;
		private bool calcAdaptiveTopologyOptimization;
		private bool calcUnsteady;
		private double calcLimitConvergence = 1.0;
		private int calcMaxCntRefinesPerElement = 3;
		private ePsiThermTypeOfDeltaTemperature calcPsiDeltaTemType = ePsiThermTypeOfDeltaTemperature.automatic;
		private double calcPsiDeltaTemValue = 25.0;
		private double calcClimaticInsideTemperature = 20.0;
		private double calcClimaticOutsideTemperature = -5.0;
		/// <summary>
		/// Starts as Invalid and, like the other enums, is stored in the file and the configuration
		/// as its int value.
		/// </summary>
		private StiffnessMatrixBase.SolverType solveType = StiffnessMatrixBase.SolverType.Invalid;
		/// <summary>
		/// Copy gives each instance a list of its own, and the property has no setter, so callers
		/// can change the lines but cannot replace the list.
		/// </summary>
		private List<string> calcProtocolStrings = new List<string>();
		/// <summary>
		/// Copy deep-copies this through CopyRoomMatrix, and it is kept only in the file, never in
		/// the configuration.
		/// </summary>
		private L2DRoomMatrix roomMatrix = new L2DRoomMatrix();

		// module
		private ePsiThermModuleCalcType moduleCalcType = ePsiThermModuleCalcType.none;
		private ePsiThermModuleFrameTyp moduleFrameTyp = ePsiThermModuleFrameTyp.None;
		private ePsiThermModuleFrameMat moduleFrameMat = ePsiThermModuleFrameMat.None;
		private double moduleFRSiCorr;
		private double modulePsiRefDet;
		private double modulePsiRefErs;

		// geometry of the detail box
		private Vector2 origin = new Vector2(0.0, 0.0);
		/// <summary>
		/// Stored under the key Size in both the file and the configuration, while the origin
		/// beside it is stored only in the file as OriginX and OriginY.
		/// </summary>
		private double size = 1.0;
		/// <summary>
		/// No member of this class assigns it except Copy, and no key stores it, so outside copies
		/// between instances it stays 1.0.
		/// </summary>
		private double elementScale = 1.0;

		// drawing
		private bool drawDetailBox = true;
		private bool drawSuperElements = true;
		private bool drawHeatSourceElements = true;
		private bool drawBoundary = true;
		private bool drawUValueSectionElements = true;
		private bool drawFEMElements;
		private bool drawMacroElements;
		private bool drawFillColor;
		private bool drawIsotherms;
		private bool drawIsoWithLettering = true;
		private bool drawLabels = true;
		private bool drawPrintBox = true;
		private bool drawColorBar;
		private bool drawMateriallegend;
		private bool drawBoundaryLegend;
		private bool drawEvaluationLines = true;
		private bool drawHeatFlow;
		private bool drawHeatFlowIsotherms;
		private bool drawHeatFlowArrows;
		private bool drawSchematicRepresentation;
		private bool drawFillElements = true;
		private double drawIsoStepDistance = 1.0;
		private int drawHeatFlowIsoStepCount = 10;
		private double drawHeatFlowArrowGridDist = 0.02;
		private double drawHeatFlowArrowMaxLen = 0.015;
		/// <summary>
		/// GetValues and ReadValue address indices 0 and 1 directly, so both arrays must keep
		/// exactly two elements. Index i of this array switches the temperature at index i of
		/// drawFreeIsoTemp.
		/// </summary>
		private bool[] drawFreeIsoWith = new bool[2];
		private double[] drawFreeIsoTemp = new double[] { 12.6, 9.3 };

		// f-value (fRsi)
		private bool fRsiAutoTsi = true;
		private bool fRsiAutoTiTe = true;
		private double fRsiPosX;
		private double fRsiPosY;
		private double fRsiTsi = 12.6;
		private double fRsiTe = -5.0;
		private double fRsiTi = 20.0;
		private double fRsiMinValue = 0.7;
		/// <summary>
		/// The fRsiCalc values are not in GetValues and are not written by GetObjectData. After
		/// deserialization or ReadConfig they therefore keep 0, and only Copy carries them over.
		/// </summary>
		private double fRsiCalcTsi;
		private double fRsiCalcTe;
		private double fRsiCalcTi;
		private double fRsiCalcPosX;
		private double fRsiCalcPosY;

		// printout
		private double printBorderTop = 10.0;
		private bool printDependedFromScale = true;
		private int printPixelWidth1 = 1000;
		private int printPixelHeight1 = 800;
		/// <summary>
		/// Copy clones this object, or creates a new one when the source holds null, and it is
		/// stored only in the file.
		/// </summary>
		private PictureSettingProperties pictureSettings = new PictureSettingProperties();

		// position lettering
		private string genePosNum = string.Empty;
		private string genePosName1 = string.Empty;
		private double geneLength = 1.0;
		private string viewName = string.Empty;

		#endregion fields

		#region ctor

		/// <summary>
		/// Constructor.
		/// </summary>
		public PsiDetailProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		public PsiDetailProperties(PsiDetailProperties source)
			: base(source)
		{
			// Copy is the override below, so it takes over every field of the source, including
			// deep copies of the list, arrays, room matrix, origin and picture settings.
			Copy(source);
		}

		/// <summary>
		/// Deserialization constructor. Each value is read on its own, so a file without a key
		/// keeps the default of that value.
		/// </summary>
		protected PsiDetailProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Walks every entry in the stream, including the ones the base constructor wrote.
			// ReadValue ignores keys it does not know, so base keys and keys from other versions
			// of the data do no harm.
			foreach (SerializationEntry entry in info)
			{
				try
				{
					ReadValue(entry.Name, entry.Value);
				}
				catch
				{
					// a value of another type keeps the default
				}
			}
		}

		#endregion ctor

		#region properties

		/// <summary>
		/// All properties below are plain accessors with no checks. Any value, including a negative
		/// size or an undefined enum number, is stored as given.
		/// </summary>
		public ePsiThermTypeOfCalculation CalcType { get { return calcType; } set { calcType = value; } }
		public ePsiThermModus Modus { get { return modus; } set { modus = value; } }
		public bool CalcWithMultiTemp { get { return calcWithMultiTemp; } set { calcWithMultiTemp = value; } }
		public bool CalcWithFemCalculation { get { return calcWithFemCalculation; } set { calcWithFemCalculation = value; } }
		public bool CalcCheckConvergence { get { return calcCheckConvergence; } set { calcCheckConvergence = value; } }
		public bool CalcWithAutoRefine { get { return calcWithAutoRefine; } set { calcWithAutoRefine = value; } }
		public bool CalcAdaptiveTopologyOptimization { get { return calcAdaptiveTopologyOptimization; } set { calcAdaptiveTopologyOptimization = value; } }
		public bool CalcUnsteady { get { return calcUnsteady; } set { calcUnsteady = value; } }
		/// <summary>Convergence limit in per cent.</summary>
		public double CalcLimitConvergence { get { return calcLimitConvergence; } set { calcLimitConvergence = value; } }
		public int CalcMaxCntRefinesPerElement { get { return calcMaxCntRefinesPerElement; } set { calcMaxCntRefinesPerElement = value; } }
		public ePsiThermTypeOfDeltaTemperature CalcPsiDeltaTemType { get { return calcPsiDeltaTemType; } set { calcPsiDeltaTemType = value; } }
		public double CalcPsiDeltaTemValue { get { return calcPsiDeltaTemValue; } set { calcPsiDeltaTemValue = value; } }
		public double CalcClimaticInsideTemperature { get { return calcClimaticInsideTemperature; } set { calcClimaticInsideTemperature = value; } }
		public double CalcClimaticOutsideTemperature { get { return calcClimaticOutsideTemperature; } set { calcClimaticOutsideTemperature = value; } }
		public StiffnessMatrixBase.SolverType SolveType { get { return solveType; } set { solveType = value; } }
		/// <summary>Lines of the last calculation protocol.</summary>
		public List<string> CalcProtocolStrings { get { return calcProtocolStrings; } }
		/// <summary>Rooms and heat flows of a calculation with several temperatures.</summary>
		public L2DRoomMatrix RoomMatrix { get { return roomMatrix; } set { roomMatrix = value; } }

		/// <summary>
		/// The module values are stored in both the file and the configuration; the three enums go
		/// as int.
		/// </summary>
		public ePsiThermModuleCalcType ModuleCalcType { get { return moduleCalcType; } set { moduleCalcType = value; } }
		public ePsiThermModuleFrameTyp ModuleFrameTyp { get { return moduleFrameTyp; } set { moduleFrameTyp = value; } }
		public ePsiThermModuleFrameMat ModuleFrameMat { get { return moduleFrameMat; } set { moduleFrameMat = value; } }
		public double ModuleFRSiCorr { get { return moduleFRSiCorr; } set { moduleFRSiCorr = value; } }
		public double ModulePsiRefDet { get { return modulePsiRefDet; } set { modulePsiRefDet = value; } }
		public double ModulePsiRefErs { get { return modulePsiRefErs; } set { modulePsiRefErs = value; } }

		/// <summary>Centre of the detail box.</summary>
		public Vector2 Origin { get { return origin; } set { origin = value; } }
		/// <summary>Side length of the detail box.</summary>
		public double Size { get { return size; } set { size = value; } }

		/// <summary>
		/// SetDrawingElementsModus overwrites these flags in groups, so a value set here may be
		/// replaced when the drawing state changes.
		/// </summary>
		public bool DrawDetailBox { get { return drawDetailBox; } set { drawDetailBox = value; } }
		public bool DrawSuperElements { get { return drawSuperElements; } set { drawSuperElements = value; } }
		public bool DrawHeatSourceElements { get { return drawHeatSourceElements; } set { drawHeatSourceElements = value; } }
		public bool DrawBoundary { get { return drawBoundary; } set { drawBoundary = value; } }
		public bool DrawUValueSectionElements { get { return drawUValueSectionElements; } set { drawUValueSectionElements = value; } }
		public bool DrawFEMElements { get { return drawFEMElements; } set { drawFEMElements = value; } }
		public bool DrawMacroElements { get { return drawMacroElements; } set { drawMacroElements = value; } }
		public bool DrawFillColor { get { return drawFillColor; } set { drawFillColor = value; } }
		public bool DrawIsotherms { get { return drawIsotherms; } set { drawIsotherms = value; } }
		public bool DrawIsoWithLettering { get { return drawIsoWithLettering; } set { drawIsoWithLettering = value; } }
		public bool DrawLabels { get { return drawLabels; } set { drawLabels = value; } }
		public bool DrawPrintBox { get { return drawPrintBox; } set { drawPrintBox = value; } }
		public bool DrawColorBar { get { return drawColorBar; } set { drawColorBar = value; } }
		public bool DrawMateriallegend { get { return drawMateriallegend; } set { drawMateriallegend = value; } }
		public bool DrawBoundaryLegend { get { return drawBoundaryLegend; } set { drawBoundaryLegend = value; } }
		public bool DrawEvaluationLines { get { return drawEvaluationLines; } set { drawEvaluationLines = value; } }
		public bool DrawHeatFlow { get { return drawHeatFlow; } set { drawHeatFlow = value; } }
		public bool DrawHeatFlowIsotherms { get { return drawHeatFlowIsotherms; } set { drawHeatFlowIsotherms = value; } }
		public bool DrawHeatFlowArrows { get { return drawHeatFlowArrows; } set { drawHeatFlowArrows = value; } }
		public bool DrawSchematicRepresentation { get { return drawSchematicRepresentation; } set { drawSchematicRepresentation = value; } }
		public bool DrawFillElements { get { return drawFillElements; } set { drawFillElements = value; } }
		/// <summary>Temperature step between two isotherms in K.</summary>
		public double DrawIsoStepDistance { get { return drawIsoStepDistance; } set { drawIsoStepDistance = value; } }
		/// <summary>Number of heat flow lines over the whole heat flow range.</summary>
		public int DrawHeatFlowIsoStepCount { get { return drawHeatFlowIsoStepCount; } set { drawHeatFlowIsoStepCount = value; } }
		/// <summary>
		/// The arrow settings have defaults of 0.02 for the grid distance and 0.015 for the maximum
		/// length. They are stored in the file and the configuration as plain doubles.
		/// </summary>
		public double DrawHeatFlowArrowGridDist { get { return drawHeatFlowArrowGridDist; } set { drawHeatFlowArrowGridDist = value; } }
		public double DrawHeatFlowArrowMaxLen { get { return drawHeatFlowArrowMaxLen; } set { drawHeatFlowArrowMaxLen = value; } }
		/// <summary>Whether each of the two free isotherms is drawn.</summary>
		public bool[] DrawFreeIsoWith { get { return drawFreeIsoWith; } }
		/// <summary>Temperatures of the two free isotherms.</summary>
		public double[] DrawFreeIsoTemp { get { return drawFreeIsoTemp; } }

		/// <summary>
		/// The fRsi input values are stored in file and configuration; the fRsiCalc ones further
		/// down are only copied between instances.
		/// </summary>
		public bool FRsiAutoTsi { get { return fRsiAutoTsi; } set { fRsiAutoTsi = value; } }
		public bool FRsiAutoTiTe { get { return fRsiAutoTiTe; } set { fRsiAutoTiTe = value; } }
		public double FRsiPosX { get { return fRsiPosX; } set { fRsiPosX = value; } }
		public double FRsiPosY { get { return fRsiPosY; } set { fRsiPosY = value; } }
		public double FRsiTsi { get { return fRsiTsi; } set { fRsiTsi = value; } }
		public double FRsiTe { get { return fRsiTe; } set { fRsiTe = value; } }
		public double FRsiTi { get { return fRsiTi; } set { fRsiTi = value; } }
		public double FRsiMinValue { get { return fRsiMinValue; } set { fRsiMinValue = value; } }
		public double FRsiCalcTsi { get { return fRsiCalcTsi; } set { fRsiCalcTsi = value; } }
		public double FRsiCalcTe { get { return fRsiCalcTe; } set { fRsiCalcTe = value; } }
		public double FRsiCalcTi { get { return fRsiCalcTi; } set { fRsiCalcTi = value; } }
		public double FRsiCalcPosX { get { return fRsiCalcPosX; } set { fRsiCalcPosX = value; } }
		public double FRsiCalcPosY { get { return fRsiCalcPosY; } set { fRsiCalcPosY = value; } }

		/// <summary>
		/// PrintPixelWidth1 and PrintPixelHeight1 default to 1000 by 800 and are stored with the
		/// other print values.
		/// </summary>
		public double PrintBorderTop { get { return printBorderTop; } set { printBorderTop = value; } }
		public bool PrintDependedFromScale { get { return printDependedFromScale; } set { printDependedFromScale = value; } }
		public int PrintPixelWidth1 { get { return printPixelWidth1; } set { printPixelWidth1 = value; } }
		public int PrintPixelHeight1 { get { return printPixelHeight1; } set { printPixelHeight1 = value; } }
		/// <summary>Which object types the printed pictures show.</summary>
		public PictureSettingProperties PictureSettings { get { return pictureSettings; } set { pictureSettings = value; } }

		/// <summary>
		/// GenePosNum and GenePosName1 go only to the file, while GeneLength also goes to the
		/// configuration.
		/// </summary>
		public string GenePosNum { get { return genePosNum; } set { genePosNum = value; } }
		public string GenePosName1 { get { return genePosName1; } set { genePosName1 = value; } }
		public double GeneLength { get { return geneLength; } set { geneLength = value; } }
		/// <summary>Name of the view that shows the detail (see <see cref="SetViewName"/>).</summary>
		public string ViewName { get { return viewName; } }


		#endregion properties

		#region methods

		/// <summary>
		/// Scale of the drawn result elements; 1 draws them as they are.
		/// </summary>
		public double GetElementScale()
		{
			// Returns the field unchanged; see the field for why it normally holds 1.0.
			return elementScale;
		}

		/// <summary>
		/// The temperatures of the free isotherms that are switched on.
		/// </summary>
		public float[] GetFreeIsothermesTemperatures()
		{
			// Only enabled entries are collected, and each is narrowed from double to float. With
			// the defaults, both flags are false, so the result is empty. With flags {true,
			// false}, the result is {12.6f}.
			List<float> list = new List<float>();
			for (int i = 0; i < drawFreeIsoWith.Length; i++)
			{
				if (drawFreeIsoWith[i])
				{
					list.Add((float)drawFreeIsoTemp[i]);
				}
			}
			return list.ToArray();
		}

		/// <summary>
		/// Keeps the name of the view that shows this detail.
		/// </summary>
		public void SetViewName(IView view)
		{
			// A null view leaves the name that was stored before.
			if (view != null)
			{
				viewName = view.ViewName;
			}
		}

		/// <summary>
		/// Sets what is drawn for a drawing state: a new detail shows its input (boxes, areas,
		/// boundaries, U-value sections), the FEM output shows the results (colours, isotherms,
		/// colour bar, legends), the printout shows the input areas with the results.
		/// </summary>
		public void SetDrawingElementsModus(ePsiThermDrawingModus modus)
		{
			// The enum is passed through as its int value, so both overloads share one switch.
			SetDrawingElementsModus((int)modus);
		}

		/// <summary>
		/// See <see cref="SetDrawingElementsModus(ePsiThermDrawingModus)"/>; the number is the
		/// value of <see cref="ePsiThermDrawingModus"/>.
		/// </summary>
		public void SetDrawingElementsModus(int modus)
		{
			// Any number that matches no case falls through the switch and leaves every flag as it
			// was. The cases do not set the same flags: PRINTOUT leaves the heat flow flags alone,
			// and FEMOUTPUT leaves heat sources, FEM elements, the print box and the heat flow
			// flags as they were.
			switch ((ePsiThermDrawingModus)modus)
			{
			// For the printout, the detail box, heat sources, boundaries, U-value sections and the
			// print box are hidden. The areas stay on, together with colours, isotherms, the
			// colour bar and both legends.
			case ePsiThermDrawingModus.PRINTOUT:
				drawDetailBox = false;
				drawSuperElements = true;
				drawHeatSourceElements = false;
				drawBoundary = false;
				drawUValueSectionElements = false;
				drawFEMElements = false;
				drawFillColor = true;
				drawIsotherms = true;
				drawLabels = true;
				drawPrintBox = false;
				drawColorBar = true;
				drawMateriallegend = true;
				drawBoundaryLegend = true;
				break;
			// A new detail shows only its input and switches every result flag off, including the
			// three heat flow flags.
			case ePsiThermDrawingModus.OnNewPsiDetail:
				drawDetailBox = true;
				drawSuperElements = true;
				drawHeatSourceElements = true;
				drawBoundary = true;
				drawUValueSectionElements = true;
				drawFEMElements = false;
				drawFillColor = false;
				drawIsotherms = false;
				drawLabels = true;
				drawPrintBox = true;
				drawColorBar = false;
				drawMateriallegend = false;
				drawBoundaryLegend = false;
				drawHeatFlow = false;
				drawHeatFlowIsotherms = false;
				drawHeatFlowArrows = false;
				break;
			// Switches the result views on while keeping the input outlines visible.
			case ePsiThermDrawingModus.FEMOUTPUT:
				drawDetailBox = true;
				drawSuperElements = true;
				drawBoundary = true;
				drawUValueSectionElements = true;
				drawFillColor = true;
				drawIsotherms = true;
				drawLabels = true;
				drawColorBar = true;
				drawMateriallegend = true;
				drawBoundaryLegend = true;
				break;
			}
		}

		/// <summary>
		/// Takes over all values of the given properties.
		/// </summary>
		public void CopyValuesFrom(PsiDetailProperties source)
		{
			// A null source leaves all values as they are. Otherwise the work goes to the source's
			// CopyValuesTo with this instance as the target.
			if (source != null)
			{
				source.CopyValuesTo(this);
			}
		}

		/// <summary>
		/// Casts without a check, so a source that is not a PsiDetailProperties throws
		/// InvalidCastException. Value fields and strings are assigned directly, while reference
		/// fields get new instances so the copy and its source share no mutable state.
		/// </summary>
		protected override void Copy(PsiThermProperties source)
		{
			PsiDetailProperties s = (PsiDetailProperties)source;
			calcType = s.calcType;
			modus = s.modus;
			calcWithMultiTemp = s.calcWithMultiTemp;
			calcWithFemCalculation = s.calcWithFemCalculation;
			calcCheckConvergence = s.calcCheckConvergence;
			calcWithAutoRefine = s.calcWithAutoRefine;
			calcAdaptiveTopologyOptimization = s.calcAdaptiveTopologyOptimization;
			calcUnsteady = s.calcUnsteady;
			calcLimitConvergence = s.calcLimitConvergence;
			calcMaxCntRefinesPerElement = s.calcMaxCntRefinesPerElement;
			calcPsiDeltaTemType = s.calcPsiDeltaTemType;
			calcPsiDeltaTemValue = s.calcPsiDeltaTemValue;
			calcClimaticInsideTemperature = s.calcClimaticInsideTemperature;
			calcClimaticOutsideTemperature = s.calcClimaticOutsideTemperature;
			solveType = s.solveType;
			// A new list, so adding lines to the protocol of one copy does not change the other.
			calcProtocolStrings = new List<string>(s.calcProtocolStrings);
			roomMatrix = CopyRoomMatrix(s.roomMatrix);
			moduleCalcType = s.moduleCalcType;
			moduleFrameTyp = s.moduleFrameTyp;
			moduleFrameMat = s.moduleFrameMat;
			moduleFRSiCorr = s.moduleFRSiCorr;
			modulePsiRefDet = s.modulePsiRefDet;
			modulePsiRefErs = s.modulePsiRefErs;
			// A new vector from the source, so moving the origin of one copy does not move the
			// other.
			origin = new Vector2(s.origin);
			size = s.size;
			elementScale = s.elementScale;
			drawDetailBox = s.drawDetailBox;
			drawSuperElements = s.drawSuperElements;
			drawHeatSourceElements = s.drawHeatSourceElements;
			drawBoundary = s.drawBoundary;
			drawUValueSectionElements = s.drawUValueSectionElements;
			drawFEMElements = s.drawFEMElements;
			drawMacroElements = s.drawMacroElements;
			drawFillColor = s.drawFillColor;
			drawIsotherms = s.drawIsotherms;
			drawIsoWithLettering = s.drawIsoWithLettering;
			drawLabels = s.drawLabels;
			drawPrintBox = s.drawPrintBox;
			drawColorBar = s.drawColorBar;
			drawMateriallegend = s.drawMateriallegend;
			drawBoundaryLegend = s.drawBoundaryLegend;
			drawEvaluationLines = s.drawEvaluationLines;
			drawHeatFlow = s.drawHeatFlow;
			drawHeatFlowIsotherms = s.drawHeatFlowIsotherms;
			drawHeatFlowArrows = s.drawHeatFlowArrows;
			drawSchematicRepresentation = s.drawSchematicRepresentation;
			drawFillElements = s.drawFillElements;
			drawIsoStepDistance = s.drawIsoStepDistance;
			drawHeatFlowIsoStepCount = s.drawHeatFlowIsoStepCount;
			drawHeatFlowArrowGridDist = s.drawHeatFlowArrowGridDist;
			drawHeatFlowArrowMaxLen = s.drawHeatFlowArrowMaxLen;
			// The arrays are cloned element by element, which is enough because bool and double
			// are value types.
			drawFreeIsoWith = (bool[])s.drawFreeIsoWith.Clone();
			drawFreeIsoTemp = (double[])s.drawFreeIsoTemp.Clone();
			fRsiAutoTsi = s.fRsiAutoTsi;
			fRsiAutoTiTe = s.fRsiAutoTiTe;
			fRsiPosX = s.fRsiPosX;
			fRsiPosY = s.fRsiPosY;
			fRsiTsi = s.fRsiTsi;
			fRsiTe = s.fRsiTe;
			fRsiTi = s.fRsiTi;
			fRsiMinValue = s.fRsiMinValue;
			fRsiCalcTsi = s.fRsiCalcTsi;
			fRsiCalcTe = s.fRsiCalcTe;
			fRsiCalcTi = s.fRsiCalcTi;
			fRsiCalcPosX = s.fRsiCalcPosX;
			fRsiCalcPosY = s.fRsiCalcPosY;
			printBorderTop = s.printBorderTop;
			printDependedFromScale = s.printDependedFromScale;
			printPixelWidth1 = s.printPixelWidth1;
			printPixelHeight1 = s.printPixelHeight1;
			// A null source setting becomes a fresh object instead of null, so the copy always
			// holds a picture settings instance.
			pictureSettings = s.pictureSettings == null ? new PictureSettingProperties() : s.pictureSettings.Clone();
			genePosNum = s.genePosNum;
			genePosName1 = s.genePosName1;
			geneLength = s.geneLength;
			viewName = s.viewName;
		}

		/// <summary>
		/// A copy of the room matrix of its own (through serialization), so that copies of the
		/// properties do not share their rooms.
		/// </summary>
		private static L2DRoomMatrix CopyRoomMatrix(L2DRoomMatrix source)
		{
			// A null room matrix stays null in the copy.
			if (source == null)
			{
				return null;
			}
			// Round-trips the matrix through BinaryFormatter, which works only while L2DRoomMatrix
			// and everything it references are serializable.
			using (MemoryStream stream = new MemoryStream())
			{
				BinaryFormatter formatter = new BinaryFormatter();
				formatter.Serialize(stream, source);
				// The position must be reset after writing, or Deserialize would start reading at
				// the end of the stream.
				stream.Position = 0;
				return (L2DRoomMatrix)formatter.Deserialize(stream);
			}
		}

		/// <summary>
		/// The stored values by key; the same keys are used for the file and for the defaults.
		/// </summary>
		private Dictionary<string, object> GetValues()
		{
			// A new dictionary is built on each call from the current field values. The keys are
			// the names in the file and in the configuration, and ReadValue must have a case with
			// exactly the same text for each one. Renaming a key makes existing files and
			// configurations fall back to the default for that value.
			Dictionary<string, object> v = new Dictionary<string, object>();
			// Enums are written as int so both stores hold plain numbers; ReadValue casts the
			// number back without checking that it is defined.
			v["CalcType"] = (int)calcType;
			v["Modus"] = (int)modus;
			v["CalcWithMultiTemp"] = calcWithMultiTemp;
			v["CalcWithFemCalculation"] = calcWithFemCalculation;
			v["CalcCheckConvergence"] = calcCheckConvergence;
			v["CalcWithAutoRefine"] = calcWithAutoRefine;
			v["CalcAdaptiveTopologyOptimization"] = calcAdaptiveTopologyOptimization;
			v["CalcUnsteady"] = calcUnsteady;
			v["CalcLimitConvergence"] = calcLimitConvergence;
			v["CalcMaxCntRefinesPerElement"] = calcMaxCntRefinesPerElement;
			v["CalcPsiDeltaTemType"] = (int)calcPsiDeltaTemType;
			v["CalcPsiDeltaTemValue"] = calcPsiDeltaTemValue;
			v["CalcClimaticInsideTemperature"] = calcClimaticInsideTemperature;
			v["CalcClimaticOutsideTemperature"] = calcClimaticOutsideTemperature;
			v["SolveType"] = (int)solveType;
			v["ModuleCalcType"] = (int)moduleCalcType;
			v["ModuleFrameTyp"] = (int)moduleFrameTyp;
			v["ModuleFrameMat"] = (int)moduleFrameMat;
			v["ModuleFRSiCorr"] = moduleFRSiCorr;
			v["ModulePsiRefDet"] = modulePsiRefDet;
			v["ModulePsiRefErs"] = modulePsiRefErs;
			v["Size"] = size;
			v["DrawDetailBox"] = drawDetailBox;
			v["DrawSuperElements"] = drawSuperElements;
			v["DrawHeatSourceElements"] = drawHeatSourceElements;
			v["DrawBoundary"] = drawBoundary;
			v["DrawUValueSectionElements"] = drawUValueSectionElements;
			v["DrawFEMElements"] = drawFEMElements;
			v["DrawMacroElements"] = drawMacroElements;
			v["DrawFillColor"] = drawFillColor;
			v["DrawIsotherms"] = drawIsotherms;
			v["DrawIsoWithLettering"] = drawIsoWithLettering;
			v["DrawLabels"] = drawLabels;
			v["DrawPrintBox"] = drawPrintBox;
			v["DrawColorBar"] = drawColorBar;
			v["DrawMateriallegend"] = drawMateriallegend;
			v["DrawBoundaryLegend"] = drawBoundaryLegend;
			v["DrawEvaluationLines"] = drawEvaluationLines;
			v["DrawHeatFlow"] = drawHeatFlow;
			v["DrawHeatFlowIsotherms"] = drawHeatFlowIsotherms;
			v["DrawHeatFlowArrows"] = drawHeatFlowArrows;
			v["DrawSchematicRepresentation"] = drawSchematicRepresentation;
			v["DrawFillElements"] = drawFillElements;
			v["DrawIsoStepDistance"] = drawIsoStepDistance;
			v["DrawHeatFlowIsoStepCount"] = drawHeatFlowIsoStepCount;
			v["DrawHeatFlowArrowGridDist"] = drawHeatFlowArrowGridDist;
			v["DrawHeatFlowArrowMaxLen"] = drawHeatFlowArrowMaxLen;
			// The arrays are split into separate keys, one per index, so their length must stay
			// two.
			v["DrawFreeIsoWith0"] = drawFreeIsoWith[0];
			v["DrawFreeIsoWith1"] = drawFreeIsoWith[1];
			v["DrawFreeIsoTemp0"] = drawFreeIsoTemp[0];
			v["DrawFreeIsoTemp1"] = drawFreeIsoTemp[1];
			v["FRsiAutoTsi"] = fRsiAutoTsi;
			v["FRsiAutoTiTe"] = fRsiAutoTiTe;
			v["FRsiPosX"] = fRsiPosX;
			v["FRsiPosY"] = fRsiPosY;
			v["FRsiTsi"] = fRsiTsi;
			v["FRsiTe"] = fRsiTe;
			v["FRsiTi"] = fRsiTi;
			v["FRsiMinValue"] = fRsiMinValue;
			v["PrintBorderTop"] = printBorderTop;
			v["PrintDependedFromScale"] = printDependedFromScale;
			v["PrintPixelWidth1"] = printPixelWidth1;
			v["PrintPixelHeight1"] = printPixelHeight1;
			v["GeneLength"] = geneLength;
			return v;
		}

		/// <summary>
		/// Sets the value stored under the key; an unknown key is ignored.
		/// </summary>
		private void ReadValue(string key, object o)
		{
			// Every case converts with Convert or a cast. Convert accepts any IConvertible value,
			// such as an int for a double. A value that cannot be converted throws; the
			// deserialization constructor catches that, but ReadConfig does not. Keys with no case
			// fall through and are ignored.
			switch (key)
			{
			case "CalcType": calcType = (ePsiThermTypeOfCalculation)Convert.ToInt32(o); break;
			case "Modus": modus = (ePsiThermModus)Convert.ToInt32(o); break;
			case "CalcWithMultiTemp": calcWithMultiTemp = Convert.ToBoolean(o); break;
			case "CalcWithFemCalculation": calcWithFemCalculation = Convert.ToBoolean(o); break;
			case "CalcCheckConvergence": calcCheckConvergence = Convert.ToBoolean(o); break;
			case "CalcWithAutoRefine": calcWithAutoRefine = Convert.ToBoolean(o); break;
			case "CalcAdaptiveTopologyOptimization": calcAdaptiveTopologyOptimization = Convert.ToBoolean(o); break;
			case "CalcUnsteady": calcUnsteady = Convert.ToBoolean(o); break;
			case "CalcLimitConvergence": calcLimitConvergence = Convert.ToDouble(o); break;
			case "CalcMaxCntRefinesPerElement": calcMaxCntRefinesPerElement = Convert.ToInt32(o); break;
			case "CalcPsiDeltaTemType": calcPsiDeltaTemType = (ePsiThermTypeOfDeltaTemperature)Convert.ToInt32(o); break;
			case "CalcPsiDeltaTemValue": calcPsiDeltaTemValue = Convert.ToDouble(o); break;
			case "CalcClimaticInsideTemperature": calcClimaticInsideTemperature = Convert.ToDouble(o); break;
			case "CalcClimaticOutsideTemperature": calcClimaticOutsideTemperature = Convert.ToDouble(o); break;
			case "SolveType": solveType = (StiffnessMatrixBase.SolverType)Convert.ToInt32(o); break;
			case "ModuleCalcType": moduleCalcType = (ePsiThermModuleCalcType)Convert.ToInt32(o); break;
			case "ModuleFrameTyp": moduleFrameTyp = (ePsiThermModuleFrameTyp)Convert.ToInt32(o); break;
			case "ModuleFrameMat": moduleFrameMat = (ePsiThermModuleFrameMat)Convert.ToInt32(o); break;
			case "ModuleFRSiCorr": moduleFRSiCorr = Convert.ToDouble(o); break;
			case "ModulePsiRefDet": modulePsiRefDet = Convert.ToDouble(o); break;
			case "ModulePsiRefErs": modulePsiRefErs = Convert.ToDouble(o); break;
			case "Size": size = Convert.ToDouble(o); break;
			case "DrawDetailBox": drawDetailBox = Convert.ToBoolean(o); break;
			case "DrawSuperElements": drawSuperElements = Convert.ToBoolean(o); break;
			case "DrawHeatSourceElements": drawHeatSourceElements = Convert.ToBoolean(o); break;
			case "DrawBoundary": drawBoundary = Convert.ToBoolean(o); break;
			case "DrawUValueSectionElements": drawUValueSectionElements = Convert.ToBoolean(o); break;
			case "DrawFEMElements": drawFEMElements = Convert.ToBoolean(o); break;
			case "DrawMacroElements": drawMacroElements = Convert.ToBoolean(o); break;
			case "DrawFillColor": drawFillColor = Convert.ToBoolean(o); break;
			case "DrawIsotherms": drawIsotherms = Convert.ToBoolean(o); break;
			case "DrawIsoWithLettering": drawIsoWithLettering = Convert.ToBoolean(o); break;
			case "DrawLabels": drawLabels = Convert.ToBoolean(o); break;
			case "DrawPrintBox": drawPrintBox = Convert.ToBoolean(o); break;
			case "DrawColorBar": drawColorBar = Convert.ToBoolean(o); break;
			case "DrawMateriallegend": drawMateriallegend = Convert.ToBoolean(o); break;
			case "DrawBoundaryLegend": drawBoundaryLegend = Convert.ToBoolean(o); break;
			case "DrawEvaluationLines": drawEvaluationLines = Convert.ToBoolean(o); break;
			case "DrawHeatFlow": drawHeatFlow = Convert.ToBoolean(o); break;
			case "DrawHeatFlowIsotherms": drawHeatFlowIsotherms = Convert.ToBoolean(o); break;
			case "DrawHeatFlowArrows": drawHeatFlowArrows = Convert.ToBoolean(o); break;
			case "DrawSchematicRepresentation": drawSchematicRepresentation = Convert.ToBoolean(o); break;
			case "DrawFillElements": drawFillElements = Convert.ToBoolean(o); break;
			case "DrawIsoStepDistance": drawIsoStepDistance = Convert.ToDouble(o); break;
			case "DrawHeatFlowIsoStepCount": drawHeatFlowIsoStepCount = Convert.ToInt32(o); break;
			case "DrawHeatFlowArrowGridDist": drawHeatFlowArrowGridDist = Convert.ToDouble(o); break;
			case "DrawHeatFlowArrowMaxLen": drawHeatFlowArrowMaxLen = Convert.ToDouble(o); break;
			case "DrawFreeIsoWith0": drawFreeIsoWith[0] = Convert.ToBoolean(o); break;
			case "DrawFreeIsoWith1": drawFreeIsoWith[1] = Convert.ToBoolean(o); break;
			case "DrawFreeIsoTemp0": drawFreeIsoTemp[0] = Convert.ToDouble(o); break;
			case "DrawFreeIsoTemp1": drawFreeIsoTemp[1] = Convert.ToDouble(o); break;
			case "FRsiAutoTsi": fRsiAutoTsi = Convert.ToBoolean(o); break;
			case "FRsiAutoTiTe": fRsiAutoTiTe = Convert.ToBoolean(o); break;
			case "FRsiPosX": fRsiPosX = Convert.ToDouble(o); break;
			case "FRsiPosY": fRsiPosY = Convert.ToDouble(o); break;
			case "FRsiTsi": fRsiTsi = Convert.ToDouble(o); break;
			case "FRsiTe": fRsiTe = Convert.ToDouble(o); break;
			case "FRsiTi": fRsiTi = Convert.ToDouble(o); break;
			case "FRsiMinValue": fRsiMinValue = Convert.ToDouble(o); break;
			case "PrintBorderTop": printBorderTop = Convert.ToDouble(o); break;
			case "PrintDependedFromScale": printDependedFromScale = Convert.ToBoolean(o); break;
			case "PrintPixelWidth1": printPixelWidth1 = Convert.ToInt32(o); break;
			case "PrintPixelHeight1": printPixelHeight1 = Convert.ToInt32(o); break;
			case "GeneLength": geneLength = Convert.ToDouble(o); break;
			// values kept only in the file
			case "CalcProtocolStrings": calcProtocolStrings = new List<string>((string[])o); break;
			// The deserialized object is taken over directly, without the deep copy that Copy
			// makes.
			case "RoomMatrix": roomMatrix = (L2DRoomMatrix)o; break;
			// Origin is split into its two coordinates because GetObjectData writes them
			// separately.
			case "OriginX": origin.x = Convert.ToDouble(o); break;
			case "OriginY": origin.y = Convert.ToDouble(o); break;
			case "PictureSettings": pictureSettings = (PictureSettingProperties)o; break;
			case "GenePosNum": genePosNum = (string)o; break;
			case "GenePosName1": genePosName1 = (string)o; break;
			case "ViewName": viewName = (string)o; break;
			}
		}

		/// <summary>
		/// Writes the settings, the position lettering and the protocol.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The base values are written first. SerializationInfo throws if a name is added
			// twice, so no key below may repeat a key written by the base.
			base.GetObjectData(info, context);
			foreach (KeyValuePair<string, object> pair in GetValues())
			{
				info.AddValue(pair.Key, pair.Value);
			}
			// The protocol is written as an array, matching the string[] cast in ReadValue.
			info.AddValue("CalcProtocolStrings", calcProtocolStrings.ToArray());
			info.AddValue("RoomMatrix", roomMatrix);
			info.AddValue("OriginX", origin.x);
			info.AddValue("OriginY", origin.y);
			info.AddValue("PictureSettings", pictureSettings);
			info.AddValue("GenePosNum", genePosNum);
			info.AddValue("GenePosName1", genePosName1);
			info.AddValue("ViewName", viewName);
		}

		/// <summary>
		/// Goes through the copy constructor, so the clone gets the same deep copies as Copy.
		/// </summary>
		public override object Clone()
		{
			return new PsiDetailProperties(this);
		}

		#endregion methods

		#region ICyDialogDefaultsProvider Member

		/// <summary>
		/// Reads the values from the category.
		/// </summary>
		protected override void ReadConfig(CyConfigCategory configCategory)
		{
			// Each value starts as the current field value before ReadEntry, so the value passed
			// to ReadValue is the current one unless ReadEntry replaces it. There is no try/catch
			// here, so a configuration entry that Convert cannot turn into the field type throws
			// out of this method.
			foreach (KeyValuePair<string, object> pair in GetValues())
			{
				object value = pair.Value;
				configCategory.ReadEntry(pair.Key, ref value);
				ReadValue(pair.Key, value);
			}
		}

		/// <summary>
		/// Writes the same values into the category.
		/// </summary>
		protected override void WriteConfig(CyConfigCategory configCategory)
		{
			// Writes exactly the keys of GetValues, so values that are kept only in the file never
			// reach the configuration.
			foreach (KeyValuePair<string, object> pair in GetValues())
			{
				configCategory.SetValue(pair.Key, pair.Value);
			}
		}

		#endregion ICyDialogDefaultsProvider Member
	}
}
