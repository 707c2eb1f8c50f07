namespace A
{
	/// <summary>
	/// Material of finite volume cells.
	/// </summary>
	internal class FvmMaterial : DraraLio.FVM.IFvmMaterial
	{
	}
}
