/// <summary>
/// An empty internal class with only a public parameterless constructor; it holds no state.
/// </summary>
internal class resfinder
{
	public resfinder()
	{
	}
}
