/*
 * Attribute that takes one string, which its constructor discards without storing.
 */
using System;

namespace Brivelin.CyAEC
{
	internal class AssemblyInfoAttribute : Attribute
	{
		public AssemblyInfoAttribute(string str)
		{
		}
	}
}
