namespace DraraLio.FVM
{
    /// <summary>
    /// Material of finite volume cells.
    /// </summary>
    public interface IFvmMaterial
    {
    }
}
