/// <summary>
/// Holds a description given at construction and a count that starts at one.
/// </summary>
public class PowerItem
{
    public int Count { get; set; } = 1;

    public PowerItem(string name)
    {
        this.Description = name;
    }

    public string Description { get; set; }
}
