/*
 * Holds the conversion options that ProgressDialog applies to each object, and exchanges them with
 * a configuration category and a settings dialog page. ReadDefaults fills the properties from
 * named options, with a fallback per option when a stored value is null, and WriteDefaults writes
 * them back and persists the configuration. CopyValuesTo copies every field and is used by the
 * copy constructor and Clone. CreateInfoChunk is derived from the six company and product text
 * fields. The string setters ignore null, so those fields stay non-null, which CreateInfoChunk and
 * the DocumentName check in convertObject rely on.
 */
using ResourceHelper = Torvolio.PlugIns.Converter.ResourceHelper;
using Torvolio;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Converter;

namespace TorvolioObjectScaling
{
	/// <summary>
	/// Acts as dialog data, as a source and store of configuration defaults, and as the provider of
	/// its own settings page.
	/// </summary>
	internal class ConverterSettings : CyDialogData, ICyDialogDefaultsProvider, ICyDialogPageProvider
	{
		internal DropMode DropMode {
			get {
				return dropMode;
			}
			set {
				dropMode = value;
			}
		}
		
		internal double DefaultZ {
			get {
				return defaultZ;
			}
			set {
				defaultZ = value;
			}
		}
		
		/// <summary>
		/// A null value is ignored. A non-empty name makes convertObject embed that document as a
		/// PDF chunk.
		/// </summary>
		internal string DocumentName {
			get {
				return documentName;
			}
			set {
				if (value != null) {
					documentName = value;
				}
			}
		}
		
		/// <summary>
		/// As with the other text properties, a null assignment keeps the previous value.
		/// </summary>
		public string ProductUrl {
			get {
				return productUrl;
			}
			set {
				if (value != null) {
					productUrl = value;
				}
			}
		}
		
		public string ShownProductUrl {
			get {
				return shownProductUrl;
			}
			set {
				if (value != null) {
					shownProductUrl = value;
				}
			}
		}
		
		public string CompanyUrl {
			get {
				return companyUrl;
			}
			set {
				if (value != null) {
					companyUrl = value;
				}
			}
		}
		
		public string ShownCompanyUrl {
			get {
				return shownCompanyUrl;
			}
			set {
				if (value != null) {
					shownCompanyUrl = value;
				}
			}
		}
		
		public string Company {
			get {
				return company;
			}
			set {
				if (value != null) {
					company = value;
				}
			}
		}
		
		public string Product {
			get {
				return product;
			}
			set {
				if (value != null) {
					product = value;
				}
			}
		}
		
		/// <summary>
		/// Applied equally to X, Y and Z by convertObject; 1.0 keeps the object's size.
		/// </summary>
		public double ScaleFactor {
			get {
				return scaleFactor;
			}
			set {
				scaleFactor = value;
			}
		}
		
		public bool TwoSidedMat {
			get {
				return twoSidedMat;
			}
			set {
				twoSidedMat = value;
			}
		}
		
		/// <summary>
		/// True when any of the six text fields is non-empty. With only Company set it is true;
		/// with all six empty it is false and no info chunk is written.
		/// </summary>
		public bool CreateInfoChunk {
			get {
				return (company != string.Empty || companyUrl != string.Empty || shownCompanyUrl != string.Empty || product != string.Empty || productUrl != string.Empty || shownProductUrl != string.Empty);
			}
		}
		
		/// <summary>
		/// With ChangeDiffuseRate set, any value other than exactly 1.0 is applied to the object's
		/// diffuse values.
		/// </summary>
		public double DiffuseFactor {
			get {
				return diffuseFactor;
			}
			set {
				diffuseFactor = value;
			}
		}
		
		public bool ChangeDiffuseRate {
			get {
				return changeDiffuseRate;
			}
			set {
				changeDiffuseRate = value;
			}
		}
		
		public bool WeldMaterials {
			get {
				return weldMaterials;
			}
			set {
				weldMaterials = value;
			}
		}
		
		public double DiffuseRateIfZero {
			get {
				return diffuseRateIfZero;
			}
			set {
				diffuseRateIfZero = value;
			}
		}
		
		public bool ChangeDiffuseRateIfZero {
			get {
				return changeDiffuseRateIfZero;
			}
			set {
				changeDiffuseRateIfZero = value;
			}
		}
		
