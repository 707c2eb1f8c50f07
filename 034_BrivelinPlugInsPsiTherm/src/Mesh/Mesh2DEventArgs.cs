namespace Brivelin.PlugIns.PsiTherm.Mesh
{
	/// <summary>
	/// Carries a description, the sending object and any payload for 2D mesh events.
	/// </summary>
	public class Mesh2DEventArgs
	{
		public object sender;

		public object data;

		public string description = "";

		public Mesh2DEventArgs(string description, object sender, object data)
		{
			this.sender = sender;
			this.data = data;
			this.description = description;
		}
	}
}
