using System;

namespace Brivelin.PlugIns.Converter
{
	/// <summary>
	/// How existing files are handled
	/// </summary>
	enum FileHandling {Keep,Replace,Ask};

}
