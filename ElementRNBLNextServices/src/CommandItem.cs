namespace Element.RNBLNext.Services
{
    /// <summary>A table command that a controller's metadata holds: its name and command id.</summary>
    public class CommandItem
    {
        public CommandItem(string name, int id)
        {
            Name = name;
            Id = id;
        }

        public string Name { get; }

        public int Id { get; }
    }
}
