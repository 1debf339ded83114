/*
 * FAILED is 0, so a default value reads as failure.
 */
namespace DalnoMex
{
    public enum Status_Result
    {
        FAILED,
        SECCESS
    }
}
