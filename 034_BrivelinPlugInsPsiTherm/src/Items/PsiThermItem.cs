using System.Collections.Generic;
using System.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// One calculation of a detail as it is exported: the position, the pictures, the input data
	/// (areas, boundaries, U-value sections, materials, modules), the results and the protocol.
	/// </summary>
	public class PsiThermItem
	{
		private List<UValueItem> uValueList = new List<UValueItem>();
		private List<ModuleItem> moduleList = new List<ModuleItem>();
		private List<MaterialItem> materialList = new List<MaterialItem>();
		private L2DCalculationItem l2dCalculation = new L2DCalculationItem();
		private List<InputDataMaterialArea> inputData_AreaList = new List<InputDataMaterialArea>();
		private List<InputDataBoundary> inputData_BoundaryList = new List<InputDataBoundary>();
		private List<InputDataUValue> inputData_UValueList = new List<InputDataUValue>();
		private List<ProtocolText> protocolTextList = new List<ProtocolText>();
		private List<PsiValueCalcRow> psiValueCalcTable = new List<PsiValueCalcRow>();

		public string PositionNum { get; set; }
		public string PositionName { get; set; }
		public string Remark1 { get; set; }
		public string Remark2 { get; set; }
		public string Remark3 { get; set; }
		public string Remark4 { get; set; }

		/// <summary>Temperature field with the boundaries.</summary>
		public Bitmap PictureBoundary { get; set; }
		/// <summary>Colour gradient of the temperatures.</summary>
		public Bitmap PictureGradient { get; set; }
		/// <summary>Materials (hatched).</summary>
		public Bitmap PictureHatched { get; set; }
		public Bitmap PictureHeatFlow { get; set; }
		public Bitmap PictureIsotherm { get; set; }
		/// <summary>Table of the inside temperatures.</summary>
		public Bitmap PictureTemTable { get; set; }

		public List<UValueItem> UValueList { get { return uValueList; } }
		public List<ModuleItem> ModuleList { get { return moduleList; } }
		public List<MaterialItem> MaterialList { get { return materialList; } }
		public L2DCalculationItem L2dCalculation { get { return l2dCalculation; } }

		public ResultFValuesClass ResultsFValueCalculation { get; set; }
		public ResultPsiValuesClass ResultsPsiValueCalculation { get; set; }
		/// <summary>Length the psi value refers to.</summary>
		public double ValuePsiLenght { get; set; }
		/// <summary>The steps of the psi value calculation.</summary>
		public List<PsiValueCalcRow> PsiValueCalcTable { get { return psiValueCalcTable; } }

		public List<InputDataMaterialArea> InputData_AreaList { get { return inputData_AreaList; } }
		public List<InputDataBoundary> InputData_BoundaryList { get { return inputData_BoundaryList; } }
		public List<InputDataUValue> InputData_UValueList { get { return inputData_UValueList; } }
		public List<ProtocolText> ProtocolTextList { get { return protocolTextList; } }
	}
}
