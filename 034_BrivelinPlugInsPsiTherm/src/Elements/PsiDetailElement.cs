/*
 * Models a 2D heat-conduction detail on a drawing foil and drives its calculation. It gathers the
 * material areas, boundaries, heat sources and module symbols on the foil, resolves overlapping
 * areas by drawing priority into the outline boundContur, and loads materials and boundary
 * conditions into a FemMesh2D. The calculation runs inside protocol dialogs, and the resulting
 * solver feeds temperature and heat flow plots that are built lazily and read by the drawing,
 * tooltip and lookup methods. The mesh, solvers, plots, outline and results form shared cached
 * state that ClearCache drops together, and OnBaseObjectNotification calls it when a child reports
 * that a new calculation is needed. InitWithSingleTemperature has to run before the border
 * helpers, because they read boundContur, and outline, plots and results are saved through
 * ISerializable at version 3.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Runtime.Serialization;
using System.Threading;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Brivelin.PlugIns.PsiTherm.Calculation;
using Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.ColorBar;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;
using Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Elements.Text;
using Brivelin.PlugIns.PsiTherm.Elements.Tools;
using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Mesh;
using Brivelin.PlugIns.PsiTherm.V2D;
using DraraLio;
using DraraLio.Fem2DHeat;
using DraraLio.Fem2DHeat.Plot;
using DraraLio.FemMath;
using DraraLio.FVM;
using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Kept in documents through ISerializable: GetObjectData and the protected constructor must
	/// use the same key names, and both treat version 3 as the current layout.
	/// </summary>
	[Serializable]
	public class PsiDetailElement : AECElement, ICloneable, ISerializable, IPsiThermElement, IPsiDetailElement
	{
		internal const double L = 0.005;

		/// <summary>
		/// Threshold used by ConvertPwertToObjects: a boundary value whose magnitude is above it
		/// becomes a type 3 condition carrying its reciprocal, and any smaller value takes one of
		/// the substitute branches there.
		/// </summary>
		internal const double F = 0.0051;

		/// <summary>
		/// Square border as a Poly3, built from GetBorderPoly on the first Insert2DRep and drawn
		/// there while no boundContur exists.
		/// </summary>
		private Poly3 poly;

		/// <summary>
		/// Union of all non-hole material pieces after overlap resolution, written by
		/// InitWithSingleTemperature. GetPoly2D, Insert2DRep, FindPointIsoValue and the border
		/// helpers read it, and those helpers (PointInExistingBoundaryPoints, CntPointOnBorder,
		/// CalculateMaterialCutInBoundLine) enumerate it directly, so it must be set before they
		/// run. ClearCache empties it and sets it to null.
		/// </summary>
		private Poly2ExList boundContur;

		/// <summary>
		/// Temperature plot of the last solution; GetFemPlot builds it lazily from femHeat or
		/// fvmHeat, it is saved with the document from version 3 on, and ClearCache drops it.
		/// </summary>
		private PlotElementList femPlot;

		/// <summary>
		/// Heat flow plot, built lazily by GetFlowPlot from femHeat and the temperature plot; saved
		/// and dropped like femPlot.
		/// </summary>
		private PlotHeatFlow flowPlot;

		/// <summary>
		/// Psi results; IsCalculated tests its total heat flow and boundary list,
		/// CalculateValuesWithFay replaces it, and ClearCache sets it to null.
		/// </summary>
		private ResultPsiValuesClass resultsPsiCalc;

		/// <summary>
		/// F-value results; IsCalculated and GetMyHeatBalanceColor read it, and ClearCache sets it
		/// to null.
		/// </summary>
		private ResultFValuesClass resultsFValCalc;

		private Vector2 posOfMinTempInside;

		/// <summary>
		/// Number of temperature groups among the boundaries, in the sense of
		/// CountMyTemperatureBCs; ClearCache resets it to 0.
		/// </summary>
		private int countOfDifferentTemperatureBCs;

		/// <summary>
		/// FEM solver of the current mesh; RefreshFEM creates it, and FemHeat and FemHeat2D both
		/// expose this same field.
		/// </summary>
		private HeatConduction2D femHeat;

		/// <summary>
		/// FVM solver, set through FvmHeat2D by CreateFvmCGoesOut; when both solvers exist,
		/// GetFemPlot builds the plot from this one last, so its plot wins.
		/// </summary>
		private IFvmHeat2D fvmHeat;

		/// <summary>
		/// Mesh that InitWithSingleTemperature fills with materials and boundary columns when it is
		/// passed in; ClearCache releases it and sets it to null.
		/// </summary>
		private FemMesh2D mesh2D;

		/// <summary>
		/// Protocol dialog of a running or just finished calculation; DoProgress writes into it,
		/// and the calculation methods close it and set it to null in their finally blocks.
		/// </summary>
		private PsiThermCalcProtocol protoForm;

		/// <summary>
		/// Set by CreateHeatArea and cleared by CreateHeatBoundary after it rebuilds boundContur,
		/// so a boundary created right after new areas is adjusted against the current outline.
		/// </summary>
		private bool isNeedToCalcSuperElementBoundarys;

		/// <summary>
		/// Object made by the last successful CreateHeatArea, CreateUValueSection or
		/// CreatePrintoutArea; each of those sets it to null when it fails, and CreateHeatBoundary
		/// does not touch it.
		/// </summary>
		private BaseObject lastCreatedObject;

		public Poly2ExList BoundContur
		{
			get
			{
				return boundContur;
			}
		}

		public PlotElementList FemPlot
		{
			get
			{
				return femPlot;
			}
			set
			{
				femPlot = value;
			}
		}

		public PlotHeatFlow FlowPlot
		{
			get
			{
				return flowPlot;
			}
			set
			{
				flowPlot = value;
			}
		}

		internal ResultPsiValuesClass ResultsPsiCalc
		{
			get
			{
				return resultsPsiCalc;
			}
			set
			{
				resultsPsiCalc = value;
			}
		}

		internal ResultFValuesClass ResultsFValCalc
		{
			get
			{
				return resultsFValCalc;
			}
			set
			{
				resultsFValCalc = value;
			}
		}

		public Vector2 PosOfMinTempInside
		{
			get
			{
				return posOfMinTempInside;
			}
			set
			{
				posOfMinTempInside = value;
			}
		}

		public int CountOfDifferentTemperatureBCs
		{
			get
			{
				return countOfDifferentTemperatureBCs;
			}
			set
			{
				countOfDifferentTemperatureBCs = value;
			}
		}

		/// <summary>
		/// Same field as FemHeat2D.
		/// </summary>
		public HeatConduction2D FemHeat
		{
			get
			{
				return femHeat;
			}
			set
			{
				femHeat = value;
			}
		}

		/// <summary>
		/// Builds a new detail whose first stored properties are the detail properties and whose
		/// second are the fill properties; PsiProps and FillProps each return the first entry of
		/// their type in objectProps.
		/// </summary>
		public PsiDetailElement(Document doc, Filled2DProperties properties2D, PsiDetailProperties properties)
			: base(doc)
		{
			base.ObjectVersion = 3;
			// The element stores clones, not the passed property objects.
			int c = base.objectProps.Add(properties.Clone() as BaseProperties);
			base.objectProps.Add(properties2D.Clone() as BaseProperties);
			base.objectViewSpecific = true;
		}

		/// <summary>
		/// Copy with a fresh guid, so it is a separate object in the document; CloneUndo returns
		/// the copy without assigning a new guid.
		/// </summary>
		public override object Clone()
		{
			PsiDetailElement psiDetailElement = new PsiDetailElement(this);
			psiDetailElement.objectGuid = Guid.NewGuid();
			return psiDetailElement;
		}

		/// <summary>
		/// Copies only what the base copy constructor copies: the outline, plot, solver, result and
		/// mesh fields of this class start empty, so a copy holds no result until it is computed
		/// again.
		/// </summary>
		public PsiDetailElement(PsiDetailElement source)
			: base(source)
		{
			base.ObjectVersion = 3;
		}

		/// <summary>
		/// Reads each value in its own try block, so a missing or unreadable key leaves only that
		/// field at its default while the rest still loads.
		/// </summary>
		protected PsiDetailElement(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			try
			{
				boundContur = (Poly2ExList)info.GetValue("BoundContur", typeof(Poly2ExList));
			}
			catch
			{
				boundContur = null;
			}
			try
			{
				// Documents below version 3 carry no plots, so both stay null and GetFemPlot and
				// GetFlowPlot rebuild them once a solver exists.
				if (base.ObjectVersion <= 2)
				{
					femPlot = null;
				}
				else
				{
					femPlot = (PlotElementList)info.GetValue("FemPlot", typeof(PlotElementList));
				}
			}
			catch
			{
				femHeat = null;
				fvmHeat = null;
			}
			try
			{
				if (base.ObjectVersion <= 2)
				{
					flowPlot = null;
				}
				else
				{
					flowPlot = (PlotHeatFlow)info.GetValue("FlowPlot", typeof(PlotHeatFlow));
				}
			}
			catch
			{
				femHeat = null;
			}
			try
			{
				resultsPsiCalc = (ResultPsiValuesClass)info.GetValue("ResultsPsiCalc", typeof(ResultPsiValuesClass));
				resultsFValCalc = (ResultFValuesClass)info.GetValue("ResultsFValCalc", typeof(ResultFValuesClass));
			}
			catch
			{
			}
			try
			{
				posOfMinTempInside = (Vector2)info.GetValue("PosOfMinTempInside", typeof(Vector2));
			}
			catch
			{
			}
			try
			{
				countOfDifferentTemperatureBCs = (int)info.GetValue("CountOfDifferentTemperatureBCs", typeof(int));
			}
			catch
			{
			}
			finally
			{
				// After loading, the element counts as version 3 whatever was read, so the next
				// save writes the current layout.
				base.ObjectVersion = 3;
			}
		}

		/// <summary>
		/// Tells callers that the detail belongs to the calculation; GetAllPsiObjects skips detail
		/// elements before asking this.
		/// </summary>
		public bool IsPartOfPsiTherm
		{
			get
			{
				return true;
			}
		}

		public bool NewCalculationIsNecessary
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Stores the climate choice in the detail properties. The enum is cast by its number, so
		/// eTypeOfClimateData and ePsiThermTypeOfDeltaTemperature must keep matching values. Only
		/// the free definition takes the two temperatures, and its difference is inside minus
		/// outside: 20 and -5 give 25. Any exception, such as missing properties, is swallowed.
		/// </summary>
		public void SetClimateData(eTypeOfClimateData typ, double t_outside, double t_inside)
		{
			try
			{
				PsiDetailProperties psiProps = PsiProps;
				psiProps.CalcPsiDeltaTemType = (ePsiThermTypeOfDeltaTemperature)typ;
				if (psiProps.CalcPsiDeltaTemType == ePsiThermTypeOfDeltaTemperature.freeDefination)
				{
					psiProps.CalcClimaticInsideTemperature = t_inside;
					psiProps.CalcClimaticOutsideTemperature = t_outside;
					psiProps.CalcPsiDeltaTemValue = t_inside - t_outside;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Adds a material area to the detail as a SuperElementPoly child, starting from the
		/// application's default properties for that type or fresh ones when none exist. Any
		/// exception returns false with lastCreatedObject cleared.
		/// </summary>
		public bool CreateHeatArea(Poly2 poly, IAECMaterial material, bool asHole, eMeshDensity typ, bool asWindow)
		{
			try
			{
				// Set first, so the next CreateHeatBoundary rebuilds boundContur and sees this
				// area.
				isNeedToCalcSuperElementBoundarys = true;
				Filled2DProperties fillProps = (Filled2DProperties)Application.BaseProps.FindBaseProperties(typeof(SuperElementPoly), 0, typeof(Filled2DProperties));
				if (fillProps == null)
				{
					fillProps = new Filled2DProperties(typeof(SuperElementPoly), 0, Filled2DType.Polygon);
				}
				SuperElementBaseProperties superProps = (SuperElementBaseProperties)Application.BaseProps.FindBaseProperties(typeof(SuperElementPoly), 0, typeof(SuperElementBaseProperties));
				if (superProps == null)
				{
					superProps = new SuperElementBaseProperties(typeof(SuperElementPoly), 0);
				}
				// The defaults are cloned so that this area's density, material, hole and window
				// settings are set on its own object.
				SuperElementBaseProperties newSuperProps = superProps.Clone() as SuperElementBaseProperties;
				// Maps the public density to the superelement density; any value not listed
				// becomes tenuous.
				switch (typ)
				{
				case eMeshDensity.veryTenuous:
					newSuperProps.MeshDensity = eSuperEleMeshDensity.veryTenuous;
					break;
				case eMeshDensity.tenuous:
					newSuperProps.MeshDensity = eSuperEleMeshDensity.tenuous;
					break;
				case eMeshDensity.middle:
					newSuperProps.MeshDensity = eSuperEleMeshDensity.middle;
					break;
				case eMeshDensity.gross:
					newSuperProps.MeshDensity = eSuperEleMeshDensity.gross;
					break;
				default:
					newSuperProps.MeshDensity = eSuperEleMeshDensity.tenuous;
					break;
				}
				(newSuperProps.Material as AECMaterial).CopyValuesFrom(material as AECMaterial);
				// Takes the fill pattern from the material; if this throws, the area is created
				// with the default fill properties found or made above.
				try
				{
					fillProps = fillProps.Clone() as Filled2DProperties;
					fillProps.FillProps.CopyValuesFrom(((IMaterialInfo)newSuperProps.Material).FillStyle);
				}
				catch
				{
				}
				newSuperProps.IsHole = asHole;
				newSuperProps.IsWindow4108 = asWindow;
				Poly3 polygon = new Poly3(poly);
				SuperElementPoly superElementPoly = new SuperElementPoly(Document, true, polygon, fillProps, newSuperProps);
				// The area points back to the detail, which GetParent reads in
				// OnBaseObjectNotification, and the detail records a reference that
				// RemoveAllReferences later removes.
				superElementPoly.ParentObj = this;
				superElementPoly.ParentObj.AddReferenceToSuperelement(superElementPoly);
				lastCreatedObject = superElementPoly;
				// Inserted into the map of the detail's view without an undo entry; without a
				// ParentView the exception makes the method return false.
				Document.InsertExclusively(superElementPoly, ParentView.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
				return true;
			}
			catch
			{
				lastCreatedObject = null;
				return false;
			}
		}

		/// <summary>
		/// Adds a boundary as a BoundaryElement child with the given colour, text and psi and f
		/// temperatures and surface values. Only the first two points decide the line the polygon
		/// is adjusted against, so it needs at least two points; with fewer, the index exception
		/// returns false.
		/// </summary>
		public bool CreateHeatBoundary(BoundaryType type, Poly2 poly, Color color, string text, double psiTemp, double psiRs, double fTemp, double fRs)
		{
			try
			{
				Poly3 polygon = new Poly3(poly);
				// Areas added since the last boundary are first merged into boundContur, because
				// the boundary is adjusted to that outline.
				if (isNeedToCalcSuperElementBoundarys)
				{
					InitFromData(null);
					isNeedToCalcSuperElementBoundarys = false;
				}
				Vector2 start = new Vector2(polygon.Points[0]);
				Vector2 end = new Vector2(polygon.Points[1]);
				Line2 line = ToolBoundaryNPts.GetBoundaryLine(this, start, end);
				ToolBoundaryNPts.AdjustBoundaryPolygon(start, end, polygon, line);
				BoundaryType boundaryType = BoundaryType.free;
				// Inside types map to insideFree and outside types to outsideFree; adiabat and
				// every other type end up as free, the initial value.
				switch (type)
				{
				case BoundaryType.inside:
				case BoundaryType.insideFree:
					boundaryType = BoundaryType.insideFree;
					break;
				case BoundaryType.outside:
				case BoundaryType.outsideFree:
					boundaryType = BoundaryType.outsideFree;
					break;
				case BoundaryType.adiabat:
					break;
				default:
					boundaryType = BoundaryType.free;
					break;
				}
				// The mapped enum value also serves as the property index of both property
				// objects.
				int typeIndex = (int)boundaryType;
				Filled2DProperties fillProps = new Filled2DProperties(typeof(BoundaryElement), (int)boundaryType, Filled2DType.Polygon);
				BoundaryPropertries boundProps = new BoundaryPropertries(typeof(BoundaryElement), typeIndex, boundaryType);
				boundProps.Data.color = color;
				boundProps.Data.name2 = text;
				boundProps.Data.psiTemp = psiTemp;
				boundProps.Data.psiRs = psiRs;
				boundProps.Data.fTemp = fTemp;
				boundProps.Data.fRs = fRs;
				bool viewSpecific = true;
				BoundaryElement boundaryElement = new BoundaryElement(Document, viewSpecific, polygon, fillProps, boundProps);
				boundaryElement.ParentObj = this;
				boundaryElement.ParentObj.AddReferenceToSuperelement(boundaryElement);
				Document.InsertExclusively(boundaryElement, ParentView.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Adds a U-value section between p1 and p2 whose U-value is computed (IsFreeUValue false);
		/// any exception returns false with lastCreatedObject cleared.
		/// </summary>
		public bool CreateUValueSection(Vector2 p1, Vector2 p2, string text, double lenght, double FxValue)
		{
			try
			{
				UValueSectionProperties uValueProps = (UValueSectionProperties)Application.BaseProps.FindBaseProperties(typeof(UValueSectionElement), 0);
				if (uValueProps == null)
				{
					uValueProps = new UValueSectionProperties(typeof(UValueSectionElement), 0);
				}
				uValueProps = uValueProps.Clone() as UValueSectionProperties;
				uValueProps.IsFreeUValue = false;
				uValueProps.Lettering = text;
				uValueProps.UValueLenght = lenght;
				uValueProps.FxTypeIndex = 0;
				uValueProps.FxValue = FxValue;
				bool viewSpecific = true;
				UValueSectionElement uValueSectionElement = new UValueSectionElement(Document, viewSpecific, new Vector3(p1), new Vector3(p2), uValueProps);
				lastCreatedObject = uValueSectionElement;
				// The number is taken before insertion, so it is one past the sections already on
				// the foil: with two existing sections the new one gets 3.
				// InitWithSingleTemperature later renumbers all sections in foil order.
				BaseObjectCollList uValueSectionList = GetUValueSectionList();
				uValueSectionElement.UValProps.SetLettering2(uValueSectionList.Count + 1);
				Document.InsertExclusively(uValueSectionElement, ParentView.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
				// Calculated after insertion; the outcome of Calc does not change the return
				// value.
				bool calculated = uValueSectionElement.Calc(uValueSectionElement.UValProps);
				return true;
			}
			catch
			{
				lastCreatedObject = null;
				return false;
			}
		}

		/// <summary>
		/// Same as the other overload, but marks the U-value as free and stores the given value
		/// instead of computing it.
		/// </summary>
		public bool CreateUValueSection(Vector2 p1, Vector2 p2, string text, double lenght, double FxValue, double uValue)
		{
			try
			{
				UValueSectionProperties uValueProps = (UValueSectionProperties)Application.BaseProps.FindBaseProperties(typeof(UValueSectionElement), 0);
				if (uValueProps == null)
				{
					uValueProps = new UValueSectionProperties(typeof(UValueSectionElement), 0);
				}
				uValueProps = uValueProps.Clone() as UValueSectionProperties;
				uValueProps.IsFreeUValue = true;
				uValueProps.Lettering = text;
				uValueProps.UValueLenght = lenght;
				uValueProps.UValue = uValue;
				uValueProps.FxTypeIndex = 0;
				uValueProps.FxValue = FxValue;
				bool viewSpecific = true;
				UValueSectionElement uValueSectionElement = new UValueSectionElement(Document, viewSpecific, new Vector3(p1), new Vector3(p2), uValueProps);
				lastCreatedObject = uValueSectionElement;
				BaseObjectCollList uValueSectionList = GetUValueSectionList();
				uValueSectionElement.UValProps.SetLettering2(uValueSectionList.Count + 1);
				Document.InsertExclusively(uValueSectionElement, ParentView.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
				uValueSectionElement.Calc(uValueSectionElement.UValProps);
				return true;
			}
			catch
			{
				lastCreatedObject = null;
				return false;
			}
		}

		/// <summary>
		/// Adds a print box whose corners may come in either order; Min and Max normalise them, so
		/// (2, 0) and (0, 1) give left 0, right 2, bottom 0, top 1.
		/// </summary>
		public bool CreatePrintoutArea(double minX, double minY, double maxX, double maxY)
		{
			try
			{
				double left = Math.Min(minX, maxX);
				double bottom = Math.Min(minY, maxY);
				double right = Math.Max(minX, maxX);
				double top = Math.Max(minY, maxY);
				// Corners go in the order top left, bottom left, bottom right, top right, all at
				// height 0.
				Vector3 topLeft = new Vector3(left, top, 0.0);
				Vector3 bottomLeft = new Vector3(left, bottom, 0.0);
				Vector3 bottomRight = new Vector3(right, bottom, 0.0);
				Vector3 topRight = new Vector3(right, top, 0.0);
				Filled2DProperties fillProps = (Filled2DProperties)Application.BaseProps.FindBaseProperties(typeof(PsiPrintBoxElement), 0, typeof(Filled2DProperties));
				if (fillProps == null)
				{
					fillProps = new Filled2DProperties(typeof(PsiPrintBoxElement), 0, Filled2DType.Polygon);
				}
				PsiPrintBoxElement psiPrintBoxElement = new PsiPrintBoxElement(Document, true, topLeft, bottomLeft, bottomRight, topRight, fillProps);
				lastCreatedObject = psiPrintBoxElement;
				Document.InsertExclusively(psiPrintBoxElement, ParentView.ViewMap, Torvolio.CyCore.Document.UndoMode.None);
				return true;
			}
			catch
			{
				lastCreatedObject = null;
				return false;
			}
		}

		public BaseObject LastObject
		{
			get
			{
				return lastCreatedObject;
			}
		}

		/// <summary>
		/// Maps the detail's calculation type to the public enum: fValue becomes fRSI and psiValue
		/// stays psiValue, while missing properties, any other type or an exception give error.
		/// </summary>
		public eCalculationType CalculationType
		{
			get
			{
				try
				{
					if (PsiProps == null)
					{
						return eCalculationType.error;
					}
					if (PsiProps.CalcType == ePsiThermTypeOfCalculation.fValue)
					{
						return eCalculationType.fRSI;
					}
					if (PsiProps.CalcType == ePsiThermTypeOfCalculation.psiValue)
					{
						return eCalculationType.psiValue;
					}
					return eCalculationType.error;
				}
				catch
				{
					return eCalculationType.error;
				}
			}
			// Only psiValue and fRSI are applied, each followed by a refresh of the views; error
			// and other values change nothing.
			set
			{
				if (PsiProps != null)
				{
					switch (value)
					{
					case eCalculationType.psiValue:
						PsiProps.CalcType = ePsiThermTypeOfCalculation.psiValue;
						PsiTherm.UpdateViews();
						break;
					case eCalculationType.fRSI:
						PsiProps.CalcType = ePsiThermTypeOfCalculation.fValue;
						PsiTherm.UpdateViews();
						break;
					}
				}
			}
		}

		/// <summary>
		/// Only 2D view maps are zoomed; a missing view or map throws inside the try and is
		/// ignored.
		/// </summary>
		public void ZoomAll()
		{
			try
			{
				ViewMap2D viewMap2D = ParentView.ViewMap as ViewMap2D;
				if (viewMap2D != null)
				{
					viewMap2D.ZoomAll();
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// The view is known only when the foil is a BView2D; for any other foil this is null, and
		/// the creation methods then fail at insertion.
		/// </summary>
		public IView ParentView
		{
			get
			{
				BView2D bView2D = Foil as BView2D;
				if (bView2D != null)
				{
					return bView2D.View;
				}
				return null;
			}
		}

		public Document ParentDocument
		{
			get
			{
				return Document;
			}
		}

		public BFoil ParentFoil
		{
			get
			{
				return Foil;
			}
		}

		/// <summary>
		/// Stores position number and name in the detail properties and refreshes the views;
		/// without properties nothing happens.
		/// </summary>
		public void SetPostionLettering(string posNum, string posName)
		{
			if (PsiProps != null)
			{
				PsiProps.GenePosNum = posNum;
				PsiProps.GenePosName1 = posName;
				PsiTherm.UpdateViews();
			}
		}

		/// <summary>
		/// The detail refuses every kind of modification asked of it.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			return false;
		}

		/// <summary>
		/// Drops every derived result: mesh, outline, solvers, plots, room matrix heat flows,
		/// clipped module boundaries, evaluation curves and results. Afterwards the border helpers
		/// need InitWithSingleTemperature again. PsiProps must exist, since its room matrix is read
		/// without a null check.
		/// </summary>
		internal void ClearCache()
		{
			if (mesh2D != null)
			{
				mesh2D.Release();
				mesh2D = null;
			}
			if (boundContur != null)
			{
				boundContur.Clear();
				boundContur = null;
			}
			femHeat = null;
			fvmHeat = null;
			femPlot = null;
			flowPlot = null;
			if (PsiProps.RoomMatrix != null)
			{
				PsiProps.RoomMatrix.ClearHeatFlows();
			}
			if (Foil != null)
			{
				// Module symbols keep their clipped boundaries from the last initialisation;
				// emptying them lets the next run clip afresh.
				foreach (PsiModuleSymbol symbol in InitModuleSymbols(((BGroup)Foil).BaseObjectList))
				{
					if (symbol.clippedBounds != null)
					{
						symbol.clippedBounds.Clear();
					}
				}
				// The foil list is copied before iterating, so the loop works on a snapshot.
				foreach (IBaseObject evaluationLine in ((BGroup)Foil).BaseObjectList.ToArray().ToList().FindAll(o => o is EvaluationLineElement).ToList())
				{
					((EvaluationLineElement)evaluationLine).SetCurvePoints(null);
				}
			}
			resultsFValCalc = null;
			resultsPsiCalc = null;
			posOfMinTempInside = null;
			countOfDifferentTemperatureBCs = 0;
		}

		/// <summary>
		/// Keeps the detail in step with its children: areas, rectangles, boundaries, heat sources
		/// and module symbols. Events from any other sender are ignored.
		/// </summary>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (!(eventArgs.Sender is SuperElementPoly) && !(eventArgs.Sender is SuperElementRect) && !(eventArgs.Sender is BoundaryElement) && !(eventArgs.Sender is HeatSourceElement) && !(eventArgs.Sender is PsiModuleSymbol))
			{
				return;
			}
			switch (eventArgs.Description)
			{
			case BaseObjectEventDescription.Created:
			case BaseObjectEventDescription.Deleted:
			case BaseObjectEventDescription.Changed:
			case BaseObjectEventDescription.Moved:
			case BaseObjectEventDescription.Rotated:
			case BaseObjectEventDescription.Scaled:
			case BaseObjectEventDescription.Mirrored:
			case BaseObjectEventDescription.Stretched:
			case BaseObjectEventDescription.PropertiesChanged:
			case BaseObjectEventDescription.Replaced:
			{
				// GetParent knows only areas, rectangles and boundaries; heat sources and module
				// symbols give null here and take the foil check below.
				if (Equals(GetParent(eventArgs.Sender)))
				{
					// The cast requires each of the five sender types to implement
					// IPsiThermElement; only a sender reporting that a new calculation is
					// necessary clears the results.
					if (((IPsiThermElement)eventArgs.Sender).NewCalculationIsNecessary)
					{
						ClearCache();
					}
					// IntegerObject event data with a value of 2 or more skips the rebuild and
					// redraw, so a value of 3 leaves the outline as it was; without such data the
					// count is taken as 1 and the detail is rebuilt.
					IntegerObject counter = eventArgs.Data as IntegerObject;
					if ((counter != null ? counter.Value : 1) < 2)
					{
						InitFromData(null);
						UpdateDrawing(null, PsiProps);
					}
					break;
				}
				// A sender not linked to this detail still triggers a rebuild when this is the
				// first detail found on the same foil.
				PsiDetailElement detailElement = Find(Foil);
				if (detailElement != null && detailElement == this)
				{
					if (((IPsiThermElement)eventArgs.Sender).NewCalculationIsNecessary)
					{
						ClearCache();
					}
					InitFromData(null);
					UpdateDrawing(null, PsiProps);
				}
				break;
			}
			// After an undo, results are rebuilt only for the detail's own children, and only when
			// a temperature plot exists.
			case BaseObjectEventDescription.Undone:
				if (Equals(GetParent(eventArgs.Sender)) && femPlot != null)
				{
					ClearCache();
					InitFromData(null);
					UpdateDrawing(null, PsiProps);
				}
				break;
			}
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
		}

		/// <summary>
		/// Undo copy: unlike Clone, no new guid is assigned here.
		/// </summary>
		public override object CloneUndo()
		{
			return new PsiDetailElement(this);
		}

		/// <summary>
		/// Writes the same keys the protected constructor reads; the version is set before the base
		/// writes its data, so the saved version is 3.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.ObjectVersion = 3;
			base.GetObjectData(info, context);
			info.AddValue("BoundContur", boundContur);
			info.AddValue("FemPlot", femPlot);
			info.AddValue("FlowPlot", flowPlot);
			info.AddValue("ResultsPsiCalc", resultsPsiCalc);
			info.AddValue("ResultsFValCalc", resultsFValCalc);
			info.AddValue("PosOfMinTempInside", posOfMinTempInside);
			info.AddValue("CountOfDifferentTemperatureBCs", countOfDifferentTemperatureBCs);
		}

		/// <summary>
		/// Gives a loaded detail properties when it has none, taking the application's defaults or
		/// fresh ones, then lets the loaded plots reconnect their elements to their parents.
		/// </summary>
		public override void OnDeserializationFinished()
		{
			if (PsiProps == null)
			{
				PsiDetailProperties psiDetailProperties = (PsiDetailProperties)Application.BaseProps.FindBaseProperties(typeof(PsiDetailElement), 0, typeof(PsiDetailProperties));
				if (psiDetailProperties == null)
				{
					psiDetailProperties = new PsiDetailProperties(typeof(PsiDetailElement), 0);
				}
				Properties.Add(psiDetailProperties);
			}
			base.OnDeserializationFinished();
			if (femPlot != null)
			{
				femPlot.ElementsSetParent();
			}
			if (flowPlot != null)
			{
				// The heat flow plot is unlocked and its elements are reconnected through its
				// PlotElementList base.
				flowPlot.Unlock();
				((PlotElementList)flowPlot).ElementsSetParent();
			}
		}

		/// <summary>
		/// Outline for 2D views other than section views: the single contour when the union has one
		/// area, else the square border. Section views and exceptions fall back to the base
		/// outline.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			try
			{
				if (!(viewMan is ViewManSection))
				{
					if (boundContur != null)
					{
						if (boundContur.Count == 1)
						{
							// Only the first contour of that area is returned, so holes in it are
							// not part of the outline.
							return boundContur[0].Contours[0];
						}
					}
					return GetBorderPoly();
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
			}
			return base.GetPoly2D(viewMan);
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Nothing is drawn unless the element is view specific; section views get nothing from
			// here either.
			if (!base.IsViewSpecific)
			{
				return;
			}
			if (poly == null)
			{
				// Built once and kept, from the square border at height 0.
				poly = new Poly3(GetBorderPoly(), 0.0);
			}
			if (!(viewMan is ViewManSection))
			{
				PsiDetailProperties dSProperties = PsiProps;
				if (boundContur != null)
				{
					// With an outline, its edges are drawn as separate segments; without one, the
					// dashed light gray square is drawn.
					DrawItems(this, boundContur, viewMan, FillProps.LineProps);
				}
				else
				{
					// These assignments change the element's own fill properties, so the style
					// stays after drawing.
					FillProps.FillProps.FillStyle = FillStyle.NoFill;
					FillProps.LineProps.PenStyle = PenStyle.DashDot;
					FillProps.LineProps.LineColor = Color.LightGray;
					viewMan.InsertPoly3(this, poly, FillProps.LineProps, FillProps.FillProps, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snappable);
				}
				// Reset on every draw in a non-section view.
				dSProperties.DrawMacroElements = false;
			}
		}

		/// <summary>
		/// Draws each contour of each area as a closed loop of segments; the modulo joins the last
		/// point to the first, so four points give 0-1, 1-2, 2-3 and 3-0.
		/// </summary>
		internal static void DrawItems(BaseObject owner, Poly2ExList cont, ViewMan2D viewMan, LineProperties lineProps)
		{
			IEnumerator<Poly2Ex> enumerator = cont.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					IPoly2Enumerator enumerator2 = enumerator.Current.Contours.GetEnumerator();
					try
					{
						while (enumerator2.MoveNext())
						{
							Poly2 current = enumerator2.Current;
							for (int i = 0; i < current.Points.Count; i++)
							{
								int index = (i + 1) % current.Points.Count;
								viewMan.InsertLineSegment(owner, current.Points[i], current.Points[index], lineProps, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snappable);
							}
						}
					}
					finally
					{
						if (enumerator2 is IDisposable disposable)
						{
							disposable.Dispose();
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable2)
				{
					disposable2.Dispose();
				}
			}
		}

		/// <summary>
		/// Returns the first edge that Vector2.IsPointOnLine accepts for the point within 1e-5, or
		/// null; FindPointIsoValue uses it to find the material edge an isotherm ends on.
		/// </summary>
		private Line2 FindMaterialLine(Line2List aLines, Vector2 atPoint2)
		{
			new Vector2();
			ILine2Enumerator enumerator = aLines.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Line2 current = enumerator.Current;
					if (Vector2.IsPointOnLine(atPoint2, current.p1, current.p2, 1E-05))
					{
						return current;
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			return null;
		}

		/// <summary>
		/// True when the point lies within 1e-5 on a segment of any listed boundary. Boundaries are
		/// open polylines, so each is tested on Count - 1 segments with no closing segment.
		/// </summary>
		private bool IsLineBoundary(List<BoundaryElement> Bounds, Vector2 atPoint)
		{
			Vector3 atPoint2 = new Vector3(atPoint.x, atPoint.y, 0.0);
			using (List<BoundaryElement>.Enumerator enumerator = Bounds.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					BoundaryElement current = enumerator.Current;
					Poly3 polygon = current.Polygon;
					for (int i = 0; i < polygon.Points.Count - 1; i++)
					{
						if (Vector3.OnLineSegment(atPoint2, polygon.Points[i], polygon.Points[i + 1], 1E-05))
						{
							return true;
						}
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Rebuilds the heat flow arrows of the flow plot with the grid distance and arrow length of
		/// the properties.
		/// </summary>
		internal void CreateHeatFlowArrowPositions()
		{
			// Without a heat flow plot and without a FEM solver there is nothing to build from, so
			// all cached results are dropped; the plot itself is built only in GetFlowPlot.
			if (flowPlot == null)
			{
				if (femHeat == null)
				{
					ClearCache();
				}
			}
			if (flowPlot != null)
			{
				float atStepDistance = (float)PsiProps.DrawHeatFlowArrowGridDist;
				float atLength = (float)PsiProps.DrawHeatFlowArrowMaxLen;
				flowPlot.CalcHeatFlowVectors(atStepDistance, atLength);
			}
		}

		/// <summary>
		/// Rebuilds the isotherms (with their lettering) and the heat flow lines of the plots with the
		/// step distances of the properties.
		/// </summary>
		internal void FindPointIsoValue()
		{
			Vector2 isoLineStart = new Vector2();
			Vector2 isoLineEnd = new Vector2();
			// Recomputes the isotherms with the step distance and the free isotherm temperatures;
			// the lettering is rebuilt only when the properties ask for it.
			if (femPlot != null)
			{
				bool isoThermesCalculated = femPlot.CalcIsoThermes((float)PsiProps.DrawIsoStepDistance, PsiProps.GetFreeIsothermesTemperatures());
				if (PsiProps != null && PsiProps.DrawIsoWithLettering)
				{
					((List<PlotIsoThermPoly>)femPlot.IsoLetteringList).Clear();
					// Non-adiabatic boundaries only: isotherm ends lying on one of these get no
					// lettering.
					List<BoundaryElement> bounds = GetBounds(aInListLinesOnly: false);
					Line2List materialEdges = new Line2List();
					// Collects every edge of every contour of boundContur, which must be set; each
					// edge later carries in its Tag a PlotIsoThermPoly that gathers the isotherm
					// ends lying on it.
					IEnumerator<Poly2Ex> enumerator = BoundContur.GetEnumerator();
					try
					{
						while (enumerator.MoveNext())
						{
							IPoly2Enumerator enumerator2 = enumerator.Current.Contours.GetEnumerator();
							try
							{
								while (enumerator2.MoveNext())
								{
									Poly2 contour = enumerator2.Current;
									materialEdges.AddRange(contour.GetEdges());
								}
							}
							finally
							{
								if (enumerator2 is IDisposable disposable)
								{
									disposable.Dispose();
								}
							}
						}
					}
					finally
					{
						if (enumerator is IDisposable disposable2)
						{
							disposable2.Dispose();
						}
					}
					List<PlotIsoThermPoly> isoThermPolys = new PlotList<PlotIsoThermPoly>();
					isoThermPolys.AddRange(femPlot.IsoThermList);
					isoThermPolys.AddRange(femPlot.IsoThermListFix);
					foreach (PlotIsoThermPoly isoThermPoly in isoThermPolys)
					{
						// An isotherm with a single node has no separate ends and is skipped.
						if (((List<HeatNode>)isoThermPoly.nodes).Count <= 1)
						{
							continue;
						}
						HeatNode startNode = ((List<HeatNode>)isoThermPoly.nodes)[0];
						HeatNode endNode = ((List<HeatNode>)isoThermPoly.nodes)[((List<HeatNode>)isoThermPoly.nodes).Count - 1];
						isoLineStart.x = startNode.X;
						isoLineStart.y = startNode.Y;
						isoLineEnd.x = endNode.X;
						isoLineEnd.y = endNode.Y;
						// Each end on a material edge and not on a non-adiabatic boundary is added
						// to that edge's collector; the first end found on an edge creates it.
						Line2 materialEdge = FindMaterialLine(materialEdges, isoLineStart);
						if (materialEdge != null && !IsLineBoundary(bounds, isoLineStart))
						{
							if (materialEdge.Tag == null)
							{
								materialEdge.Tag = new PlotIsoThermPoly();
							}
							((List<HeatNode>)((PlotIsoThermPoly)materialEdge.Tag).nodes).Add(startNode);
						}
						materialEdge = FindMaterialLine(materialEdges, isoLineEnd);
						if (materialEdge != null && !IsLineBoundary(bounds, isoLineEnd))
						{
							if (materialEdge.Tag == null)
							{
								materialEdge.Tag = new PlotIsoThermPoly();
							}
							((List<HeatNode>)((PlotIsoThermPoly)materialEdge.Tag).nodes).Add(endNode);
						}
					}
					// Only edges that gathered at least one end are lettered.
					Line2List letteredEdges = new Line2List();
					ILine2Enumerator enumerator_ = materialEdges.GetEnumerator();
					try
					{
						while (enumerator_.MoveNext())
						{
							Line2 edge = enumerator_.Current;
							if (edge.Tag is PlotIsoThermPoly)
							{
								letteredEdges.Add(edge);
							}
						}
					}
					finally
					{
						if (enumerator_ is IDisposable disposable3)
						{
							disposable3.Dispose();
						}
					}
					enumerator_ = letteredEdges.GetEnumerator();
					try
					{
						while (enumerator_.MoveNext())
						{
							Line2 edge = enumerator_.Current;
							PlotIsoThermPoly letteringPoly = edge.Tag as PlotIsoThermPoly;
							if (letteringPoly == null)
							{
								continue;
							}
							// Each gathered node gets its position along the edge from
							// FindLambdaPoint, and the nodes are sorted by it with a shell sort
							// whose gap halves each pass; for five nodes the gaps are 2 then 1.
							// Nodes and lambdas are swapped together so they stay paired.
							List<double> edgeLambdas = new List<double>();
							foreach (HeatNode node in (List<HeatNode>)letteringPoly.nodes)
							{
								Vector2 at = new Vector2(node.X, (double)node.Y);
								edgeLambdas.Add(FindLambdaPoint(at, edge.p1, edge.p2));
							}
							int count = ((List<HeatNode>)letteringPoly.nodes).Count;
							for (int gap = count / 2; gap > 0; gap /= 2)
							{
								for (int i = gap; i < count; i++)
								{
									for (int j = i - gap; j >= 0 && edgeLambdas[j] > edgeLambdas[j + gap]; j -= gap)
									{
										int index = j + gap;
										HeatNode value = ((List<HeatNode>)letteringPoly.nodes)[j];
										((List<HeatNode>)letteringPoly.nodes)[j] = ((List<HeatNode>)letteringPoly.nodes)[index];
										((List<HeatNode>)letteringPoly.nodes)[index] = value;
										double lambda = edgeLambdas[j];
										edgeLambdas[j] = edgeLambdas[index];
										edgeLambdas[index] = lambda;
									}
								}
							}
							((List<PlotIsoThermPoly>)femPlot.IsoLetteringList).Add(letteringPoly);
						}
					}
					finally
					{
						if (enumerator_ is IDisposable disposable4)
						{
							disposable4.Dispose();
						}
					}
				}
			}
			// Heat flow isotherms are spaced evenly over the plot's range: minT -5 and maxT 20
			// with 10 steps give a step of 2.5. A step count of 0 or less leaves them as they are.
			if (flowPlot != null)
			{
				float heatFlowTemperatureRange = flowPlot.maxT - flowPlot.minT;
				if (PsiProps.DrawHeatFlowIsoStepCount > 0)
				{
					flowPlot.CalcIsoThermes(heatFlowTemperatureRange / (float)PsiProps.DrawHeatFlowIsoStepCount);
				}
			}
		}

		/// <summary>
		/// Position of P's projection on the line P1–P2 as a fraction of P1P2: 0 at P1, 1 at P2,
		/// outside that range beyond the ends. For P1 (0, 0), P2 (2, 0) and P (0.5, 1) it is 1 / 4
		/// = 0.25. A degenerate edge returns 1e99, which sorts its points last.
		/// </summary>
		internal static double FindLambdaPoint(Vector2 P, Vector2 P1, Vector2 P2)
		{
			Vector2 edge = new Vector2(P2 - P1);
			double projection = edge.x * (P.x - P1.x) + edge.y * (P.y - P1.y);
			double edgeLengthSquared = edge.x * edge.x + edge.y * edge.y;
			if (edgeLengthSquared > 1E-14)
			{
				return projection / edgeLengthSquared;
			}
			return 1E+99;
		}

		/// <summary>
		/// Applies picture settings to a visibility set one type at a time. Module symbols are
		/// shown in all cases, heat sources only in an f-value calculation with their setting on,
		/// the base line setting also covers arcs, and the measure setting also covers measure
		/// texts.
		/// </summary>
		public static void SetVisibleObjectTypesByPictureSettingProperties(Visibility visi, PsiDetailProperties detailProps, PictureSettingProperties picSettingProps)
		{
			SetVisibility(visi, picSettingProps.SuperElementPoly, typeof(SuperElementPoly));
			SetVisibility(visi, picSettingProps.SuperElementRect, typeof(SuperElementRect));
			SetVisibility(visi, true, typeof(PsiModuleSymbol));
			SetVisibility(visi, picSettingProps.BoundaryElement, typeof(BoundaryElement));
			SetVisibility(visi, picSettingProps.PsiColorElement, typeof(PsiColorElement));
			SetVisibility(visi, picSettingProps.UvValueSectionElement, typeof(UValueSectionElement));
			SetVisibility(visi, picSettingProps.TemperatureLabel, typeof(TemperatureLabel));
			SetVisibility(visi, picSettingProps.ColorBarElement, typeof(ColorBarElement));
			bool showHeatSources = detailProps.CalcType == ePsiThermTypeOfCalculation.fValue && picSettingProps.HeatSourceElement;
			SetVisibility(visi, showHeatSources, typeof(HeatSourceElement));
			SetVisibility(visi, picSettingProps.PsiDetailElement, typeof(PsiDetailElement));
			SetVisibility(visi, picSettingProps.PsiIsoElement, typeof(PsiIsoElement));
			SetVisibility(visi, picSettingProps.PsiNetElement, typeof(PsiNetElement));
			SetVisibility(visi, picSettingProps.HeatFlowArrowElement, typeof(HeatFlowArrowElement));
			SetVisibility(visi, picSettingProps.HeatFlowColorElement, typeof(HeatFlowColorElement));
			SetVisibility(visi, picSettingProps.HeatFlowIsoElement, typeof(HeatFlowIsoElement));
			SetVisibility(visi, picSettingProps.BoundaryLegendElement, typeof(BoundaryLegendElement));
			SetVisibility(visi, picSettingProps.MaterialLegendElement, typeof(MaterialLegendElement));
			SetVisibility(visi, picSettingProps.BaseLine, typeof(BaseLine));
			SetVisibility(visi, picSettingProps.BaseLine, typeof(BaseArc));
			SetVisibility(visi, picSettingProps.GuideLine, typeof(BGuide));
			SetVisibility(visi, picSettingProps.BText, typeof(BText));
			SetVisibility(visi, picSettingProps.Measure, typeof(BMeasure));
			SetVisibility(visi, picSettingProps.Measure, typeof(BMeasureText));
		}

		/// <summary>
		/// Shows or hides one object type in the given visibility set.
		/// </summary>
		private static void SetVisibility(Visibility v, bool vis, Type t)
		{
			if (vis)
			{
				v.SetBaseObjectTypeVisible(t);
			}
			else
			{
				v.SetBaseObjectTypeInvisible(t);
			}
		}

		/// <summary>
		/// Finds the detail of a plot element: its Parent when that is a detail, else the first
		/// detail on the element's foil, which then adds the element as a child when it is not one
		/// already. Returns null when no detail is found or the element has no foil.
		/// </summary>
		public static PsiDetailElement GetParentFromPlotElement(AECElement plotEle)
		{
			PsiDetailElement psiDetailElement = plotEle.Parent as PsiDetailElement;
			if (psiDetailElement == null)
			{
				if (((BaseObject)plotEle).Foil != null)
				{
					psiDetailElement = Find(((BGroup)((BaseObject)plotEle).Foil).BaseObjectList);
					if (psiDetailElement != null && !psiDetailElement.Children.Contains(plotEle))
					{
						psiDetailElement.AddChildElement(plotEle, false);
					}
					if (psiDetailElement == null)
					{
						return null;
					}
				}
			}
			return psiDetailElement;
		}

		/// <summary>
		/// Applies the drawing switches of the detail properties to a view, the active one when
		/// none is given, then removes and reinserts all objects so the view is redrawn with the
		/// new visibility. Errors are logged, not raised.
		/// </summary>
		public static void UpdateDrawing(IView psiView, PsiDetailProperties p)
		{
			try
			{
				if (psiView == null)
				{
					psiView = Application.ActiveView;
				}
				Visibility viewVisibilities = psiView.ViewMap.ViewMan.ViewVisibilities;
				SetVisibility(viewVisibilities, p.DrawDetailBox, typeof(PsiDetailElement));
				SetVisibility(viewVisibilities, p.DrawSuperElements, typeof(SuperElementPoly));
				SetVisibility(viewVisibilities, p.DrawSuperElements, typeof(SuperElementRect));
				SetVisibility(viewVisibilities, p.DrawHeatSourceElements, typeof(HeatSourceElement));
				SetVisibility(viewVisibilities, p.DrawBoundary, typeof(BoundaryElement));
				SetVisibility(viewVisibilities, p.DrawUValueSectionElements, typeof(UValueSectionElement));
				SetVisibility(viewVisibilities, p.DrawFEMElements, typeof(PsiNetElement));
				SetVisibility(viewVisibilities, p.DrawFillColor, typeof(PsiColorElement));
				SetVisibility(viewVisibilities, p.DrawIsotherms, typeof(PsiIsoElement));
				SetVisibility(viewVisibilities, p.DrawLabels, typeof(TemperatureLabel));
				SetVisibility(viewVisibilities, p.DrawPrintBox, typeof(PsiPrintBoxElement));
				SetVisibility(viewVisibilities, p.DrawColorBar, typeof(ColorBarElement));
				SetVisibility(viewVisibilities, p.DrawMateriallegend, typeof(MaterialLegendElement));
				SetVisibility(viewVisibilities, p.DrawBoundaryLegend, typeof(BoundaryLegendElement));
				SetVisibility(viewVisibilities, p.DrawEvaluationLines, typeof(EvaluationLineElement));
				SetVisibility(viewVisibilities, p.DrawHeatFlow, typeof(HeatFlowColorElement));
				SetVisibility(viewVisibilities, p.DrawHeatFlowIsotherms, typeof(HeatFlowIsoElement));
				SetVisibility(viewVisibilities, p.DrawHeatFlowArrows, typeof(HeatFlowArrowElement));
				psiView.ViewMap.ViewMan.AdjustVisibility();
				psiView.ViewMap.ViewMan.RemoveAllObjects(false);
				psiView.ViewMap.ViewMan.InsertAllObjects();
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Debug);
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// Whether a result exists for the current calculation type. A single-temperature psi
		/// calculation needs psi results with a total heat flow above 0.001 in magnitude or at
		/// least one boundary entry; with several temperatures it needs a room matrix holding heat
		/// flows. An f-value calculation needs f results under the same test. Missing properties or
		/// any exception give false.
		/// </summary>
		public bool IsCalculated()
		{
			try
			{
				if (PsiProps.CalcType == ePsiThermTypeOfCalculation.psiValue)
				{
					if (!PsiProps.CalcWithMultiTemp)
					{
						if (ResultsPsiCalc == null)
						{
							return false;
						}
						// The totals are set by the convergence check; a run without it leaves its boundary flows.
						if (Math.Abs(ResultsPsiCalc.TotalHeatFlowBase) > 0.001 || ResultsPsiCalc.BoundaryListPsiValues.Count > 0)
						{
							return true;
						}
					}
					else if (PsiProps.RoomMatrix != null && !PsiProps.RoomMatrix.IsEmptyHeatflow)
					{
						return true;
					}
				}
				else
				{
					if (ResultsFValCalc == null)
					{
						return false;
					}
					if (Math.Abs(ResultsFValCalc.TotalHeatFlowBase) > 0.001 || ResultsFValCalc.BoundaryListFValues.Count > 0)
					{
						return true;
					}
				}
				return false;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Looks up a temperature in three steps: a node within 0.002, then the element containing
		/// the point, then a node within 0.1. Returns false when nothing is calculated or all three
		/// miss, leaving temp unchanged.
		/// </summary>
		public bool GetTemperatureUnderPoint(Vector2 pt, ref double temp)
		{
			if (!IsCalculated())
			{
				return false;
			}
			// GetFemPlot builds the plot into the field when a solver exists; the field is what is
			// searched below.
			PlotElementList femPlot = GetFemPlot();
			if (this.femPlot != null)
			{
				HeatNode heatNode = this.femPlot.FindNearestNode(pt.x, pt.y, 0.002);
				if (heatNode != null)
				{
					temp = heatNode.temperature;
					return true;
				}
				if (this.femPlot.FindElement(pt.x, pt.y, ref temp) != null)
				{
					return true;
				}
				heatNode = this.femPlot.FindNearestNode(pt.x, pt.y, 0.1);
				if (heatNode != null)
				{
					temp = heatNode.temperature;
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Like GetTemperatureUnderPoint without the wide 0.1 node search, so a point off the mesh
		/// and away from nodes gives false.
		/// </summary>
		public bool GetTemperatureUnderLinePoint(Vector2 pt, ref double temp)
		{
			if (!IsCalculated())
			{
				return false;
			}
			PlotElementList femPlot = GetFemPlot();
			if (this.femPlot != null)
			{
				HeatNode heatNode = this.femPlot.FindNearestNode(pt.x, pt.y, 0.002);
				if (heatNode != null)
				{
					temp = heatNode.temperature;
					return true;
				}
				if (this.femPlot.FindElement(pt.x, pt.y, ref temp) != null)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Reads a value from the given plot: with heat flow drawing on, the hottest element within
		/// 0.002 and then without that limit; otherwise the nearest node within 0.002 and then the
		/// containing element. The detail must hold a result.
		/// </summary>
		public bool GetValueUnderLinePoint(PlotElementList plot, Vector2 pt, ref double value)
		{
			if (!IsCalculated())
			{
				return false;
			}
			if (plot != null)
			{
				if (PsiProps.DrawHeatFlow)
				{
					if (plot.Find_Hottest_Element(pt.x, pt.y, 0.002, ref value) != null)
					{
						return true;
					}
					if (plot.Find_Hottest_Element(pt.x, pt.y, ref value) != null)
					{
						return true;
					}
				}
				else
				{
					HeatNode heatNode = plot.FindNearestNode(pt.x, pt.y, 0.002);
					if (heatNode != null)
					{
						value = heatNode.temperature;
						return true;
					}
					if (plot.FindElement(pt.x, pt.y, ref value) != null)
					{
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Green when the f_Rsi result reaches the minimum with 1e-5 of slack: for a minimum of
		/// 0.70, 0.69999 is green and 0.6999 red. Without an f result the colour is red.
		/// </summary>
		internal Color GetMyHeatBalanceColor()
		{
			Color result = Color.Empty;
			if (ResultsFValCalc != null)
			{
				if (ResultsFValCalc.Value_f_Rsi >= PsiProps.FRsiMinValue - 1E-05)
				{
					result = Color.Green;
				}
				else
				{
					result = Color.Red;
				}
			}
			else
			{
				result = Color.Red;
			}
			return result;
		}

		/// <summary>
		/// Tooltip for 2D views: the detail's name and the cursor position in view coordinates,
		/// plus the temperature of the nearest node within 0.1 when a plot exists. Other view maps
		/// use the base tooltip.
		/// </summary>
		public override ObjectToolTipInfo GetToolTipInfoCustomize(Point point, ViewMapGeo viewMap)
		{
			if (viewMap is ViewMap2D viewMap2D)
			{
				Vector2 vector = viewMap2D.DCtoViewManC(point);
				ObjectToolTipInfo objectToolTipInfo = new ObjectToolTipInfo();
				objectToolTipInfo.ToolTipText = string.Format("{0} : {1} x = {2},  y = {3}", ResourceHelper.GetString(RsId.le_sTypDetail), ResourceHelper.GetString(RsId.le_sSign), vector.x, vector.y);
				// The thread culture's number format is changed when it is writable, and the
				// change lasts beyond this call.
				NumberFormatInfo numberFormatInfo = Thread.CurrentThread.CurrentCulture.NumberFormat;
				if (!numberFormatInfo.IsReadOnly)
				{
					numberFormatInfo.NumberDecimalDigits = 3;
				}
				if (femPlot != null)
				{
					HeatNode heatNode = femPlot.FindNearestNode(vector.x, vector.y, 0.1);
					if (heatNode != null)
					{
						string temperatureText = string.Format(" T = {0} °C", heatNode.temperature);
						objectToolTipInfo.ToolTipText += temperatureText;
					}
				}
				return objectToolTipInfo;
			}
			return base.GetToolTipInfoCustomize(point, viewMap);
		}

		public override ObjectToolTipInfo GetToolTipInfo()
		{
			try
			{
				Point position = Cursor.Position;
				Point point = Application.ActiveView.ViewMap.ViewForm.PointToClient(position);
			}
			catch
			{
			}
			return base.GetToolTipInfo();
		}

		public override string GetToolTipInfoObjectText()
		{
			return base.GetToolTipInfoObjectText();
		}

		/// <summary>
		/// Adds a reference unless the object is null or already referenced, so repeated calls
		/// leave one reference.
		/// </summary>
		public void AddReferenceToSuperelement(BaseObject obj)
		{
			if (obj != null)
			{
				if (HasReferenceTo(obj))
				{
					return;
				}
				AddReferenceTo(obj);
			}
		}

		/// <summary>
		/// First detail in list order, or null for a null list or one without a detail.
		/// </summary>
		public static PsiDetailElement Find(BaseObjectCollList list)
		{
			if (list == null)
			{
				return null;
			}
			PsiDetailElement result = null;
			IIBaseObjectEnumerator enumerator = list.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					result = enumerator.Current as PsiDetailElement;
					if (result != null)
					{
						break;
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			return result;
		}

		/// <summary>
		/// A null foil, or one that is not a BGroup, throws inside and gives null.
		/// </summary>
		public static PsiDetailElement Find(BFoil foil)
		{
			try
			{
				return Find(((BGroup)foil).BaseObjectList);
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Sort key for overlap resolution: the superelement's drawing priority, or -1 for a tag
		/// that is not a superelement, which sorts first.
		/// </summary>
		private int DrawingPriority(Poly2Ex p)
		{
			ISuperElement superElement = p.Tag as ISuperElement;
			if (superElement != null)
			{
				return superElement.SuperProps.DrawingPriority;
			}
			return -1;
		}

		/// <summary>
		/// Rebuilds boundContur and the child bookkeeping on a throwaway mesh; both the result and
		/// any exception are discarded, so callers get no sign of failure.
		/// </summary>
		internal void InitFromData(IView aView)
		{
			try
			{
				bool initialized = InitWithSingleTemperature(null, aView);
			}
			catch
			{
			}
		}

		/// <summary>
		/// Turns a surface value and temperature into the mesh's condition triple. A magnitude
		/// above F gives type 3 with the reciprocal, so 0.13 gives about 7.69 with the temperature
		/// carried along. Otherwise an f-value calculation gives type 1 with the temperature as its
		/// value and 0 as its temperature, and a psi calculation gives type 3 with the fixed value
		/// 200.
		/// </summary>
		internal static void ConvertPwertToObjects(ePsiThermTypeOfCalculation aCalcType, double aValue, double aTemperature, ref int bcTypOut, ref double bcValOut, ref double bcTempOut)
		{
			if (Math.Abs(aValue) > PsiDetailElement.F)
			{
				bcTypOut = 3;
				bcValOut = 1.0 / aValue;
				bcTempOut = aTemperature;
			}
			else if (aCalcType == ePsiThermTypeOfCalculation.fValue)
			{
				bcTypOut = 1;
				bcValOut = aTemperature;
				bcTempOut = 0.0;
			}
			else
			{
				bcTypOut = 3;
				bcValOut = 200.0;
				bcTempOut = aTemperature;
			}
		}

		/// <summary>
		/// Prepares the detail for meshing: resolves overlapping areas into boundContur, fills the
		/// mesh's materials and boundary columns, numbers heat sources and U-value sections, and
		/// clips module boundaries. Returns false when there is no area, when overlaps hide an area
		/// completely and a view is given, or on an exception, which is logged.
		/// </summary>
		internal bool InitWithSingleTemperature(FemMesh2D aMesh, IView aView)
		{
			try
			{
				bool hasDoublePolygon = false;
				// Without a mesh, a new one is made for this call only; it is not stored in
				// mesh2D.
				if (aMesh == null)
				{
					aMesh = New2DMesh();
				}
				aMesh.ReportProgress("Initialize detail", null);
				BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
				// Collects plain BSymbols only; the exact type check leaves out any subclass.
				IIBaseObjectEnumerator enumerator = ((BGroup)Foil).BaseObjectList.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						object current = enumerator.Current;
						if (current.GetType() == typeof(BSymbol))
						{
							BSymbol symbol = current as BSymbol;
							if (symbol != null)
							{
								baseObjectCollList.Add(symbol);
							}
						}
					}
				}
				finally
				{
					if (enumerator is IDisposable disposable)
					{
						disposable.Dispose();
					}
				}
				if (baseObjectCollList.Count > 0)
				{
					enumerator = baseObjectCollList.GetEnumerator();
					try
					{
						while (enumerator.MoveNext())
						{
							BSymbol bSymbol = (BSymbol)enumerator.Current;
							IV2DObjectEnumerator v2DEnumerator = ((V2DObjectCollList)bSymbol.V2DObjects).GetEnumerator();
							try
							{
								while (v2DEnumerator.MoveNext())
								{
									V2DSuperElementPoly v2DSuperElementPoly = v2DEnumerator.Current as V2DSuperElementPoly;
									if (v2DSuperElementPoly != null)
									{
										// Area representations inside these symbols lose their
										// module flag and their FixElements before the symbol is
										// broken up.
										v2DSuperElementPoly.SuperProps.IsModule = false;
										v2DSuperElementPoly.SuperProps.FixElements = null;
									}
								}
							}
							finally
							{
								if (v2DEnumerator is IDisposable disposable2)
								{
									disposable2.Dispose();
								}
							}
							// Without a view the symbols stay whole.
							if (aView != null)
							{
								bSymbol.SeparateToBaseObjects(aView.ViewMap as ViewMapGeo, aView.ViewMap.ViewMan as ViewMan2D, false);
							}
						}
					}
					finally
					{
						if (enumerator is IDisposable disposable3)
						{
							disposable3.Dispose();
						}
					}
				}
				BaseObjectCollList aObjsToFind = ((BGroup)Foil).BaseObjectList;
				// Degenerate areas and boundaries are taken out of the list before sorting.
				DeleteDegenerateObjectsInBaseObjectCollList(aObjsToFind);
				BaseObjectCollList baseObjectCollList2 = new BaseObjectCollList();
				BaseObjectCollList baseObjectCollList3 = new BaseObjectCollList();
				// Areas and rectangles go into the first scratch list and boundaries into the
				// second; module symbols then add their module elements and transformed boundaries
				// to these same lists.
				InitSortObjectsInScratchList(aObjsToFind, baseObjectCollList2, baseObjectCollList3);
				List<PsiModuleSymbol> moduleSymbols = InitModuleSymbols(aObjsToFind, baseObjectCollList2, baseObjectCollList3, aView);
				// Without any area there is nothing to mesh: a message is shown and the method
				// stops.
				if (baseObjectCollList2.Count < 1)
				{
					DialogResult dialogResult = MessageBox.Show(ResourceHelper.GetString(RsId.le_sNoTempSettingError));
					return false;
				}
				else
				{
					Poly2ExList poly2ExList = new Poly2ExList();
					enumerator = baseObjectCollList2.GetEnumerator();
					try
					{
						while (enumerator.MoveNext())
						{
							BaseObject baseObject = (BaseObject)enumerator.Current;
							Poly2Ex poly2Ex = null;
							// Each area is wrapped in a Poly2Ex tagged with its source object, and
							// its previous pieces are cleared. Holes get priority 8, module
							// elements 9, and other areas their own drawing priority.
							if (baseObject is SuperElementPoly superElementPoly)
							{
								superElementPoly.IsDoublePoly = false;
								superElementPoly.BoundPolys.Clear();
								if (superElementPoly.SuperProps.IsHole)
								{
									superElementPoly.SuperProps.DrawingPriority = 8;
								}
								else
								{
									superElementPoly.SuperProps.DrawingPriority = ((BaseObject)superElementPoly).DrawingPriority;
								}
								poly2Ex = new Poly2Ex(new Poly2(superElementPoly.Polygon));
								poly2Ex.Tag = superElementPoly;
								poly2ExList.Add(poly2Ex);
							}
							if (baseObject is SuperElementRect superElementRect)
							{
								superElementRect.IsDoublePoly = false;
								superElementRect.BoundPolys.Clear();
								if (superElementRect.SuperProps.IsHole)
								{
									superElementRect.SuperProps.DrawingPriority = 8;
								}
								else
								{
									superElementRect.SuperProps.DrawingPriority = ((BaseObject)superElementRect).DrawingPriority;
								}
								poly2Ex = new Poly2Ex(superElementRect.GetPoly2D());
								poly2Ex.Tag = superElementRect;
								poly2ExList.Add(poly2Ex);
							}
							if (baseObject is PsiModuleElement psiModuleElement)
							{
								try
								{
									psiModuleElement.IsDoublePoly = false;
									psiModuleElement.SuperProps.DrawingPriority = 9;
									// The module outline is its first contour; a module without
									// one throws here and is skipped.
									poly2Ex = new Poly2Ex(psiModuleElement.BoundContur[0].Contours[0]);
									poly2Ex.Tag = psiModuleElement;
									poly2ExList.Add(poly2Ex);
									psiModuleElement.BoundPolys.Clear();
								}
								catch
								{
								}
							}
							if (baseObject is HeatSourceElement heatSourceElement)
							{
								heatSourceElement.HeatSourceProps.UsedNumber = -1;
							}
						}
					}
					finally
					{
						if (enumerator is IDisposable disposable4)
						{
							disposable4.Dispose();
						}
					}
					// Shell sort by ascending priority, so areas that lose overlaps come first:
					// priorities 9, 8, 3 end as 3, 8, 9.
					int count = poly2ExList.Count;
					for (int gap = count / 2; gap > 0; gap /= 2)
					{
						for (int i = gap; i < count; i++)
						{
							for (int j = i - gap; j >= 0 && DrawingPriority(poly2ExList[j]) > DrawingPriority(poly2ExList[j + gap]); j -= gap)
							{
								int swapIndex = j + gap;
								Poly2Ex value = poly2ExList[j];
								poly2ExList[j] = poly2ExList[swapIndex];
								poly2ExList[swapIndex] = value;
							}
						}
					}
					// Resolves overlaps: each area loses the union of every other area of equal or
					// higher priority that intersects it. Items are changed in place, so of two
					// overlapping areas of equal priority the one met first loses the shared part,
					// and the second no longer intersects it when its turn comes.
					Poly2ExList splitOffPieces = new Poly2ExList();
					IEnumerator<Poly2Ex> polyEnumerator = poly2ExList.GetEnumerator();
					try
					{
						while (polyEnumerator.MoveNext())
						{
							Poly2Ex area = polyEnumerator.Current;
							List<Poly2Ex> overlappingPolys = new List<Poly2Ex>();
							IEnumerator<Poly2Ex> polyEnumerator2 = poly2ExList.GetEnumerator();
							try
							{
								while (polyEnumerator2.MoveNext())
								{
									Poly2Ex otherArea = polyEnumerator2.Current;
									if (!area.Equals((object)otherArea) && DrawingPriority(otherArea) >= DrawingPriority(area))
									{
										List<Poly2Ex> intersection = Poly2Ex.ClipPoly2Ex(Poly2Clipper.OperationType.Intersection, area, otherArea);
										if (intersection != null && intersection.Count > 0)
										{
											overlappingPolys.Add(otherArea.Clone() as Poly2Ex);
										}
									}
								}
							}
							finally
							{
								if (polyEnumerator2 is IDisposable disposable5)
								{
									disposable5.Dispose();
								}
							}
							List<Poly2Ex> overlapUnion = Poly2Ex.Union(overlappingPolys);
							Poly2Ex cover = new Poly2Ex();
							foreach (Poly2Ex item in overlapUnion)
							{
								cover.AddPoly(item.Contours[0]);
							}
							// The first remaining piece replaces the area in place; further pieces
							// are kept aside and appended after the loop, since the list cannot
							// grow while it is enumerated.
							List<Poly2Ex> difference = Poly2Ex.ClipPoly2Ex(Poly2Clipper.OperationType.Difference, area, cover);
							if (difference != null && difference.Count > 0)
							{
								area.Contours.Clear();
								difference[0].Tag = area.Tag;
								area.CopyValuesFrom(difference[0]);
								for (int j = 1; j < difference.Count; j++)
								{
									difference[j].Tag = area.Tag;
									splitOffPieces.Add(difference[j]);
								}
							}
							else
							{
								// No difference means either no cover, which leaves the area
								// alone, or full cover: when the covered part equals the area
								// within 1e-5, say 4 of 4, the area is hidden and marked as a
								// double polygon.
								if (cover.Contours.Count <= 0)
								{
									continue;
								}
								double ownArea = Math.Abs(area.Area);
								List<Poly2Ex> coveredParts = Poly2Ex.ClipPoly2Ex(Poly2Clipper.OperationType.Intersection, area, cover);
								if (coveredParts == null || coveredParts.Count <= 0)
								{
									continue;
								}
								double coveredArea = Math.Abs(coveredParts[0].Area);
								for (int k = 1; k < coveredParts.Count; k++)
								{
									coveredArea += Math.Abs(coveredParts[k].Area);
								}
								if (!(Math.Abs(coveredArea - ownArea) < 1E-05))
								{
									continue;
								}
								hasDoublePolygon = true;
								ISuperElement superElement = area.Tag as ISuperElement;
								if (superElement != null)
								{
									superElement.IsDoublePoly = true;
								}
							}
						}
					}
					finally
					{
						if (polyEnumerator is IDisposable disposable6)
						{
							disposable6.Dispose();
						}
					}
					polyEnumerator = splitOffPieces.GetEnumerator();
					try
					{
						while (polyEnumerator.MoveNext())
						{
							Poly2Ex aPoly = polyEnumerator.Current;
							poly2ExList.Add(aPoly);
						}
					}
					finally
					{
						if (polyEnumerator is IDisposable disposable7)
						{
							disposable7.Dispose();
						}
					}
					// Each resulting piece goes to its source object, and heat sources are
					// numbered 1, 2, 3 in list order.
					int heatSourceNumber = 1;
					polyEnumerator = poly2ExList.GetEnumerator();
					try
					{
						while (polyEnumerator.MoveNext())
						{
							Poly2Ex area = polyEnumerator.Current;
							if (area.Tag is SuperElementRect superElementRect2)
							{
								superElementRect2.BoundPolys.Add(area);
							}
							else if (area.Tag is SuperElementPoly superElementPoly2)
							{
								superElementPoly2.BoundPolys.Add(area);
							}
							else if (area.Tag is PsiModuleElement psiModuleElement2)
							{
								psiModuleElement2.BoundPolys.Add(area);
							}
							if (area.Tag is HeatSourceElement heatSourceElement2)
							{
								heatSourceElement2.HeatSourceProps.UsedNumber = heatSourceNumber;
								heatSourceNumber++;
							}
						}
					}
					finally
					{
						if (polyEnumerator is IDisposable disposable8)
						{
							disposable8.Dispose();
						}
					}
					// Only tagged, non-hole pieces go into the outline union.
					Poly2ExList solidAreas = new Poly2ExList();
					polyEnumerator = poly2ExList.GetEnumerator();
					try
					{
						while (polyEnumerator.MoveNext())
						{
							Poly2Ex area = polyEnumerator.Current;
							SuperElementBaseProperties superElementBaseProperties = null;
							if (area.Tag is SuperElementRect)
							{
								superElementBaseProperties = ((SuperElementRect)area.Tag).SuperProps;
							}
							else if (area.Tag is SuperElementPoly)
							{
								superElementBaseProperties = ((SuperElementPoly)area.Tag).SuperProps;
							}
							else if (area.Tag is PsiModuleElement)
							{
								superElementBaseProperties = ((PsiModuleElement)area.Tag).SuperProps;
							}
							if (superElementBaseProperties != null && !superElementBaseProperties.IsHole)
							{
								solidAreas.Add(area);
							}
						}
					}
					finally
					{
						if (polyEnumerator is IDisposable disposable9)
						{
							disposable9.Dispose();
						}
					}
					boundContur = Poly2Ex.Union(solidAreas);
					// One material per area and rectangle, built from the pieces it received
					// above.
					if (aMesh != null)
					{
						aMesh.Edges.Clear();
						enumerator = baseObjectCollList2.GetEnumerator();
						try
						{
							while (enumerator.MoveNext())
							{
								BaseObject baseObject2 = (BaseObject)enumerator.Current;
								SuperElementPoly superElementPoly3 = baseObject2 as SuperElementPoly;
								if (superElementPoly3 != null)
								{
									FiniteElementMaterial finiteElementMaterial = new FiniteElementMaterial(superElementPoly3.SuperProps, superElementPoly3.BoundPolys, baseObject2, mesh2D);
									aMesh.Edges.Add(finiteElementMaterial);
								}
								SuperElementRect superElementRect3 = baseObject2 as SuperElementRect;
								if (superElementRect3 != null)
								{
									FiniteElementMaterial finiteElementMaterial2 = new FiniteElementMaterial(superElementRect3.SuperProps, superElementRect3.BoundPolys, baseObject2, mesh2D);
									aMesh.Edges.Add(finiteElementMaterial2);
								}
								PsiModuleElement psiModuleElement3 = baseObject2 as PsiModuleElement;
								if (psiModuleElement3 == null)
								{
									continue;
								}
								// Each superelement of a module gets a copy of the module's
								// outline pieces, and a material only when its FixElements list is
								// not empty.
								foreach (SuperElementPoly item2 in psiModuleElement3.SuperElements)
								{
									item2.BoundPolys.Clear();
									IEnumerator<Poly2Ex> boundEnumerator = psiModuleElement3.BoundContur.GetEnumerator();
									try
									{
										while (boundEnumerator.MoveNext())
										{
											Poly2Ex current6 = boundEnumerator.Current;
											item2.BoundPolys.Add(current6.Clone() as Poly2Ex);
										}
									}
									finally
									{
										if (boundEnumerator is IDisposable disposable10)
										{
											disposable10.Dispose();
										}
									}
									Poly2Ex poly2Ex3 = new Poly2Ex(new Poly2(item2.Polygon));
									if (item2.SuperProps.FixElements.Count > 0)
									{
										FiniteElementMaterial finiteElementMaterial3 = new FiniteElementMaterial(item2.SuperProps, item2.BoundPolys, poly2Ex3, item2, mesh2D);
										aMesh.Edges.Add(finiteElementMaterial3);
									}
								}
							}
						}
						finally
						{
							if (enumerator is IDisposable disposable11)
							{
								disposable11.Dispose();
							}
						}
						// In module mode every material of the mesh is flagged as a module.
						if (PsiProps.Modus == ePsiThermModus.psiTherm_Module)
						{
							foreach (FiniteElementMaterial current7 in aMesh.Edges)
							{
								current7.SuperProps.IsModule = true;
							}
						}
					}
				}
				// Snap and minimum-length tolerance for all boundary work below.
				double defaultPointDistance = 0.0005;
				// Clips each module boundary against the outline: null leaves it, an empty list
				// drops it, one segment replaces its polygon, and several segments replace it with
				// the first while clones carrying the rest go to the symbol and the boundary list.
				if (moduleSymbols.Count > 0)
				{
					foreach (PsiModuleSymbol item3 in moduleSymbols)
					{
						PsiModuleSymbol psiModuleSymbol2 = item3;
						List<BoundaryElement> droppedBounds = new List<BoundaryElement>();
						BaseObjectCollList baseObjectCollList4 = new BaseObjectCollList();
						List<BoundaryElement>.Enumerator enumerator3 = psiModuleSymbol2.clippedBounds.GetEnumerator();
						try
						{
							while (enumerator3.MoveNext())
							{
								BoundaryElement current8 = enumerator3.Current;
								List<Line2> clippedLines = Clip4108BoundarysToOwn(current8.Polygon, defaultPointDistance);
								if (clippedLines == null)
								{
									continue;
								}
								if (clippedLines.Count == 0)
								{
									droppedBounds.Add(current8);
									continue;
								}
								if (clippedLines.Count == 1)
								{
									current8.Polygon.Points.Clear();
									current8.Polygon.Points.Add(new Vector3(clippedLines[0].p1));
									current8.Polygon.Points.Add(new Vector3(clippedLines[0].p2));
									continue;
								}
								if (clippedLines.Count <= 1)
								{
									continue;
								}
								current8.Polygon.Points.Clear();
								current8.Polygon.Points.Add(new Vector3(clippedLines[0].p1));
								current8.Polygon.Points.Add(new Vector3(clippedLines[0].p2));
								for (int l = 1; l < clippedLines.Count; l++)
								{
									BoundaryElement boundaryElement = current8.Clone() as BoundaryElement;
									boundaryElement.Polygon.Points.Clear();
									boundaryElement.Polygon.Points.Add(new Vector3(clippedLines[l].p1));
									boundaryElement.Polygon.Points.Add(new Vector3(clippedLines[l].p2));
									baseObjectCollList4.Add(boundaryElement);
								}
							}
						}
						finally
						{
							((IDisposable)enumerator3).Dispose();
						}
						if (baseObjectCollList4.Count > 0)
						{
							enumerator = baseObjectCollList4.GetEnumerator();
							try
							{
								while (enumerator.MoveNext())
								{
									IBaseObject current9 = enumerator.Current;
									psiModuleSymbol2.clippedBounds.Add(current9 as BoundaryElement);
								}
							}
							finally
							{
								if (enumerator is IDisposable disposable12)
								{
									disposable12.Dispose();
								}
							}
							baseObjectCollList3.AddRange(baseObjectCollList4);
						}
						// Dropped boundaries leave both the symbol's list and the boundary list;
						// this happens after the enumeration has ended.
						foreach (BoundaryElement current10 in droppedBounds)
						{
							bool wasRemoved = psiModuleSymbol2.clippedBounds.Remove(current10);
							baseObjectCollList3.Remove(current10);
						}
					}
				}
				// One column pair per boundary segment: the psi surface value and temperature feed
				// BoundaryColums, and the f values feed AdiabatBoundaryColums. Adiabatic
				// boundaries keep type 2 with zero values in both.
				if (aMesh != null)
				{
					aMesh.BoundaryColums.Clear();
					aMesh.AdiabatBoundaryColums.Clear();
					enumerator = baseObjectCollList3.GetEnumerator();
					try
					{
						while (enumerator.MoveNext())
						{
							BoundaryElement obj = (BoundaryElement)enumerator.Current;
							Boundary4108Entry data = obj.BoundProps.Data;
							obj.InitHeatFlows();
							int typ = 2;
							int typ2 = 2;
							double val = 0.0;
							double val2 = 0.0;
							double val3 = 0.0;
							double val4 = 0.0;
							if (data.type != BoundaryType.adiabat)
							{
								ConvertPwertToObjects(PsiProps.CalcType, data.psiRs, data.psiTemp, ref typ, ref val, ref val3);
								ConvertPwertToObjects(PsiProps.CalcType, data.fRs, data.fTemp, ref typ2, ref val2, ref val4);
							}
							for (int i2 = 1; i2 < obj.Polygon.Points.Count; i2++)
							{
								int index11 = i2 - 1;
								Vector2 vector = new Vector2(obj.Polygon.Points[index11]);
								Vector2 vector2 = new Vector2(obj.Polygon.Points[i2]);
								// Segments no longer than 1.5 × 0.0005 = 0.00075 are skipped; the
								// ends of longer ones snap to an outline vertex within 0.0005, and
								// a segment that shrinks below 1e-5 by snapping is skipped.
								if (vector.GetDistanceTo(vector2) <= 1.5 * defaultPointDistance)
								{
									continue;
								}
								Vector2 vector3 = PointInExistingBoundaryPoints(vector, defaultPointDistance);
								if (vector3 != null)
								{
									vector.CopyValuesFrom(vector3);
								}
								vector3 = PointInExistingBoundaryPoints(vector2, defaultPointDistance);
								if (vector3 != null)
								{
									vector2.CopyValuesFrom(vector3);
								}
								if (!(vector.GetDistanceTo(vector2) < 1E-05))
								{
									aMesh.BoundaryColums.Add(new BoundaryColum(new Line2(vector, vector2), typ, val, val3, obj));
									aMesh.AdiabatBoundaryColums.Add(new BoundaryColum(new Line2(vector, vector2), typ2, val2, val4, obj));
								}
							}
						}
					}
					finally
					{
						if (enumerator is IDisposable disposable13)
						{
							disposable13.Dispose();
						}
					}
					// In an f-value calculation each heat source outline, closed by the modulo,
					// adds segments with type 3, value 1000 and its temperature to the first list
					// and type 1 with its temperature to the second.
					if (PsiProps.CalcType == ePsiThermTypeOfCalculation.fValue)
					{
						List<HeatSourceElement> heatSources = new List<HeatSourceElement>();
						enumerator = baseObjectCollList2.GetEnumerator();
						try
						{
							while (enumerator.MoveNext())
							{
								BaseObject baseObject3 = (BaseObject)enumerator.Current;
								if (baseObject3 is HeatSourceElement)
								{
									heatSources.Add(baseObject3 as HeatSourceElement);
								}
							}
						}
						finally
						{
							if (enumerator is IDisposable disposable14)
							{
								disposable14.Dispose();
							}
						}
						foreach (HeatSourceElement item4 in heatSources)
						{
							int typ3 = 3;
							int typ4 = 1;
							double val5 = 1000.0;
							double val6 = item4.HeatSourceProps.Temperature;
							double val7 = item4.HeatSourceProps.Temperature;
							double val8 = 0.0;
							int count2 = item4.Polygon.Points.Count;
							for (int n = 0; n < count2; n++)
							{
								int index12 = (n + 1) % count2;
								Vector2 vector4 = new Vector2(item4.Polygon.Points[n]);
								Vector2 vector5 = new Vector2(item4.Polygon.Points[index12]);
								if (vector4.GetDistanceTo(vector5) <= 1.5 * defaultPointDistance)
								{
									continue;
								}
								Vector2 vector6 = PointInExistingBoundaryPoints(vector4, defaultPointDistance);
								if (vector6 != null)
								{
									vector4.CopyValuesFrom(vector6);
								}
								vector6 = PointInExistingBoundaryPoints(vector5, defaultPointDistance);
								if (vector6 != null)
								{
									vector5.CopyValuesFrom(vector6);
								}
								if (!(vector4.GetDistanceTo(vector5) < 1E-05))
								{
									aMesh.BoundaryColums.Add(new BoundaryColum(new Line2(vector4, vector5), typ3, val5, val6, item4));
									aMesh.AdiabatBoundaryColums.Add(new BoundaryColum(new Line2(vector4, vector5), typ4, val7, val8, item4));
								}
							}
						}
					}
				}
				aMesh.ReportProgress("Detail initialized", null);
				// Renumbers all U-value sections 1 to n in foil order and recalculates them.
				BaseObjectCollList uValueSectionList = GetUValueSectionList();
				for (int m = 0; m < uValueSectionList.Count; m++)
				{
					UValueSectionElement uValueSectionElement = uValueSectionList[m] as UValueSectionElement;
					uValueSectionElement.UValProps.SetLettering2(m + 1);
					uValueSectionElement.Calc(uValueSectionElement.UValProps);
				}
				// Hidden areas are reported only when a view is given; the view is then redrawn
				// and false returned, while without a view the method returns true.
				if (hasDoublePolygon && aView != null)
				{
					DialogResult dialogResult2 = MessageBox.Show(ResourceHelper.GetString(RsId.le_gsOverlapError));
					aView.ViewMap.ViewMan.RemoveAllObjects(true);
					aView.ViewMap.ViewMan.InsertAllObjects();
					return false;
				}
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				return false;
			}
		}

		/// <summary>
		/// First outline vertex within the distance of the point, or null; callers copy its values
		/// rather than keeping it.
		/// </summary>
		private Vector2 PointInExistingBoundaryPoints(Vector2 aPoint, double defaultPointDistance)
		{
			IEnumerator<Poly2Ex> enumerator = boundContur.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					IPoly2Enumerator enumerator2 = enumerator.Current.Contours.GetEnumerator();
					try
					{
						while (enumerator2.MoveNext())
						{
							IEnumerator<Vector2> enumerator3 = enumerator2.Current.Points.GetEnumerator();
							try
							{
								while (enumerator3.MoveNext())
								{
									Vector2 current = enumerator3.Current;
									if (current.GetDistanceTo(aPoint) < defaultPointDistance)
									{
										return current;
									}
								}
							}
							finally
							{
								if (enumerator3 is IDisposable disposable)
								{
									disposable.Dispose();
								}
							}
						}
					}
					finally
					{
						if (enumerator2 is IDisposable disposable2)
						{
							disposable2.Dispose();
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable3)
				{
					disposable3.Dispose();
				}
			}
			return null;
		}

		/// <summary>
		/// A border point lies on exactly one contour; a point on edges of two contours counts 2
		/// and is not treated as a border point.
		/// </summary>
		public bool IsPointOnBorder(Vector2 pt)
		{
			return CntPointOnBorder(pt) == 1;
		}

		/// <summary>
		/// Counts the contours of boundContur that have an edge through the point within 0.0005;
		/// the break stops at the first such edge, so one contour adds at most 1. Edges wrap from
		/// the last point to the first.
		/// </summary>
		public int CntPointOnBorder(Vector2 pt)
		{
			int borderHits = 0;
			double defaultPointDistance = 0.0005;
			IEnumerator<Poly2Ex> enumerator = boundContur.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					IPoly2Enumerator enumerator2 = enumerator.Current.Contours.GetEnumerator();
					try
					{
						while (enumerator2.MoveNext())
						{
							Poly2 current = enumerator2.Current;
							for (int i = 0; i < current.Points.Count; i++)
							{
								int index = (i + 1) % current.Points.Count;
								if (pt.OnLineSegment(current.Points[i], current.Points[index], true, defaultPointDistance))
								{
									borderHits++;
									break;
								}
							}
						}
					}
					finally
					{
						if (enumerator2 is IDisposable disposable)
						{
							disposable.Dispose();
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable2)
				{
					disposable2.Dispose();
				}
			}
			return borderHits;
		}

		/// <summary>
		/// Splits one boundary edge into the pieces lying on the outline. anAction reports 0 to
		/// keep the edge, 1 to use the returned pieces, and 2 to drop it.
		/// </summary>
		private List<Line2> CalculateMaterialCutInBoundLine(Line2 AdiabatLine, double minimunDeltaDistance, out int anAction)
		{
			int pointCount = 0;
			anAction = 0;
			bool b = false;
			bool b2 = false;
			double lineLength = AdiabatLine.p1.GetDistanceTo(AdiabatLine.p2);
			// An edge shorter than 2.1 times the tolerance is dropped; with 0.0005 that is below
			// 0.00105.
			if (lineLength < 2.1 * minimunDeltaDistance)
			{
				anAction = 2;
				return new List<Line2>();
			}
			// Notes whether either end lies inside any contour.
			IEnumerator<Poly2Ex> enumerator = boundContur.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					IPoly2Enumerator enumerator2 = enumerator.Current.Contours.GetEnumerator();
					try
					{
						while (enumerator2.MoveNext())
						{
							Poly2 current = enumerator2.Current;
							if (current.IsPointInside(AdiabatLine.p1, false, false))
							{
								b = true;
							}
							if (current.IsPointInside(AdiabatLine.p2, false, false))
							{
								b2 = true;
							}
						}
					}
					finally
					{
						if (enumerator2 is IDisposable disposable)
						{
							disposable.Dispose();
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable2)
				{
					disposable2.Dispose();
				}
			}
			// Cut points are where the edge's line meets an outline edge within both segments,
			// each widened by the tolerance at both ends; the lambdas are scaled by the lengths so
			// the tolerance acts as a distance.
			List<Vector2> cutPoints = new List<Vector2>();
			enumerator = boundContur.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					IPoly2Enumerator enumerator2 = enumerator.Current.Contours.GetEnumerator();
					try
					{
						while (enumerator2.MoveNext())
						{
							Poly2 current2 = enumerator2.Current;
							pointCount = current2.Points.Count;
							for (int i = 0; i < pointCount; i++)
							{
								int index = (i + 1) % pointCount;
								Vector2 vector = current2.Points[i];
								Vector2 vector2 = current2.Points[index];
								Vector2 vector3 = Vector2.InterSectionTwoRays(AdiabatLine.p1, AdiabatLine.p2, vector, vector2);
								if (vector3 != null)
								{
									double distanceTo = vector.GetDistanceTo(vector2);
									double lambdaOnLine = Vector2.CalcLambdaPlumb(vector3, AdiabatLine.p1, AdiabatLine.p2) * lineLength;
									double lambdaOnEdge = Vector2.CalcLambdaPlumb(vector3, vector, vector2) * distanceTo;
									if (lambdaOnLine > 0.0 - minimunDeltaDistance && lambdaOnLine < lineLength + minimunDeltaDistance && lambdaOnEdge > 0.0 - minimunDeltaDistance && lambdaOnEdge < distanceTo + minimunDeltaDistance)
									{
										cutPoints.Add(vector3);
									}
								}
							}
						}
					}
					finally
					{
						if (enumerator2 is IDisposable disposable)
						{
							disposable.Dispose();
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable2)
				{
					disposable2.Dispose();
				}
			}
			// Outline vertices lying on the edge, other than near its ends, add their foot points
			// as further cuts.
			enumerator = boundContur.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					IPoly2Enumerator enumerator2 = enumerator.Current.Contours.GetEnumerator();
					try
					{
						while (enumerator2.MoveNext())
						{
							Poly2 current3 = enumerator2.Current;
							pointCount = current3.Points.Count;
							for (int j = 0; j < pointCount; j++)
							{
								if (Vector2.IsPointOnLine(current3.Points[j], AdiabatLine.p1, AdiabatLine.p2, 0.0005))
								{
									if (!Vector2.NearEqual(current3.Points[j], AdiabatLine.p1, 0.0005))
									{
										if (!Vector2.NearEqual(current3.Points[j], AdiabatLine.p2, 0.0005))
										{
											Vector2 vector4 = AdiabatLine.PerpendicularPoint(current3.Points[j]);
											if (vector4 != null)
											{
												cutPoints.Add(vector4);
											}
										}
									}
								}
							}
						}
					}
					finally
					{
						if (enumerator2 is IDisposable disposable)
						{
							disposable.Dispose();
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable2)
				{
					disposable2.Dispose();
				}
			}
			// With both ends outside and exactly two cuts, the edge is kept whole.
			if (!b && !b2 && cutPoints.Count == 2)
			{
				anAction = 0;
				return new List<Line2>();
			}
			// The ends are added and all points are sorted along the edge by a shell sort, so
			// consecutive points bound the candidate pieces.
			cutPoints.Add(new Vector2(AdiabatLine.p1));
			cutPoints.Add(new Vector2(AdiabatLine.p2));
			List<double> cutLambdas = new List<double>();
			foreach (Vector2 item in cutPoints)
			{
				double lambda = Vector2.CalcLambdaPlumb(item, AdiabatLine.p1, AdiabatLine.p2);
				cutLambdas.Add(lambda);
			}
			int count = cutLambdas.Count;
			for (int gap = count / 2; gap > 0; gap /= 2)
			{
				for (int i = gap; i < count; i++)
				{
					for (int pos = i - gap; pos >= 0 && cutLambdas[pos] > cutLambdas[pos + gap]; pos -= gap)
					{
						int index2 = pos + gap;
						Vector2 value = cutPoints[pos];
						cutPoints[pos] = cutPoints[index2];
						cutPoints[index2] = value;
						double swap = cutLambdas[pos];
						cutLambdas[pos] = cutLambdas[index2];
						cutLambdas[index2] = swap;
					}
				}
			}
			// A piece longer than the tolerance is kept when its midpoint is a border point: cuts
			// at 0, 0.2, 0.8 and 1 give three candidates, and only those whose midpoints lie on an
			// outline edge stay.
			List<Line2> pieces = new List<Line2>();
			int k = 0;
			while (k < cutPoints.Count - 1)
			{
				int index3 = k + 1;
				if (cutPoints[k].GetDistanceTo(cutPoints[index3]) > minimunDeltaDistance)
				{
					Line2 line = new Line2(new Vector2(cutPoints[k]), new Vector2(cutPoints[index3]));
					Vector2 pt = (line.p1 + line.p2) * 0.5;
					if (IsPointOnBorder(pt))
					{
						pieces.Add(line);
					}
				}
				k++;
			}
			// Without a surviving piece the edge is dropped.
			if (pieces.Count > 0)
			{
				anAction = 1;
			}
			else
			{
				anAction = 2;
			}
			return pieces;
		}

		/// <summary>
		/// Clips a boundary polygon edge by edge: action 1 takes the pieces, action 2 drops the
		/// edge, any other keeps it. Returns an empty list when every edge is dropped, null when
		/// nothing changed, and the new segments otherwise.
		/// </summary>
		private List<Line2> Clip4108BoundarysToOwn(Poly3 AdiabatVector, double defaultPointDistance)
		{
			List<Line2> segments = new List<Line2>();
			int anAction = 0;
			int cutEdges = 0;
			int droppedEdges = 0;
			Line3List edges = AdiabatVector.GetEdges();
			ILine3Enumerator enumerator = edges.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Line2 line = new Line2(enumerator.Current);
					List<Line2> collection = CalculateMaterialCutInBoundLine(line, defaultPointDistance, out anAction);
					switch (anAction)
					{
					default:
						segments.Add(line);
						break;
					case 1:
						cutEdges++;
						segments.AddRange(collection);
						break;
					case 2:
						droppedEdges++;
						break;
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			if (droppedEdges == edges.Count)
			{
				return new List<Line2>();
			}
			if (segments.Count == edges.Count && cutEdges == 0)
			{
				return null;
			}
			return segments;
		}

		/// <summary>
		/// Removes areas and rectangles whose pieces and outline both have an area below 1e-8, and
		/// boundaries with two consecutive points closer than 1e-6. Removal happens in a second
		/// pass so the list is not changed while it is enumerated.
		/// </summary>
		internal static void DeleteDegenerateObjectsInBaseObjectCollList(BaseObjectCollList aObjsToFind)
		{
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			IIBaseObjectEnumerator enumerator = aObjsToFind.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					BaseObject baseObject = (BaseObject)enumerator.Current;
					if (baseObject is SuperElementPoly superElementPoly && Math.Abs(superElementPoly.BoundPolys.Area) < 1E-08 && Math.Abs(superElementPoly.Polygon.Area) < 1E-08)
					{
						baseObjectCollList.Add(superElementPoly);
					}
					if (baseObject is SuperElementRect superElementRect && Math.Abs(superElementRect.BoundPolys.Area) < 1E-08 && Math.Abs(superElementRect.GetPoly2D().Area) < 1E-08)
					{
						baseObjectCollList.Add(superElementRect);
					}
					if (baseObject is BoundaryElement boundaryElement)
					{
						bool hasShortEdge = false;
						for (int i = 1; i < boundaryElement.Polygon.Points.Count; i++)
						{
							if (boundaryElement.Polygon.Points[i - 1].GetDistanceTo(boundaryElement.Polygon.Points[i]) < 1E-06)
							{
								hasShortEdge = true;
							}
						}
						if (hasShortEdge)
						{
							baseObjectCollList.Add(baseObject);
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable2)
				{
					disposable2.Dispose();
				}
			}
			enumerator = baseObjectCollList.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					BaseObject obj = (BaseObject)enumerator.Current;
					aObjsToFind.Remove(obj);
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// Appends areas and rectangles to the first list and boundaries to the second; neither
		/// list is cleared first.
		/// </summary>
		internal static void InitSortObjectsInScratchList(BaseObjectCollList aObjsToFind, BaseObjectCollList aSPolygonList, BaseObjectCollList aBoundElemList)
		{
			IIBaseObjectEnumerator enumerator = aObjsToFind.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					BaseObject baseObject = (BaseObject)enumerator.Current;
					if (baseObject is SuperElementPoly)
					{
						aSPolygonList.Add(baseObject as SuperElementPoly);
					}
					if (baseObject is SuperElementRect)
					{
						aSPolygonList.Add(baseObject as SuperElementRect);
					}
					if (baseObject is BoundaryElement)
					{
						aBoundElemList.Add(baseObject);
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// First child module element, or null.
		/// </summary>
		internal PsiModuleElement GetChildPsiModuleElement()
		{
			BaseObjectCollList childrenObjects = FindChildren(typeof(PsiModuleElement), false);
			if (childrenObjects.Count > 0)
			{
				return childrenObjects[0] as PsiModuleElement;
			}
			return null;
		}

		/// <summary>
		/// All module symbols on the detail's foil.
		/// </summary>
		internal List<PsiModuleSymbol> GetModuleSymbols()
		{
			return InitModuleSymbols(((BGroup)Foil).BaseObjectList);
		}

		/// <summary>
		/// Every PsiModuleSymbol in the list, subclasses included because of the as cast;
		/// HasModuleSymbols checks the exact type instead.
		/// </summary>
		internal static List<PsiModuleSymbol> InitModuleSymbols(BaseObjectCollList aObjsToFind)
		{
			List<PsiModuleSymbol> list = new List<PsiModuleSymbol>();
			IIBaseObjectEnumerator enumerator = aObjsToFind.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					PsiModuleSymbol psiModuleSymbol = enumerator.Current as PsiModuleSymbol;
					if (psiModuleSymbol != null)
					{
						list.Add(psiModuleSymbol);
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			return list;
		}

		internal bool HasModuleSymbols()
		{
			IIBaseObjectEnumerator enumerator = ((BGroup)Foil).BaseObjectList.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					if (enumerator.Current.GetType() == typeof(PsiModuleSymbol))
					{
						return true;
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			return false;
		}

		/// <summary>
		/// Turns module symbols into calculation objects, using the given view's manager or the
		/// active one.
		/// </summary>
		internal static List<PsiModuleSymbol> InitModuleSymbols(BaseObjectCollList aObjsToFind, BaseObjectCollList aSPolygonList, BaseObjectCollList aBoundElemList, IView aView)
		{
			ViewMan2D viewMan2D = null;
			if (aView != null)
			{
				viewMan2D = aView.ViewMap.ViewMan as ViewMan2D;
			}
			else
			{
				viewMan2D = Application.ActiveViewMan as ViewMan2D;
			}
			List<PsiModuleSymbol> list = InitModuleSymbols(aObjsToFind);
			if (list.Count < 1)
			{
				return list;
			}
			foreach (PsiModuleSymbol item in list)
			{
				PsiModuleSymbol psiModuleSymbol = item;
				// The symbol's clipped boundaries are rebuilt from its representations on each
				// call.
				psiModuleSymbol.clippedBounds.Clear();
				V2DObjectList v2DObjectList = new V2DObjectList();
				V2DObjectList v2DObjectList2 = new V2DObjectList();
				V2DObjectList v2DObjectList3 = new V2DObjectList();
				IV2DObjectEnumerator enumerator = ((V2DObjectCollList)psiModuleSymbol.V2DObjects).GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						V2DObject current = enumerator.Current;
						if (current is V2DModuleElement)
						{
							((V2DObjectCollList)v2DObjectList3).Add(current);
						}
						if (current is V2DSuperElementPoly)
						{
							((V2DObjectCollList)v2DObjectList).Add(current);
						}
						if (current is V2DBoundaryElement)
						{
							((V2DObjectCollList)v2DObjectList2).Add(current);
						}
					}
				}
				finally
				{
					if (enumerator is IDisposable disposable)
					{
						disposable.Dispose();
					}
				}
				// Only the first module representation becomes a PsiModuleElement, moved by the
				// symbol's transformation; area representations become its superelements only when
				// it was created.
				if (((V2DObjectCollList)v2DObjectList3).Count > 0)
				{
					PsiModuleElement psiModuleElement = (((V2DObjectCollList)v2DObjectList3)[0] as V2DModuleElement).CreateAsPsiModuleElement(viewMan2D);
					if (psiModuleElement != null)
					{
						((BaseObject)psiModuleElement).Transform(((BaseObject)psiModuleSymbol).Transformation.Matrix, false);
						enumerator = ((V2DObjectCollList)v2DObjectList).GetEnumerator();
						try
						{
							while (enumerator.MoveNext())
							{
								SuperElementPoly superElementPoly = enumerator.Current.CreateBaseObject(viewMan2D) as SuperElementPoly;
								if (superElementPoly != null)
								{
									((BaseObject)superElementPoly).Transform(((BaseObject)psiModuleSymbol).Transformation.Matrix, false);
									psiModuleElement.SuperElements.Add(superElementPoly);
								}
							}
						}
						finally
						{
							if (enumerator is IDisposable disposable2)
							{
								disposable2.Dispose();
							}
						}
						aSPolygonList.Add(psiModuleElement);
					}
				}
				if (((V2DObjectCollList)v2DObjectList2).Count <= 0)
				{
					continue;
				}
				enumerator = ((V2DObjectCollList)v2DObjectList2).GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						BoundaryElement boundaryElement = enumerator.Current.CreateBaseObject(viewMan2D) as BoundaryElement;
						if (boundaryElement == null)
						{
							continue;
						}
						// Boundaries longer than 0.0001 are moved into place and added to the
						// boundary list and the symbol's list as the same object, so the clipping
						// in InitWithSingleTemperature changes both at once.
						if (boundaryElement.Polygon.Length > 0.0001)
						{
							((BaseObject)boundaryElement).Transform(((BaseObject)psiModuleSymbol).Transformation.Matrix, false);
							aBoundElemList.Add(boundaryElement);
							psiModuleSymbol.clippedBounds.Add(boundaryElement);
						}
					}
				}
				finally
				{
					if (enumerator is IDisposable disposable3)
					{
						disposable3.Dispose();
					}
				}
			}
			return list;
		}

		/// <summary>
		/// Like InitSortObjectsInScratchList, with a fourth list for U-value sections.
		/// </summary>
		internal static void SortObjectsInScratchList(BaseObjectCollList aObjsToFind, BaseObjectCollList aSPolygonList, BaseObjectCollList aBoundElemList, BaseObjectCollList aAdiabatBElemList)
		{
			IIBaseObjectEnumerator enumerator = aObjsToFind.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					BaseObject baseObject = (BaseObject)enumerator.Current;
					if (baseObject is SuperElementPoly)
					{
						aSPolygonList.Add(baseObject as SuperElementPoly);
					}
					if (baseObject is SuperElementRect)
					{
						aSPolygonList.Add(baseObject as SuperElementRect);
					}
					if (baseObject is BoundaryElement)
					{
						aBoundElemList.Add(baseObject);
					}
					UValueSectionElement uValueSectionElement = baseObject as UValueSectionElement;
					if (uValueSectionElement != null)
					{
						aAdiabatBElemList.Add(uValueSectionElement);
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// Counts temperature groups among non-adiabatic boundaries, comparing fTemp in an f-value
		/// calculation and psiTemp otherwise. A boundary joins the first group whose first member
		/// is within 1.0 and starts a new group otherwise: 20, 20.8 and 21.5 give 2 groups, since
		/// 21.5 is 1.5 from 20. Returns -1 on an exception.
		/// </summary>
		internal int CountMyTemperatureBCs()
		{
			try
			{
				List<BoundaryElement> boundaryList = GetBoundaryList();
				List<BoundaryElement> temperatureGroups = new List<BoundaryElement>();
				foreach (BoundaryElement baseObject in boundaryList)
				{
					if (baseObject.BoundProps.BoundType == BoundaryType.adiabat)
					{
						continue;
					}
					BoundaryElement boundaryElement = null;
					switch (PsiProps.CalcType)
					{
					case ePsiThermTypeOfCalculation.fValue:
						foreach (BoundaryElement boundaryElement3 in temperatureGroups)
						{
							if (Math.Abs(baseObject.BoundProps.Data.fTemp - boundaryElement3.BoundProps.Data.fTemp) <= 1.0)
							{
								boundaryElement = boundaryElement3;
								break;
							}
						}
						break;
					default:
						foreach (BoundaryElement boundaryElement2 in temperatureGroups)
						{
							if (Math.Abs(baseObject.BoundProps.Data.psiTemp - boundaryElement2.BoundProps.Data.psiTemp) <= 1.0)
							{
								boundaryElement = boundaryElement2;
								break;
							}
						}
						break;
					}
					if (boundaryElement == null)
					{
						temperatureGroups.Add(baseObject);
					}
				}
				return temperatureGroups.Count;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				return -1;
			}
		}

		/// <summary>
		/// All boundaries on the foil in list order.
		/// </summary>
		internal List<BoundaryElement> GetBoundaryList()
		{
			List<BoundaryElement> list = new List<BoundaryElement>();
			foreach (IBaseObject item in ((BGroup)Foil).BaseObjectList)
			{
				if (item is BoundaryElement boundaryElement)
				{
					list.Add(boundaryElement);
				}
			}
			return list;
		}

		/// <summary>
		/// True gives only adiabatic boundaries and false only the others; the test reads as (type
		/// is adiabat) == flag.
		/// </summary>
		internal List<BoundaryElement> GetBounds(bool aInListLinesOnly)
		{
			List<BoundaryElement> list = new List<BoundaryElement>();
			IIBaseObjectEnumerator enumerator = ((BGroup)Foil).BaseObjectList.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					if (enumerator.Current is BoundaryElement boundaryElement)
					{
						if (boundaryElement.BoundProps.BoundType == BoundaryType.adiabat == aInListLinesOnly)
						{
							list.Add(boundaryElement);
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			return list;
		}

		/// <summary>
		/// Initialises mesh2D and validates its materials without building the net; mesh2D must be
		/// set.
		/// </summary>
		private bool PrepareForCalculationFEM(IView aView)
		{
			mesh2D.ReportProgress("Calculation FEM", null);
			if (!InitWithSingleTemperature(mesh2D, aView))
			{
				return false;
			}
			if (!mesh2D.ValidateMaterials())
			{
				return false;
			}
			mesh2D.ReportProgress("FEM", null);
			return true;
		}

		/// <summary>
		/// Initialises and validates mesh2D, optionally optimises its topology, then builds the
		/// net; any failing step returns false before the net is built.
		/// </summary>
		internal bool AddOwnSingleValueFEMNetToMesh(IView aView)
		{
			mesh2D.ReportProgress("Calculation FEM", null);
			if (!InitWithSingleTemperature(mesh2D, aView))
			{
				return false;
			}
			if (!mesh2D.ValidateMaterials())
			{
				return false;
			}
			if (PsiProps.CalcAdaptiveTopologyOptimization && !mesh2D.OptimizeTopology())
			{
				return false;
			}
			mesh2D.GenerateNet();
			mesh2D.ReportProgress("FEM", null);
			return true;
		}

		/// <summary>
		/// Prepares mesh2D for the FVM path; the outcome is not passed on.
		/// </summary>
		internal void AddOwnSingleValueFVMNetToMesh(IView aView)
		{
			bool initialized = InitWithSingleTemperature(mesh2D, aView);
		}

		/// <summary>
		/// Clears every cached result, the mesh included.
		/// </summary>
		internal void OneTimePrepareForFVM()
		{
			ClearCache();
		}

		/// <summary>
		/// Creates the FVM solver on Mesh for the current type and stores it in fvmHeat; for any
		/// other type it returns null and leaves the field.
		/// </summary>
		internal IFvmHeat2D CreateFvmCGoesOut()
		{
			IFvmHeat2D fvmHeat2D = null;
			switch (PsiProps.CalcType)
			{
			case ePsiThermTypeOfCalculation.psiValue:
				fvmHeat2D = FvmHeat2D = Mesh.CreateFvmHeat(eMeshCalcType.psiValue);
				break;
			case ePsiThermTypeOfCalculation.fValue:
				fvmHeat2D = FvmHeat2D = Mesh.CreateFvmHeat(eMeshCalcType.fValue);
				break;
			}
			return fvmHeat2D;
		}

		/// <summary>
		/// Creates and meshes a mesh when none exists, then makes a psi-value FEM solver on it; the
		/// solver is returned, not stored.
		/// </summary>
		internal HeatConduction2D CreateFemCGoesOut()
		{
			if (mesh2D == null)
			{
				mesh2D = New2DMesh();
				if (!this.AddOwnSingleValueFEMNetToMesh(null))
				{
					return null;
				}
			}
			if (mesh2D != null)
			{
				return mesh2D.CreateFemHeat(eMeshCalcType.psiValue, null, null);
			}
			return null;
		}

		/// <summary>
		/// Shows the stored protocol lines in a read-only modal dialog; errors are logged.
		/// </summary>
		public void ShowCalculationProtocol()
		{
			try
			{
				protoForm = new PsiThermCalcProtocol();
				using (List<string>.Enumerator enumerator = PsiProps.CalcProtocolStrings.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						string current = enumerator.Current;
						protoForm.Lines.Add(current);
					}
				}
				protoForm.ShowInteractiv = false;
				protoForm.ButtonBreakShow = false;
				protoForm.ButtonContinueShow = true;
				protoForm.FillListView();
				protoForm.ShowDialog();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
			}
		}

		/// <summary>
		/// Collects the referenced objects first and removes the references afterwards, so the guid
		/// list is not changed while enumerated; guids the document cannot resolve stay referenced.
		/// </summary>
		public void RemoveAllReferences()
		{
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			IEnumerator<Guid> enumerator = base.ReferencedGuids.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Guid id = enumerator.Current;
					if (objectDocument.FindBaseObjectByGuid(id) is BaseObject item)
					{
						baseObjectCollList.Add(item);
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable2)
				{
					disposable2.Dispose();
				}
			}
			IIBaseObjectEnumerator enumerator2 = baseObjectCollList.GetEnumerator();
			try
			{
				while (enumerator2.MoveNext())
				{
					BaseObject baseObject = (BaseObject)enumerator2.Current;
					if (HasReferenceTo(baseObject))
					{
						RemoveReferenceTo(baseObject);
					}
				}
			}
			finally
			{
				if (enumerator2 is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// Links areas, rectangles and boundaries to this detail; other objects are ignored.
		/// </summary>
		public void SetParentObj(BaseObject obj)
		{
			if (obj is SuperElementRect superElementRect)
			{
				superElementRect.ParentObj = this;
			}
			else if (obj is SuperElementPoly superElementPoly)
			{
				superElementPoly.ParentObj = this;
			}
			else if (obj is BoundaryElement boundaryElement)
			{
				boundaryElement.ParentObj = this;
			}
		}

		/// <summary>
		/// The detail that an area, rectangle or boundary is linked to; null for any other object.
		/// </summary>
		internal static PsiDetailElement GetParent(BaseObject aObj)
		{
			if (aObj is SuperElementRect)
			{
				return (aObj as SuperElementRect).ParentObj;
			}
			if (aObj is SuperElementPoly)
			{
				return (aObj as SuperElementPoly).ParentObj;
			}
			if (aObj is BoundaryElement)
			{
				return (aObj as BoundaryElement).ParentObj;
			}
			return null;
		}

		/// <summary>
		/// Runs the calculation through PsiFemCalcRunner with a modeless protocol offering a break
		/// button. On success the protocol lines are stored and shown again read-only; the runner
		/// declining or any exception returns false.
		/// </summary>
		internal bool PrepareCalculationFVM(IView aView)
		{
			protoForm = null;
			try
			{
				NumberFormatInfo numberFormatInfo = Thread.CurrentThread.CurrentCulture.NumberFormat;
				if (!numberFormatInfo.IsReadOnly)
				{
					numberFormatInfo.NumberDecimalDigits = 4;
				}
				protoForm = new PsiThermCalcProtocol();
				protoForm.ShowInteractiv = true;
				protoForm.ButtonBreakShow = true;
				protoForm.ButtonContinueShow = false;
				protoForm.Show();
				PsiFemCalcRunner solver = new PsiFemCalcRunner(protoForm, aView, this);
				if (!solver.NewCalcFValProceed())
				{
					return false;
				}
				// Must run before the protocol is closed and set to null, since it reads the
				// protocol's lines.
				ClearCalculationProtocol();
				if (protoForm != null)
				{
					PsiThermCalcProtocol psiThermCalcProtocol = new PsiThermCalcProtocol();
					psiThermCalcProtocol.Lines.AddRange((IEnumerable<string>)protoForm.Lines);
					protoForm.Close();
					protoForm = null;
					psiThermCalcProtocol.ShowInteractiv = false;
					psiThermCalcProtocol.ButtonBreakShow = false;
					psiThermCalcProtocol.ButtonContinueShow = true;
					psiThermCalcProtocol.FillListView();
					DialogResult dialogResult = psiThermCalcProtocol.ShowDialog();
				}
				return true;
			}
			catch (Exception ex)
			{
				// A failure drops the room heat flows and all cached results before the error is
				// reported.
				PsiProps.RoomMatrix.ClearHeatFlows();
				ClearCache();
				if (femHeat != null && femHeat.Exception != null)
				{
					if (femHeat.Exception is OutOfMemoryException)
					{
						string message = ResourceHelper.GetString(RsId.le_sNoMemory);
						string caption = ResourceHelper.GetString(RsId.le_sWarning);
						if (protoForm != null)
						{
							protoForm.Writeln("***************************************", true);
							protoForm.Writeln("*** Out of memory ***", true);
							protoForm.Writeln("***************************************", true);
						}
						DialogResult dialogResult2 = MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				else
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				}
				return false;
			}
			finally
			{
				// The protocol is closed on every path.
				if (protoForm != null)
				{
					protoForm.Close();
					protoForm = null;
				}
			}
		}

		/// <summary>
		/// Unsteady path: a modal protocol dialog works on a fresh psi result object; OK stores the
		/// protocol lines, and any other answer drops the result. Exceptions are swallowed.
		/// </summary>
		internal void CalculateValuesWithFay(IView aView)
		{
			protoForm = null;
			try
			{
				NumberFormatInfo numberFormatInfo = Thread.CurrentThread.CurrentCulture.NumberFormat;
				if (!numberFormatInfo.IsReadOnly)
				{
					numberFormatInfo.NumberDecimalDigits = 2;
				}
				resultsPsiCalc = new ResultPsiValuesClass();
				protoForm = new PsiThermCalcProtocol(this, aView);
				if (protoForm.ShowDialog() == DialogResult.OK)
				{
					PsiProps.CalcProtocolStrings.Clear();
					PsiProps.CalcProtocolStrings.AddRange((IEnumerable<string>)protoForm.GetProtoLines());
					return;
				}
				resultsPsiCalc = null;
			}
			catch
			{
			}
		}

		internal FemMesh2D New2DMesh()
		{
			return new FemMesh2D(this);
		}

		/// <summary>
		/// Runs the calculation inside a modal protocol dialog with break and continue buttons.
		/// Abort sets the cancel flag, and any answer other than OK drops all results and the
		/// protocol. After OK the lines move into a new protocol, shown read-only only when asked.
		/// </summary>
		internal void CalcFemLoop(IView aView, bool aShowProtoFlag, ref bool aCancelFlag)
		{
			try
			{
				protoForm = new PsiThermCalcProtocol(this, aView);
				protoForm.ShowInteractiv = true;
				protoForm.ButtonBreakShow = true;
				protoForm.ButtonContinueShow = true;
				DialogResult dialogResult = protoForm.ShowDialog();
				if (dialogResult != DialogResult.OK)
				{
					if (dialogResult == DialogResult.Abort)
					{
						aCancelFlag = true;
					}
					ClearCache();
					protoForm = null;
				}
				if (protoForm != null)
				{
					PsiThermCalcProtocol psiThermCalcProtocol = new PsiThermCalcProtocol();
					psiThermCalcProtocol.Lines.AddRange((IEnumerable<string>)protoForm.Lines);
					protoForm.Close();
					protoForm = null;
					if (aShowProtoFlag)
					{
						psiThermCalcProtocol.ShowInteractiv = false;
						psiThermCalcProtocol.ButtonBreakShow = false;
						psiThermCalcProtocol.ButtonContinueShow = true;
						psiThermCalcProtocol.FillListView();
						DialogResult dialogResult2 = psiThermCalcProtocol.ShowDialog();
						protoForm = psiThermCalcProtocol;
					}
					else
						protoForm = psiThermCalcProtocol; // not shown, but kept: DoWorkFEM stores its lines as the detail's protocol
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Entry for a calculation: the unsteady setting takes the CalculateValuesWithFay path;
		/// otherwise the FEM loop runs, and its protocol lines become the detail's stored protocol.
		/// </summary>
		internal void DoWorkFEM(IView aView, bool aShowProtoFlag, ref bool aCancel)
		{
			aCancel = false;
			if (PsiProps.CalcUnsteady)
			{
				CalculateValuesWithFay(aView);
				return;
			}
			protoForm = null;
			try
			{
				CalcFemLoop(aView, aShowProtoFlag, ref aCancel);
				ClearCalculationProtocol();
			}
			catch (Exception ex)
			{
				if (femHeat != null && femHeat.Exception != null)
				{
					if (femHeat.Exception is OutOfMemoryException)
					{
						string message = ResourceHelper.GetString(RsId.le_sNoMemory);
						string caption = ResourceHelper.GetString(RsId.le_sWarning);
						if (protoForm != null)
						{
							protoForm.Writeln("***************************************", true);
							protoForm.Writeln("*** Out of memory ***", true);
							protoForm.Writeln("***************************************", true);
						}
						DialogResult dialogResult2 = MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				else
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				}
			}
			finally
			{
				if (protoForm != null)
				{
					protoForm.Close();
					protoForm = null;
				}
			}
		}

		/// <summary>
		/// Replaces the stored protocol with the current dialog's lines, leaving out lines that
		/// start with ***, such as the progress lines DoProgress writes; lines shorter than three
		/// characters are kept.
		/// </summary>
		private void ClearCalculationProtocol()
		{
			PsiProps.CalcProtocolStrings.Clear();
			if (protoForm != null)
			{
				foreach (string line in protoForm.Lines)
				{
					if (line.Length < 3 || !(line.Substring(0, 3) == "***"))
					{
						PsiProps.CalcProtocolStrings.Add(line);
					}
				}
			}
		}

		/// <summary>
		/// Appends one boundary item per flow entry, type 2 marking adiabatic ones, then
		/// shell-sorts the whole list by Number ascending, items already present included.
		/// </summary>
		internal static void GetNodeTemperatureListOfBoundaryFlowEntryO(List<BoundaryFlowEntry> boundFlows, BaseList<BoundaryItem> bList)
		{
			foreach (BoundaryFlowEntry boundFlow in boundFlows)
			{
				BoundaryItem boundaryItem = new BoundaryItem();
				boundaryItem.HeatFlow_q = boundFlow.q;
				boundaryItem.Length = boundFlow.len;
				boundaryItem.Number = boundFlow.sec;
				boundaryItem.Rs = boundFlow.rs;
				boundaryItem.Temperature = boundFlow.tem;
				boundaryItem.Typ = boundFlow.GetTypName();
				boundaryItem.IsAdiabat = boundFlow.typ == 2;
				bList.Add(boundaryItem);
			}
			int i = bList.Count / 2;
			while (i > 0)
			{
				for (int j = i; j < bList.Count; j++)
				{
					int pos = j - i;
					while (pos >= 0 && bList[pos].Number > bList[pos + i].Number)
					{
						int swapIndex = pos + i;
						BoundaryItem value = bList[pos];
						bList[pos] = bList[swapIndex];
						bList[swapIndex] = value;
						pos -= i;
					}
				}
				i /= 2;
			}
		}

		/// <summary>
		/// U-value sections of the foil that have properties, in foil order; the lettering numbers
		/// follow this order.
		/// </summary>
		internal BaseObjectCollList GetUValueSectionList()
		{
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			IIBaseObjectEnumerator enumerator = ((BGroup)Foil).BaseObjectList.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					BaseObject baseObject = (BaseObject)enumerator.Current;
					if (baseObject is UValueSectionElement)
					{
						if ((baseObject as UValueSectionElement).UValProps != null)
						{
							baseObjectCollList.Add(baseObject);
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			return baseObjectCollList;
		}

		/// <summary>
		/// Widens minTemp and maxTemp over entries of type 3 and 1, and the first such entry sets
		/// both. isFirstCalc is shared, so calling again folds in further lists: 20 and then -5
		/// give -5 and 20.
		/// </summary>
		internal static void GetTemperaturValuesFromBoundaryFlowEntryOList(List<BoundaryFlowEntry> boundFlows, ref bool isFirstCalc, ref double minTemp, ref double maxTemp)
		{
			foreach (BoundaryFlowEntry boundFlow in boundFlows)
			{
				if (boundFlow.typ != 3 && boundFlow.typ != 1)
				{
					continue;
				}
				if (isFirstCalc)
				{
					maxTemp = (minTemp = boundFlow.tem);
					isFirstCalc = false;
					continue;
				}
				minTemp = Math.Min(minTemp, boundFlow.tem);
				maxTemp = Math.Max(maxTemp, boundFlow.tem);
			}
		}

		/// <summary>
		/// First entry whose section number equals the column's psi number; a negative number gives
		/// null.
		/// </summary>
		internal static BoundaryFlowEntry FindBoundFlowEntry(List<BoundaryFlowEntry> aBList, BoundaryColum column)
		{
			if (column.psiNumber < 0)
			{
				return null;
			}
			BoundaryFlowEntry result = null;
			foreach (BoundaryFlowEntry aB in aBList)
			{
				BoundaryFlowEntry boundaryFlowEntry = aB;
				if (boundaryFlowEntry.sec == column.psiNumber)
				{
					result = boundaryFlowEntry;
					break;
				}
			}
			return result;
		}

		/// <summary>
		/// Writes solver progress into the protocol. For most senders the iteration is the data
		/// minus 2, and every 75th ends the row with a count and ***, else a dot: data 152 gives
		/// 150, a multiple of 75. The two stiffness matrix senders write a line every 100
		/// iterations. Errors, a missing protocol included, are swallowed.
		/// </summary>
		private void DoProgress(MeFemEventArgs mfea)
		{
			try
			{
				string text = ResourceHelper.GetString(RsId.le_sIterations);
				if (!(mfea.sender is StiffnessMatrixSLI) && !(mfea.sender is StiffnessMatrixDIC))
				{
					int dotsPerLine = 75;
					int iteration = (int)mfea.data - 2;
					if (iteration % dotsPerLine == 0)
					{
						if (iteration > 1)
						{
							string stree = "   #" + iteration + text;
							protoForm.Write(stree, true);
						}
						protoForm.Writeln("***", true);
					}
					else
					{
						protoForm.Write(".", true);
					}
				}
				else
				{
					int reportInterval = 100;
					int iteration = (int)mfea.data;
					if (iteration % reportInterval == 0 && iteration > 1)
					{
						string stree2 = "***  #" + iteration + text;
						protoForm.Writeln(stree2, true);
					}
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Square of side Size centred on Origin, counterclockwise: Origin (1, 1) and Size 2 give
		/// (0, 0), (2, 0), (2, 2), (0, 2). Missing properties give null with the error logged.
		/// </summary>
		public Poly2 GetBorderPoly()
		{
			try
			{
				PsiDetailProperties psiProps = PsiProps;
				Poly2 poly = new Poly2();
				double halfSize = 0.5 * psiProps.Size;
				poly.AddPoint(new Vector2(psiProps.Origin.x - halfSize, psiProps.Origin.y - halfSize));
				poly.AddPoint(new Vector2(psiProps.Origin.x + halfSize, psiProps.Origin.y - halfSize));
				poly.AddPoint(new Vector2(psiProps.Origin.x + halfSize, psiProps.Origin.y + halfSize));
				poly.AddPoint(new Vector2(psiProps.Origin.x - halfSize, psiProps.Origin.y + halfSize));
				poly.Closed = true;
				return poly;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
				return null;
			}
		}

		/// <summary>
		/// Builds the temperature plot once, from the FEM solver and then from the FVM solver,
		/// whose plot replaces the FEM one when both exist; returns null while neither solver
		/// exists.
		/// </summary>
		public PlotElementList GetFemPlot()
		{
			if (femPlot == null)
			{
				if (femHeat != null)
				{
					float atStepDistance = (float)PsiProps.DrawIsoStepDistance;
					femPlot = femHeat.GetSolutionToDraw(atStepDistance, PsiProps.GetFreeIsothermesTemperatures());
					PsiDetailProperties psiProps = PsiProps;
					for (int i = 0; i < 2; i++)
					{
						if (!psiProps.DrawFreeIsoWith[i])
						{
							continue;
						}
						float freeIsoTemperature = (float)psiProps.DrawFreeIsoTemp[i];
						bool isInPlot = false;
						foreach (PlotIsoThermPoly item in (List<PlotIsoThermPoly>)femPlot.IsoThermList)
						{
							if (Math.Abs(freeIsoTemperature - ((List<HeatNode>)item.nodes)[0].temperature) < 0.0999f)
							{
								isInPlot = true;
								break;
							}
						}
					}
				}
				if (fvmHeat != null)
				{
					float atStepDistance2 = (float)PsiProps.DrawIsoStepDistance;
					femPlot = fvmHeat.GetSolutionToDraw(atStepDistance2, PsiProps.GetFreeIsothermesTemperatures());
				}
			}
			return femPlot;
		}

		/// <summary>
		/// Builds the heat flow plot once from the FEM solver and the temperature plot. With a
		/// range above 0.001 it adds isotherms at range / steps with at least 2 steps, so a range
		/// of 25 with a count of 0 gives 12.5, and then it places the arrows.
		/// </summary>
		public PlotHeatFlow GetFlowPlot()
		{
			if (flowPlot == null && femHeat != null)
			{
				_ = PsiProps.DrawIsoStepDistance;
				flowPlot = femHeat.GetFlowGetSolutionToDraw(GetFemPlot());
				if (flowPlot != null)
				{
					double temperatureRange = flowPlot.maxT - flowPlot.minT;
					int stepCount = Math.Max(2, PsiProps.DrawHeatFlowIsoStepCount);
					if (temperatureRange > 0.001)
					{
						bool b = flowPlot.CalcIsoThermes((float)(temperatureRange / (double)stepCount));
					}
					float atStepDistance = (float)PsiProps.DrawHeatFlowArrowGridDist;
					float atLength = (float)PsiProps.DrawHeatFlowArrowMaxLen;
					flowPlot.CalcHeatFlowVectors(atStepDistance, atLength);
				}
			}
			return flowPlot;
		}

		/// <summary>
		/// The heat flow arrows of the result; empty without a result.
		/// </summary>
		public PlotList<PlotHeatFlowVector> GetHeatFlowArrowPositions()
		{
			PlotHeatFlow plot = GetFlowPlot();
			if (plot != null && plot.FlowVectors != null)
			{
				return plot.FlowVectors;
			}
			return new PlotList<PlotHeatFlowVector>();
		}

		/// <summary>
		/// Calculates the detail again when asked to or when it holds no result; operationCanceled
		/// tells whether the user broke the calculation off.
		/// </summary>
		public void UpdateCalculation(IView view, bool doRecalculation, ref bool operationCanceled)
		{
			operationCanceled = false;
			if (!doRecalculation && IsCalculated())
			{
				return;
			}
			// Results are dropped before recalculating so that a failed run leaves no old result
			// behind.
			ClearCache();
			DoWorkFEM(view, false, ref operationCanceled);
		}

		/// <summary>
		/// Drops the mesh together with the solvers and results built on it, so the next step
		/// meshes again.
		/// </summary>
		internal void ClearMeshFlag()
		{
			ClearCache();
		}

		/// <summary>
		/// Meshes the detail again and sets up its heat conduction model for the current
		/// calculation type.
		/// </summary>
		internal void RefreshFEM(IView aView)
		{
			if (mesh2D == null)
			{
				mesh2D = New2DMesh();
			}
			// When meshing fails, the previous solver and plots are kept.
			if (!AddOwnSingleValueFEMNetToMesh(aView))
			{
				return;
			}
			// Plots are reset so the next GetFemPlot and GetFlowPlot build them from this solver.
			femHeat = mesh2D.CreateFemHeat(PsiProps.CalcType == ePsiThermTypeOfCalculation.fValue ? eMeshCalcType.fValue : eMeshCalcType.psiValue, null, null);
			femPlot = null;
			flowPlot = null;
		}

		/// <summary>
		/// Sorts the thermal bridge objects of the list (not the detail itself): those that are
		/// part of the calculation into pdObjects, the others into otherObjects.
		/// </summary>
		internal static void GetAllPsiObjects(BaseObjectCollList list, BaseObjectCollList pdObjects, BaseObjectCollList otherObjects)
		{
			foreach (IBaseObject obj in list)
			{
				IPsiThermElement psiElement = obj as IPsiThermElement;
				if (psiElement == null || obj is PsiDetailElement)
				{
					continue;
				}
				if (psiElement.IsPartOfPsiTherm)
				{
					pdObjects.Add(obj);
				}
				else
				{
					otherObjects.Add(obj);
				}
			}
		}

		/// <summary>
		/// The material areas (polygons and rectangles) of the detail's foil.
		/// </summary>
		internal BaseObjectCollList getSuperelementlist()
		{
			BaseObjectCollList superElements = new BaseObjectCollList();
			if (Foil != null)
			{
				// Boundaries go into a throwaway list.
				InitSortObjectsInScratchList(((BGroup)Foil).BaseObjectList, superElements, new BaseObjectCollList());
			}
			return superElements;
		}

		/// <summary>
		/// Gives the detail the properties it lacks (the application's defaults).
		/// </summary>
		internal void RefreshProperties()
		{
			// Defaults are cloned, so the detail gets its own copy; the fill default is created
			// with the Poly type.
			if (PsiProps == null)
			{
				PsiDetailProperties psiDetailProperties = Application.BaseProps.FindBaseProperties(typeof(PsiDetailElement), 0, typeof(PsiDetailProperties)) as PsiDetailProperties;
				if (psiDetailProperties == null)
				{
					psiDetailProperties = new PsiDetailProperties(typeof(PsiDetailElement), 0);
				}
				Properties.Add(psiDetailProperties.Clone() as BaseProperties);
			}
			if (FillProps == null)
			{
				Filled2DProperties fillProps = Application.BaseProps.FindBaseProperties(typeof(PsiDetailElement), 0, typeof(Filled2DProperties)) as Filled2DProperties;
				if (fillProps == null)
				{
					fillProps = new Filled2DProperties(typeof(PsiDetailElement), 0, Filled2DType.Poly);
				}
				Properties.Add(fillProps.Clone() as BaseProperties);
			}
		}

		/// <summary>
		/// Makes the given view the one that shows the detail.
		/// </summary>
		internal void SetView(IView view)
		{
			if (view != null && PsiProps != null)
			{
				PsiProps.SetViewName(view);
			}
		}

		public HeatConduction2D FemHeat2D
		{
			get
			{
				return femHeat;
			}
			set
			{
				femHeat = value;
			}
		}

		public IFvmHeat2D FvmHeat2D
		{
			get
			{
				return fvmHeat;
			}
			set
			{
				fvmHeat = value;
			}
		}

		/// <summary>
		/// First PsiDetailProperties in objectProps, searched again on each call; null when absent,
		/// and many members read it without a check.
		/// </summary>
		public PsiDetailProperties PsiProps
		{
			get
			{
				IBasePropertiesEnumerator enumerator = base.objectProps.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						BaseProperties current = enumerator.Current;
						if (current is PsiDetailProperties)
						{
							return current as PsiDetailProperties;
						}
					}
				}
				finally
				{
					if (enumerator is IDisposable disposable)
					{
						disposable.Dispose();
					}
				}
				return null;
			}
		}

		internal FemMesh2D Mesh
		{
			get
			{
				return mesh2D;
			}
			set
			{
				mesh2D = value;
			}
		}

		/// <summary>
		/// First Filled2DProperties in objectProps; the constructor adds it after the detail
		/// properties.
		/// </summary>
		public Filled2DProperties FillProps
		{
			get
			{
				IBasePropertiesEnumerator enumerator = base.objectProps.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						BaseProperties current = enumerator.Current;
						if (current is Filled2DProperties)
						{
							return current as Filled2DProperties;
						}
					}
				}
				finally
				{
					if (enumerator is IDisposable disposable)
					{
						disposable.Dispose();
					}
				}
				return null;
			}
		}
	}
}
