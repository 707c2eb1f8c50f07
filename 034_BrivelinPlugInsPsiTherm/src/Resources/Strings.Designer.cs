namespace Brivelin.PlugIns.PsiTherm.Resources
{
	/// <summary>
	/// Typed access to the plug-in's texts (Strings.resx).
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
	[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
	[global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
	internal class Strings
	{
		private static global::System.Resources.ResourceManager resourceMan;

		private static global::System.Globalization.CultureInfo resourceCulture;

		internal Strings()
		{
		}

		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					resourceMan = new global::System.Resources.ResourceManager("Brivelin.PlugIns.PsiTherm.Resources.Strings", typeof(Strings).Assembly);
				}
				return resourceMan;
			}
		}

		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Globalization.CultureInfo Culture
		{
			get { return resourceCulture; }
			set { resourceCulture = value; }
		}

		internal static string licAdminModules
		{
			get { return ResourceManager.GetString("licAdminModules", resourceCulture); }
		}

		internal static string licBaseModules
		{
			get { return ResourceManager.GetString("licBaseModules", resourceCulture); }
		}

		internal static string licOwnModules
		{
			get { return ResourceManager.GetString("licOwnModules", resourceCulture); }
		}

		internal static string licProfModules
		{
			get { return ResourceManager.GetString("licProfModules", resourceCulture); }
		}

		internal static string meshBordersTogether
		{
			get { return ResourceManager.GetString("meshBordersTogether", resourceCulture); }
		}

		internal static string meshElements
		{
			get { return ResourceManager.GetString("meshElements", resourceCulture); }
		}

		internal static string meshGlobalRef
		{
			get { return ResourceManager.GetString("meshGlobalRef", resourceCulture); }
		}

		internal static string meshJoinBorder
		{
			get { return ResourceManager.GetString("meshJoinBorder", resourceCulture); }
		}

		internal static string meshMeshing
		{
			get { return ResourceManager.GetString("meshMeshing", resourceCulture); }
		}

		internal static string meshRemoveShortEdges
		{
			get { return ResourceManager.GetString("meshRemoveShortEdges", resourceCulture); }
		}

		internal static string pluginNameBaseLong
		{
			get { return ResourceManager.GetString("pluginNameBaseLong", resourceCulture); }
		}

		internal static string pluginNameLong
		{
			get { return ResourceManager.GetString("pluginNameLong", resourceCulture); }
		}

		internal static string pluginNameModLong
		{
			get { return ResourceManager.GetString("pluginNameModLong", resourceCulture); }
		}

		internal static string pluginNameProfisLong
		{
			get { return ResourceManager.GetString("pluginNameProfisLong", resourceCulture); }
		}

		internal static string pluginNameStudentLong
		{
			get { return ResourceManager.GetString("pluginNameStudentLong", resourceCulture); }
		}

		internal static string pluginNameViewerLong
		{
			get { return ResourceManager.GetString("pluginNameViewerLong", resourceCulture); }
		}

		internal static string pluginNameViewerModLong
		{
			get { return ResourceManager.GetString("pluginNameViewerModLong", resourceCulture); }
		}

		internal static string psithermToolbox
		{
			get { return ResourceManager.GetString("psithermToolbox", resourceCulture); }
		}

		internal static string strBB2E_Facade
		{
			get { return ResourceManager.GetString("strBB2E_Facade", resourceCulture); }
		}

		internal static string strBB2E_RoofWindow
		{
			get { return ResourceManager.GetString("strBB2E_RoofWindow", resourceCulture); }
		}

		internal static string strBB2E_SkylineDome
		{
			get { return ResourceManager.GetString("strBB2E_SkylineDome", resourceCulture); }
		}

		internal static string strBB2E_Window
		{
			get { return ResourceManager.GetString("strBB2E_Window", resourceCulture); }
		}

		internal static string strEditMaterialTrans
		{
			get { return ResourceManager.GetString("strEditMaterialTrans", resourceCulture); }
		}

		internal static string strEditMaterialTrans01
		{
			get { return ResourceManager.GetString("strEditMaterialTrans01", resourceCulture); }
		}

		internal static string strEditMaterialTrans02
		{
			get { return ResourceManager.GetString("strEditMaterialTrans02", resourceCulture); }
		}

		internal static string strEvaluationLine
		{
			get { return ResourceManager.GetString("strEvaluationLine", resourceCulture); }
		}

		internal static string strEvaluationLineCaption
		{
			get { return ResourceManager.GetString("strEvaluationLineCaption", resourceCulture); }
		}

		internal static string strEvaluationLinePoint3
		{
			get { return ResourceManager.GetString("strEvaluationLinePoint3", resourceCulture); }
		}

		internal static string strEvaluationLineSingular
		{
			get { return ResourceManager.GetString("strEvaluationLineSingular", resourceCulture); }
		}

		internal static string strFEMCalc102
		{
			get { return ResourceManager.GetString("strFEMCalc102", resourceCulture); }
		}

		internal static string strFEMCalc81a
		{
			get { return ResourceManager.GetString("strFEMCalc81a", resourceCulture); }
		}

		internal static string strFEMCalc81b
		{
			get { return ResourceManager.GetString("strFEMCalc81b", resourceCulture); }
		}

		internal static string strFEMCalc81c
		{
			get { return ResourceManager.GetString("strFEMCalc81c", resourceCulture); }
		}

		internal static string strFEMCalc87
		{
			get { return ResourceManager.GetString("strFEMCalc87", resourceCulture); }
		}

		internal static string strFEMCalc88
		{
			get { return ResourceManager.GetString("strFEMCalc88", resourceCulture); }
		}

		internal static string strFEMCalc89
		{
			get { return ResourceManager.GetString("strFEMCalc89", resourceCulture); }
		}

		internal static string strFEMCalc98
		{
			get { return ResourceManager.GetString("strFEMCalc98", resourceCulture); }
		}

		internal static string strLineEndPoint
		{
			get { return ResourceManager.GetString("strLineEndPoint", resourceCulture); }
		}

		internal static string strLineStartPoint
		{
			get { return ResourceManager.GetString("strLineStartPoint", resourceCulture); }
		}

		internal static string strManualShortFilename
		{
			get { return ResourceManager.GetString("strManualShortFilename", resourceCulture); }
		}

		internal static string strModuleBB2FileDescription
		{
			get { return ResourceManager.GetString("strModuleBB2FileDescription", resourceCulture); }
		}

		internal static string strModuleBB2Format
		{
			get { return ResourceManager.GetString("strModuleBB2Format", resourceCulture); }
		}

		internal static string strModuleBB2Unknown
		{
			get { return ResourceManager.GetString("strModuleBB2Unknown", resourceCulture); }
		}

		internal static string strModuleFrameMat
		{
			get { return ResourceManager.GetString("strModuleFrameMat", resourceCulture); }
		}

		internal static string strModuleFrameMat1
		{
			get { return ResourceManager.GetString("strModuleFrameMat1", resourceCulture); }
		}

		internal static string strModuleFrameMat2
		{
			get { return ResourceManager.GetString("strModuleFrameMat2", resourceCulture); }
		}

		internal static string strModuleFrameTyp
		{
			get { return ResourceManager.GetString("strModuleFrameTyp", resourceCulture); }
		}

		internal static string strModuleInsert
		{
			get { return ResourceManager.GetString("strModuleInsert", resourceCulture); }
		}

		internal static string strModuleParapet
		{
			get { return ResourceManager.GetString("strModuleParapet", resourceCulture); }
		}

		internal static string strModuleProperties
		{
			get { return ResourceManager.GetString("strModuleProperties", resourceCulture); }
		}

		internal static string strModuleTypBB2
		{
			get { return ResourceManager.GetString("strModuleTypBB2", resourceCulture); }
		}

		internal static string strModuleTypOwn
		{
			get { return ResourceManager.GetString("strModuleTypOwn", resourceCulture); }
		}

		internal static string strModuleWindowLintel
		{
			get { return ResourceManager.GetString("strModuleWindowLintel", resourceCulture); }
		}

		internal static string strModuleWindowReveal
		{
			get { return ResourceManager.GetString("strModuleWindowReveal", resourceCulture); }
		}

		internal static string strStatusToolDoneByEnter
		{
			get { return ResourceManager.GetString("strStatusToolDoneByEnter", resourceCulture); }
		}

		internal static string strTitleCountHeatBridges
		{
			get { return ResourceManager.GetString("strTitleCountHeatBridges", resourceCulture); }
		}

		internal static string strTTCreateSurfaceBoundary
		{
			get { return ResourceManager.GetString("strTTCreateSurfaceBoundary", resourceCulture); }
		}

		internal static string strTTCreateSurfaceWithU
		{
			get { return ResourceManager.GetString("strTTCreateSurfaceWithU", resourceCulture); }
		}

		internal static string strWarningCountHeatBridges
		{
			get { return ResourceManager.GetString("strWarningCountHeatBridges", resourceCulture); }
		}

		internal static string strWrongModuleTyp
		{
			get { return ResourceManager.GetString("strWrongModuleTyp", resourceCulture); }
		}
	}
}
