/*
 * Sets the assembly title and version, and declares an attribute whose string argument is
 * discarded.
 */
using System;
using System.Reflection;

[assembly: AssemblyTitle("DraraLio.V2.1")]
[assembly: AssemblyVersion("10.0.6.0")]
namespace A
{
	internal class AssemblyInfoAttribute : Attribute
	{
		public AssemblyInfoAttribute(string str)
		{
		}
	}
}
