using Torvolio.CyCore;

namespace Torvolio.PlugIns.Diagnostics
{
	/// <summary>
	/// One user of a material: a base object, or the properties of a base object (then
	/// UsingBaseObject is null). DefaultBasePropertiess tells properties that are the defaults new
	/// objects get, not the properties of a placed object.
	/// </summary>
	public class MaterialUsageInfoEntry
	{
		private readonly BaseObject _usingBaseObject;
		private readonly BaseProperties _usingBaseProperties;
		private readonly bool _defaultBaseProperties;

		public MaterialUsageInfoEntry(BaseObject usingBaseObject)
		{
			_usingBaseObject = usingBaseObject;
		}

		public MaterialUsageInfoEntry(BaseProperties usingBaseProperties, bool defaultBaseProperties)
		{
			_usingBaseProperties = usingBaseProperties;
			_defaultBaseProperties = defaultBaseProperties;
		}

		public BaseObject UsingBaseObject
		{
			get { return _usingBaseObject; }
		}

		public BaseProperties UsingBaseProperties
		{
			get { return _usingBaseProperties; }
		}

		public bool DefaultBasePropertiess
		{
			get { return _defaultBaseProperties; }
		}
	}
}
