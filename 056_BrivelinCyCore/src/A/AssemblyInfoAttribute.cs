/*
 * Marks the assembly with a descriptive text through a locally declared attribute type.
 */
[assembly: A.AssemblyInfo("Workbench engine CyCore.exe Interface")]
namespace A
{
	internal class AssemblyInfoAttribute : System.Attribute
	{
		public AssemblyInfoAttribute(string str)
		{
		}
	}
}
