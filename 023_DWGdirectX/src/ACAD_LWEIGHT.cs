namespace DWGdirectX
{
    /// <summary>
    /// Line weight of an entity (the type library's alias of AcLineWeight, same values).
    /// </summary>
    public enum ACAD_LWEIGHT
    {
        acLnWtByLayer = -1,
        acLnWtByBlock = -2,
        acLnWtByLwDefault = -3,
        acLnWt000 = 0,
        acLnWt013 = 13,
        acLnWt018 = 18,
        acLnWt025 = 25,
        acLnWt035 = 35,
        acLnWt050 = 50,
        acLnWt070 = 70,
        acLnWt100 = 100,
        acLnWt140 = 140,
        acLnWt200 = 200,
    }
}
