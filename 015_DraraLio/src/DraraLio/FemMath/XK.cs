/*
 * Exposes named texts of the DraraLio.FemMath.XK resources as static properties. Each getter asks
 * one shared ResourceManager, created on first use, for the entry whose key is the property's own
 * name. Nothing is cached per text, so each read is a fresh lookup in the current UI culture. A
 * key renamed on only one side makes its getter return null.
 */
using System.Resources;

namespace DraraLio.FemMath
{
	/// <summary>
	/// The texts of the sparse solvers' progress reports, read from the XK resources.
	/// </summary>
	internal class XK
	{
		/// <summary>
		/// Shared by every getter; it stays null until the first property read.
		/// </summary>
		private static ResourceManager resourceMan;

		internal static ResourceManager ResourceManager
		{
			get
			{
				// Created on the first read, and later reads reuse the same instance. The base
				// name must match the embedded resource's manifest name, or GetString throws
				// MissingManifestResourceException.
				if (resourceMan == null)
				{
					resourceMan = new ResourceManager("DraraLio.FemMath.XK", typeof(XK).Assembly);
				}
				return resourceMan;
			}
		}

		/// <summary>
		/// Each numbered property from _00 to _35 looks up the key equal to its own name; the
		/// lookup does not depend on the numbering.
		/// </summary>
		internal static string _00
		{
			// GetString returns null rather than throwing when the key is absent from every
			// resource set it searches.
			get { return ResourceManager.GetString("_00"); }
		}

		internal static string _01
		{
			get { return ResourceManager.GetString("_01"); }
		}

		internal static string _02
		{
			get { return ResourceManager.GetString("_02"); }
		}

		internal static string _03
		{
			get { return ResourceManager.GetString("_03"); }
		}

		internal static string _04
		{
			get { return ResourceManager.GetString("_04"); }
		}

		internal static string _05
		{
			get { return ResourceManager.GetString("_05"); }
		}

		internal static string _06
		{
			get { return ResourceManager.GetString("_06"); }
		}

		internal static string _07
		{
			get { return ResourceManager.GetString("_07"); }
		}

		internal static string _08
		{
			get { return ResourceManager.GetString("_08"); }
		}

		internal static string _09
		{
			get { return ResourceManager.GetString("_09"); }
		}

		internal static string _10
		{
			get { return ResourceManager.GetString("_10"); }
		}

		internal static string _11
		{
			get { return ResourceManager.GetString("_11"); }
		}

		internal static string _12
		{
			get { return ResourceManager.GetString("_12"); }
		}

		internal static string _13
		{
			get { return ResourceManager.GetString("_13"); }
		}

		internal static string _14
		{
			get { return ResourceManager.GetString("_14"); }
		}

		internal static string _15
		{
			get { return ResourceManager.GetString("_15"); }
		}

		internal static string _16
		{
			get { return ResourceManager.GetString("_16"); }
		}

		internal static string _17
		{
			get { return ResourceManager.GetString("_17"); }
		}

		internal static string _18
		{
			get { return ResourceManager.GetString("_18"); }
		}

		internal static string _19
		{
			get { return ResourceManager.GetString("_19"); }
		}

		internal static string _20
		{
			get { return ResourceManager.GetString("_20"); }
		}

		internal static string _21
		{
			get { return ResourceManager.GetString("_21"); }
		}

		internal static string _22
		{
			get { return ResourceManager.GetString("_22"); }
		}

		internal static string _23
		{
			get { return ResourceManager.GetString("_23"); }
		}

		internal static string _24
		{
			get { return ResourceManager.GetString("_24"); }
		}

		internal static string _25
		{
			get { return ResourceManager.GetString("_25"); }
		}

		internal static string _26
		{
			get { return ResourceManager.GetString("_26"); }
		}

		internal static string _27
		{
			get { return ResourceManager.GetString("_27"); }
		}

		internal static string _28
		{
			get { return ResourceManager.GetString("_28"); }
		}

		internal static string _29
		{
			get { return ResourceManager.GetString("_29"); }
		}

		internal static string _30
		{
			get { return ResourceManager.GetString("_30"); }
		}

		internal static string _31
		{
			get { return ResourceManager.GetString("_31"); }
		}

		internal static string _32
		{
			get { return ResourceManager.GetString("_32"); }
		}

		internal static string _33
		{
			get { return ResourceManager.GetString("_33"); }
		}

		internal static string _34
		{
			get { return ResourceManager.GetString("_34"); }
		}

		internal static string _35
		{
			get { return ResourceManager.GetString("_35"); }
		}

		/// <summary>
		/// The _str_ properties follow the same pattern. The key is the property name exactly as
		/// written, underscores and case included, because resource keys are matched
		/// case-sensitively by default.
		/// </summary>
		internal static string _str_UKK
		{
			get { return ResourceManager.GetString("_str_UKK"); }
		}

		internal static string _str_author
		{
			get { return ResourceManager.GetString("_str_author"); }
		}

		internal static string _str_cgp_generate_matrix_A
		{
			get { return ResourceManager.GetString("_str_cgp_generate_matrix_A"); }
		}

		internal static string _str_cgp_method
		{
			get { return ResourceManager.GetString("_str_cgp_method"); }
		}

		internal static string _str_max_placed
		{
			get { return ResourceManager.GetString("_str_max_placed"); }
		}

		internal static string _str_no_symetic
		{
			get { return ResourceManager.GetString("_str_no_symetic"); }
		}
	}
}
