// Namespaces that the models import; their types stand in Element.Common.Models.
namespace Element.Common.Models.Enums
{
}

namespace Element.Common.Std.Interfaces.Data.Models
{
}
