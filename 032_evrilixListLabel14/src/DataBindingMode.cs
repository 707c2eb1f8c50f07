namespace evrilix.ListLabel14
{
    /// <summary>
    /// When the data of a bound source is read: at once, or when the report asks for it.
    /// </summary>
    public enum DataBindingMode
    {
        Immediate,
        DelayLoad
    }
}
