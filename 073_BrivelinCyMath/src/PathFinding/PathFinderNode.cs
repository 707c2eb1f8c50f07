namespace Torvolio.CyMath.PathFinding
{
	/// <summary>
	/// One cell of a path found over an <see cref="IPathGrid"/>: its grid indices.
	/// </summary>
	public struct PathFinderNode
	{
		public int X;
		public int Y;

		public PathFinderNode(int x, int y)
		{
			this.X = x;
			this.Y = y;
		}
	}
}
