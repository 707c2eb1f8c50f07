using System.Reflection;

[assembly: AssemblyVersion("10.0.6.0")]
