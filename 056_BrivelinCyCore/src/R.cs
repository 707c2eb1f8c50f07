namespace Torvolio.CyCore
{
	/// <summary>
	/// The resource names (and the menu separator) the 2D view map uses for its context menu, its
	/// printing and its symbol handling.
	/// </summary>
	internal static class R
	{
		/// <summary>The separator before the file entries of the context menu.</summary>
		public const string fileOptionsString = "-";

		public const string saveViewObjectToMesh = "saveViewObjectToMesh";
		public const string saveSelectedObject = "saveSelectedObject";
		public const string contentAlreadyContainesASymbol = "contentAlreadyContainesASymbol";
		public const string messageBoxCaption = "messageBoxCaption";
		public const string applicationDemoVersion = "applicationDemoVersion";
		public const string printerVersionInformationString = "printerVersionInformationString";
		public const string symbol = "symbol";

		/// <summary>The log title when a symbol could not be made from the selection.</summary>
		public const string symbolCreationError = "Symbol creation failed";

		/// <summary>The log title when objects could not be converted into a symbol.</summary>
		public const string symbolConvertCreationError = "Symbol conversion failed";
	}
}
