/*
 * Indexes six version fields: 0 to 2 for the controller and 3 to 5 for communication.
 */
namespace DalnoMex
{
    public enum VersionPart
    {
        ControllerMajor =0,
        ControllerMinor =1,
        ControllerRevision =2,
        CommunicationMajor =3,
        CommunicationMinor =4,
        CommunicationRevision =5,
    }
}
