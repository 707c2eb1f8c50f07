namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// The kind of reference a window module stands for in the DIN 4108 supplement 2 (BB2).
    /// </summary>
    public enum eModuleReferencTyp
    {
        none,
        window,
        roof_window,
        skylight_dome,
        facade
    }
}
