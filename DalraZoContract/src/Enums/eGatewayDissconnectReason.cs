namespace DalraZo.Contract.Enums
{
    /// <summary>Why the central site turns a gateway's hub connection away (the hub's RejectGatewayConnection; the site's JS globals list it). No caller names a reason.</summary>
    public enum eGatewayDissconnectReason
    {
    }
}
