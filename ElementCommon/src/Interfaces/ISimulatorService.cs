/*
 * Simulator setting: the number of houses, readable and writable.
 */
namespace Element.Common.Interfaces
{
    public interface ISimulatorService
    {
        int NumberOfHouses { get; set; }
    }
}
