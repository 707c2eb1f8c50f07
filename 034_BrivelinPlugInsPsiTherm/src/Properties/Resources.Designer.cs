namespace Brivelin.PlugIns.PsiTherm.Properties
{
	/// <summary>
	/// Typed access to the plug-in's images (Resources.resx).
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
	[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
	[global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
	internal class Resources
	{
		private static global::System.Resources.ResourceManager resourceMan;

		private static global::System.Globalization.CultureInfo resourceCulture;

		internal Resources()
		{
		}

		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					resourceMan = new global::System.Resources.ResourceManager("Brivelin.PlugIns.PsiTherm.Properties.Resources", typeof(Resources).Assembly);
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

		internal static global::System.Drawing.Bitmap adddim_16x38
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("adddim_16x38", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap AddRVTConv20
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("AddRVTConv20", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap createtransition_20x18
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("createtransition_20x18", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap EditPsiDetail_ExtendHow3_D_add
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("EditPsiDetail_ExtendHow3_D_add", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap EditPsiDetail_ExtendHow3_D_add_Reverse
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("EditPsiDetail_ExtendHow3_D_add_Reverse", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap EditPsiDetail_ExtendHow_IFC_to3D_20
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("EditPsiDetail_ExtendHow_IFC_to3D_20", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap EditPsiDetailExtendHow6
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("EditPsiDetailExtendHow6", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_000
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_000", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_001
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_001", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_002
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_002", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_003
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_003", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_004
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_004", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_005
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_005", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_006
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_006", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_007
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_007", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_008
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_008", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_009
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_009", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_010
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_010", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_011
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_011", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_012
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_012", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_013
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_013", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_014
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_014", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_015
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_015", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_016
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_016", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_017
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_017", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_018
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_018", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_019
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_019", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_020
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_020", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_021
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_021", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_022
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_022", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_023
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_023", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_024
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_024", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_025
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_025", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_026
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_026", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_027
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_027", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_028
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_028", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_029
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_029", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_030
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_030", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Image_P_032
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Image_P_032", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap MaterialPic16
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("MaterialPic16", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap MaterialSet16
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("MaterialSet16", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Module16
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Module16", resourceCulture); }
		}

		internal static global::System.Drawing.Bitmap Module32
		{
			get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Module32", resourceCulture); }
		}
	}
}
