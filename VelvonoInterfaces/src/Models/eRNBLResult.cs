/*
 * Request results at spaced values; API_NULL_RESULT at zero is the default value.
 */
namespace Velvono.Interfaces.Models
{
    public enum eRNBLResult
    {
         API_NULL_RESULT = 0,
          API_ACCESS_DENIED = 5,
          API_ERROR = 10,
          API_SUCCESS = 20,
    }
}
