using System;
using Torvolio.CyPlugIn;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// A loaded plug-in with the assembly it came from.
	/// </summary>
	public class PlugInData
	{
		private readonly IPlugIn plugIn;
		private readonly string assemblyPath;
		private readonly string assemblyFullName;

		public PlugInData(IPlugIn plugIn, string assemblyPath, string assemblyFullName)
		{
			this.plugIn = plugIn;
			this.assemblyPath = assemblyPath;
			this.assemblyFullName = assemblyFullName;
		}

		public IPlugIn PlugIn
		{
			get { return this.plugIn; }
		}

		/// <summary>
		/// The file the plug-in's assembly was loaded from.
		/// </summary>
		public string AssemblyPath
		{
			get { return this.assemblyPath; }
		}

		public string AssemblyFullName
		{
			get { return this.assemblyFullName; }
		}

		/// <summary>
		/// True once <see cref="IPlugIn.Initialize"/> ran without an error.
		/// </summary>
		public bool Initialized { get; internal set; }
	}
}
