using System.Collections.ObjectModel;

namespace MyApp.Help
{
    /// <summary>One entry of a form's help: an ASAP2 label (or form title) and its unit.</summary>
    public class HelpItem
    {
        public string Id { get; set; }
        public string Unit { get; set; }
        public HelpItem(string id, string unit)
        {
            Id = id;
            Unit = unit;
        }
    }

    public class HelpItemCollection : Collection<HelpItem>
    {
    }
}
