namespace DWGdirectX
{
    /// <summary>
    /// How a true colour is given.
    /// </summary>
    public enum AcColorMethod
    {
        acColorMethodByRGB = 194,
    }
}
