/*
 * Minimal request shape that carries only a method name.
 */
namespace DalraZo.Contract
{
    public class clsGenericSignalRRequest
    {
        public string MethodName { get; set; }

    }
}
