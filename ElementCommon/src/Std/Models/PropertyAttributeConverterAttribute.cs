using System;

namespace Element.Common.Std.Models
{
    /// <summary>
    /// Tells a caller how to fill a parameter from another one: the parameter's value is the property (SourceSelectorProperty)
    /// of the item in SourceParameter that the SourceSelectorParameter picks, e.g. a menu's CommandName by the menu id.
    /// </summary>
    [AttributeUsage(AttributeTargets.Parameter)]
    public class PropertyAttributeConverterAttribute : Attribute
    {
        public string TargetParameter { get; set; }
        public string TargetPropertyAttribute { get; set; }
        public string SourceSelectorParameter { get; set; }
        public string SourceSelectorProperty { get; set; }
        public string SourceParameter { get; set; }
    }
}
