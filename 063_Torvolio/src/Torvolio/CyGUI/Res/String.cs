namespace Torvolio.CyGUI.Res
{
	/// <summary>
	/// Names of string resources: each constant is the resource key (its own name), which the
	/// caller looks up in its own resources.
	/// </summary>
	public static class String
	{
		public const string IDS_1303_Changing = "IDS_1303_Changing";
		public const string IDS_1312_CurrentEntryIsNull = "IDS_1312_CurrentEntryIsNull";
		public const string IDS_1321_Deleting = "IDS_1321_Deleting";
		public const string IDS_1339_Inserting = "IDS_1339_Inserting";
		public const string IDS_1351_Resizing = "IDS_1351_Resizing";
		public const string IDS_1357_Rotating = "IDS_1357_Rotating";
		public const string IDS_1363_Moving = "IDS_1363_Moving";
		public const string IDS_1369_Undo = "IDS_1369_Undo";
		public const string IDS_1381_MaterialDropped = "IDS_1381_MaterialDropped";
		public const string IDS_1381_TextureDropped = "IDS_1381_TextureDropped";
	}
}
