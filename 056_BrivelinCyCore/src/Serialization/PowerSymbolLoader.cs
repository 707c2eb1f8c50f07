using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// Loader for the electric (power) symbols of the catalog: symbol files (*.cys) that are
	/// registered under their own file type name, so that the catalog's power symbol category
	/// lists and places them as symbols.
	/// </summary>
	public class PowerSymbolLoader : SymbolLoader
	{
		private readonly FileTypeDescriptionList supportedFileTypes;

		public PowerSymbolLoader()
		{
			this.supportedFileTypes = new FileTypeDescriptionList(1);
			this.supportedFileTypes.Add(new FileTypeDescription(
				ResourceHelper.GetString("PowerSymbol.Dialog.Filter.CysFiles"), ".cys"));
		}

		public override string Name
		{
			get { return "PowerSymbolLoader"; }
		}

		public override FileTypeDescriptionList SupportedFileTypes
		{
			get { return this.supportedFileTypes; }
		}
	}
}