		public double SpecularRate {
			get {
				return specularRate;
			}
			set {
				specularRate = value;
			}
		}
		
		public bool ChangeSpecularRate {
			get {
				return changeSpecularRate;
			}
			set {
				changeSpecularRate = value;
			}
		}
		
		public double Shininess {
			get {
				return shininess;
			}
			set {
				shininess = value;
			}
		}
		
		public bool ChangeShininess {
			get {
				return changeShininess;
			}
			set {
				changeShininess = value;
			}
		}
		
		/// <summary>
		/// The rotation is applied only when this is true and RotationZ is non-zero.
		/// </summary>
		public bool RotateZ {
			get {
				return rotateZ;
			}
			set {
				rotateZ = value;
			}
		}
		
		public double RotationZ {
			get {
				return rotationZ;
			}
			set {
				rotationZ = value;
			}
		}
		
		private DropMode dropMode;
		private double defaultZ = 0.0;
		private string documentName = string.Empty;
		private string product = string.Empty;
		private string company = string.Empty;
		private string companyUrl = string.Empty;
		private string shownCompanyUrl = string.Empty;
		private string productUrl = string.Empty;
		private string shownProductUrl = string.Empty;
		private double scaleFactor = 1.0;
		private bool twoSidedMat = false;
		/// <summary>
		/// Starts at 0.0 unless the defaults constructor or ReadDefaults sets it.
		/// </summary>
		private double diffuseFactor;
		private double specularRate;
		private bool changeSpecularRate = false;
		private bool changeDiffuseRate = false;
		private bool changeDiffuseRateIfZero = false;
		private double diffuseRateIfZero;
		private bool weldMaterials = false;
		private double shininess;
		private bool changeShininess = false;
		private bool rotateZ = false;
		private double rotationZ;
		/// <summary>
		/// With initWithDefaults false, the fields keep their initialisers. With true, the values
		/// come from the ObjectConvert configuration category.
		/// </summary>
		internal ConverterSettings(bool initWithDefaults)
		{
			if (initWithDefaults) {
				CyDialogDefaultsEventArgs ev = new CyDialogDefaultsEventArgs();
				ev.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.ObjectConvert, this)];
				// This runs before ReadDefaults, so 1.0 is kept only when no DiffuseFactor is
				// stored. With 1.0, convertObject skips the diffuse change even when
				// ChangeDiffuseRate is set.
				diffuseFactor = 1.0;
				ReadDefaults(ev);
			}
		}
		
		/// <summary>
		/// Field initialisers run first; CopyValuesTo then overwrites every field with the other
		/// instance's values.
		/// </summary>
		internal ConverterSettings(ConverterSettings other)
		{
			other.CopyValuesTo(this);
		}
		
		public override object Clone()
		{
			return new ConverterSettings(this);
		}
		
		/// <summary>
		/// Throws BaseArgumentNullException when destination is null or not a ConverterSettings.
		/// Otherwise all 22 fields declared here are copied; text fields go through setters or
		/// direct assignment, and both keep them non-null.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			ConverterSettings cs = destination as ConverterSettings;
			if (!(destination is ConverterSettings)) {
				throw new BaseArgumentNullException("destinationProps");
			}
			cs.DropMode = dropMode;
			cs.DefaultZ = defaultZ;
			cs.DocumentName = documentName;
			cs.company = company;
			cs.product = product;
			cs.productUrl = productUrl;
			cs.shownProductUrl = shownProductUrl;
			cs.companyUrl = companyUrl;
			cs.shownCompanyUrl = shownCompanyUrl;
			cs.ScaleFactor = scaleFactor;
			cs.twoSidedMat = twoSidedMat;
			cs.diffuseFactor = diffuseFactor;
			cs.specularRate = specularRate;
			cs.changeSpecularRate = changeSpecularRate;
			cs.shininess = shininess;
			cs.changeDiffuseRate = changeDiffuseRate;
			cs.changeShininess = changeShininess;
			cs.changeDiffuseRateIfZero = changeDiffuseRateIfZero;
			cs.diffuseRateIfZero = diffuseRateIfZero;
			cs.weldMaterials = weldMaterials;
			cs.rotateZ = rotateZ;
			cs.rotationZ = rotationZ;
		}
		
		/// <summary>
		/// Returns false when args is null. The page is bound to this instance through
		/// SetDataReference, so edits on the page change this object. It is added under
		/// ParentPageNode when one is given, otherwise at the top level of PageContainer.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			ObjectConvertPage objectConvertPage;
			
			if (args == null)
				return false;
			objectConvertPage = new ObjectConvertPage(true);
			objectConvertPage.SetDataReference(this);
			objectConvertPage.ListImage = ResourceHelper.LoadBitmap("imgBatchSettings");
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(objectConvertPage);
			else
				args.PageContainer.PageNodes.Add(objectConvertPage);
			return true;
		}
		
		/// <summary>
		/// A missing option sets the result to false, but reading continues with the next one. A
		/// present option with a null value takes the fallback shown. Stored values are unboxed
		/// with direct casts, so each must hold the property's exact type.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool success = true;
			
			CyConfigCategory cyConfigCategory = eventArgs.ConfigCategory;
			if (cyConfigCategory != null) {
				
				CyConfigOption cyConfigOption = cyConfigCategory.Options["PlaceHeight"];
				if (cyConfigOption == null) {
					success = false;
				} else
					DropMode = cyConfigOption.Value == null ? DropMode.DropToGeometry : (DropMode)cyConfigOption.Value;
				
				cyConfigOption = cyConfigCategory.Options["Height"];
				if (cyConfigOption == null) {
					success = false;
				} else
					DefaultZ = cyConfigOption.Value == null ? 0.0 : (double)cyConfigOption.Value;
				
				cyConfigOption = cyConfigCategory.Options["ScaleFactor"];
				if (cyConfigOption == null) {
					success = false;
				} else
					ScaleFactor = (cyConfigOption.Value == null ? 1.0 : (double)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["twoSidedMat"];
				if (cyConfigOption == null) {
					success = false;
				} else
					TwoSidedMat = (cyConfigOption.Value == null ? false : (bool)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["Url"];
				if (cyConfigOption == null) {
					success = false;
				} else
					CompanyUrl = (cyConfigOption.Value == null ? string.Empty : (string)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["ShownUrl", true];
				if (cyConfigOption == null) {
					success = false;
				} else
					ShownCompanyUrl = (cyConfigOption.Value == null ? string.Empty : (string)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["ProductUrl"];
				if (cyConfigOption == null) {
					success = false;
				} else
					ProductUrl = (cyConfigOption.Value == null ? string.Empty : (string)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["ShownProductUrl", true];
				if (cyConfigOption == null) {
					success = false;
				} else
					ShownProductUrl = (cyConfigOption.Value == null ? string.Empty : (string)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["DocumentName"];
				if (cyConfigOption == null) {
					success = false;
				} else
					DocumentName = (cyConfigOption.Value == null ? string.Empty : (string)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["product"];
				if (cyConfigOption == null) {
					success = false;
				} else
					Product = (cyConfigOption.Value == null ? string.Empty : (string)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["Company"];
				if (cyConfigOption == null) {
					success = false;
				} else
					Company = (cyConfigOption.Value == null ? string.Empty : (string)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["DiffuseFactor"];
				if (cyConfigOption == null) {
					success = false;
				} else
					DiffuseFactor = (cyConfigOption.Value == null ? 1.0 : (double)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["ChangeDiffuseRate"];
				if (cyConfigOption == null) {
					success = false;
				} else
					ChangeDiffuseRate = (cyConfigOption.Value == null ? false : (bool)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["SpecularRate"];
				if (cyConfigOption == null) {
					success = false;
				} else
					SpecularRate = (cyConfigOption.Value == null ? 1.0 : (double)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["ChangeSpecularRate"];
				if (cyConfigOption == null) {
					success = false;
				} else
					ChangeSpecularRate = (cyConfigOption.Value == null ? false : (bool)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["DiffuseRateIfZero"];
				if (cyConfigOption == null) {
					success = false;
				} else
					DiffuseRateIfZero = (cyConfigOption.Value == null ? 1.0 : (double)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["ChangeDiffuseRateIfZero"];
				if (cyConfigOption == null) {
					success = false;
				} else
					ChangeDiffuseRateIfZero = (cyConfigOption.Value == null ? false : (bool)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["WeldMaterials"];
				if (cyConfigOption == null) {
					success = false;
				} else
					WeldMaterials = (cyConfigOption.Value == null ? false : (bool)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["ChangeShininess"];
				if (cyConfigOption == null) {
					success = false;
				} else
					ChangeShininess = (cyConfigOption.Value == null ? false : (bool)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["Shininess"];
				if (cyConfigOption == null) {
					// Unlike most options, a missing Shininess or RotationZ option falls back to
					// 1.0 without making the result false.
					Shininess = 1.0;
				} else
					Shininess = (cyConfigOption.Value == null ? 1.0 : (double)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["RotateZ"];
				if (cyConfigOption == null) {
					success = false;
				} else
					RotateZ = (cyConfigOption.Value == null ? false : (bool)cyConfigOption.Value);
				
				cyConfigOption = cyConfigCategory.Options["RotationZ"];
				if (cyConfigOption == null) {
					RotationZ = 1.0;
				} else
					RotationZ = (cyConfigOption.Value == null ? 1.0 : (double)cyConfigOption.Value);
				
			} else {
				// A null category changes nothing and returns false.
				success = false;
			}
			
			return success;
		}
		
		/// <summary>
		/// Only options that exist and already hold a non-null value are overwritten; others are
		/// left as they are. DropMode is stored as an int.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool success = false;
			
			CyConfigCategory cyConfigCategory = eventArgs.ConfigCategory;
			if (cyConfigCategory != null) {
				
				CyConfigOption cyConfigOption = cyConfigCategory.Options["PlaceHeight", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = (int)DropMode;
				
				cyConfigOption = cyConfigCategory.Options["Height", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = DefaultZ;
				
				cyConfigOption = cyConfigCategory.Options["ScaleFactor", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ScaleFactor;
				
				cyConfigOption = cyConfigCategory.Options["twoSidedMat", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = TwoSidedMat;
				
				cyConfigOption = cyConfigCategory.Options["Url", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = CompanyUrl;
				
				cyConfigOption = cyConfigCategory.Options["ShownUrl", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ShownCompanyUrl;
				
				cyConfigOption = cyConfigCategory.Options["ProductUrl", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ProductUrl;
				
				cyConfigOption = cyConfigCategory.Options["ShownProductUrl", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ShownProductUrl;
				
				cyConfigOption = cyConfigCategory.Options["DocumentName", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = DocumentName;
				
				cyConfigOption = cyConfigCategory.Options["product", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = Product;
				
				cyConfigOption = cyConfigCategory.Options["Company", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = Company;
				
				cyConfigOption = cyConfigCategory.Options["DiffuseFactor", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = DiffuseFactor;
				
				cyConfigOption = cyConfigCategory.Options["ChangeDiffuseRate", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ChangeDiffuseRate;
				
				cyConfigOption = cyConfigCategory.Options["SpecularRate", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = SpecularRate;
				
				cyConfigOption = cyConfigCategory.Options["ChangeSpecularRate", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ChangeSpecularRate;
				
				cyConfigOption = cyConfigCategory.Options["DiffuseRateIfZero", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = DiffuseRateIfZero;
				
				cyConfigOption = cyConfigCategory.Options["ChangeDiffuseRateIfZero", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ChangeDiffuseRateIfZero;
				
				cyConfigOption = cyConfigCategory.Options["WeldMaterials", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = WeldMaterials;
				
				cyConfigOption = cyConfigCategory.Options["ChangeShininess", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = ChangeShininess;
				
				cyConfigOption = cyConfigCategory.Options["Shininess", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = Shininess;
				
				cyConfigOption = cyConfigCategory.Options["RotationZ", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = RotationZ;
				
				cyConfigOption = cyConfigCategory.Options["RotateZ", true];
				if (cyConfigOption != null && cyConfigOption.Value != null)
					cyConfigOption.Value = RotateZ;
				
				// The result reflects only PersistChanges; a null category returns false without
				// writing.
				success = cyConfigCategory.Configuration.PersistChanges();
			}
			
			return success;
		}
	}
}
