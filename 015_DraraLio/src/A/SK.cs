namespace A
{
	/// <summary>
	/// Material of finite volume cells.
	/// </summary>
	internal class SK : DraraLio.FVM.IFvmMaterial
	{
	}
}
