// Namespaces that files of this part import but whose types they don't use (nothing in the repository holds them):
// declared here so that the imports resolve.
namespace DalraZo.Core.Admin.Users { }
namespace DalraZo.Core.DataBase { }
namespace DalraZo.Core.BaseClasses.BaseClasses.CollectData { }
namespace DalraZo.Contract.Collector { }
namespace DalraZo.Contract.Collect { }
namespace DalraZo.Contract.DS { }
namespace DalraZo.Contract.PanelApp.eTopics { }
namespace DalraZo.Helpers.Extentions { }
namespace DalraZo.GatewayBL.DataBase { }
namespace DalraZo.GatewayBL.PanelApp { }
namespace DalraZo.WebSite.GatewayHub { }
namespace LorviNor.Contract.DirectGateway { }
namespace Velvono.Common { }
namespace Velvono.Interfaces.Models.Services { }
