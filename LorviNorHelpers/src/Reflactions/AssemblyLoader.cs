using System;
using System.IO;
using System.Reflection;

namespace LorviNor.Helpers.Reflactions
{
    /// <summary>
    /// Loads an assembly from its file (a full path, or a file name beside the program) and the types in it.
    /// </summary>
    public class AssemblyLoader
    {
        public Assembly LoadAssembly(string prmAssemblyName)
        {
            string lPath = File.Exists(prmAssemblyName) ? prmAssemblyName : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, prmAssemblyName);
            return Assembly.LoadFrom(lPath);
        }

        public Type GetTypeFromAssembly(string prmAssemblyName, string prmTypeName)
        {
            return LoadAssembly(prmAssemblyName).GetType(prmTypeName, true);
        }
    }
}
