namespace DalraZo.Core
{
    /// <summary>An engine's runtime state in clsRNBLAPI_Gateway: ready once the engine reports its houses scanned.</summary>
    public class clsRNBLRuntimeInfo
    {
        public bool IsReady { get; set; }
    }
}
