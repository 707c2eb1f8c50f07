using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[assembly: AssemblyVersion("12.0.7.0")]
[assembly: AssemblyTitle("AEC Manager AddIn")]
[assembly: AssemblyDescription("Dokument Management")]
[assembly: Guid("364150b3-5e5b-443b-9065-07f746501c26")]
[assembly: AssemblyProduct("AEC Manager")]
[assembly: AssemblyConfiguration("")]
[assembly: InternalsVisibleTo("CyArch.Updater")]
