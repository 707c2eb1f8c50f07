namespace Torvolio.CyCore.Editing.AssignProperties
{
	using System;

	/// <summary>
	/// Entry point of "assign properties": copies chosen properties of one object to other
	/// objects the user picks.
	/// </summary>
	public static class AssignProperties
	{
		/// <summary>
		/// Starts the assign-properties tool in the object's document with the object as the
		/// source of the properties.
		/// </summary>
		public static void AssignObjectProperties(IBaseObject sourceObject)
		{
			Document doc = sourceObject.Document;
			ToolAssignProperties tool = new ToolAssignProperties(doc, sourceObject);
			doc.ToolStack.Push(tool, true);
		}
	}
}
