// Namespaces that files of this part import but whose types they don't use (the UI components and unit converter
// libraries are not in this repository; DalraZoContract holds no LorviNor messages and no ProjContract, DalraZoCore no Services, DalraZoHelpers no Security):
// declared here so that the imports resolve.
namespace DalraZo.Contract.LorviNorMessages { }
namespace DalraZo.Contract.ProjContract.Farm { }
namespace DalraZo.Core.Services { }
namespace DalraZo.Helpers.Security { }
namespace DalraZo.Components.UIComponents.Masters.BaseClasses.Factories { }
namespace UnitConverter.Contract { }
