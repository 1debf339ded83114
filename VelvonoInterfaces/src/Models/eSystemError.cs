/*
 * System error codes: ErrNONE is zero, LoadProgressMessage is -1, and errors take large negative
 * values, with ErrTablesMetadataFileNotFound at -22.
 */
namespace Velvono.Interfaces.Models
{
    public enum eSystemError
    {
        ErrExecutingRequest = -999977,
        ErrControllerLoadFailed = -999980, 
        ErrControllerNotFound = -999981,
        ErrFaildToCreateCommunicationLayer = -999982,
        ErrEstablisConnection = -999983,
        /// <summary>
        /// ErrProtocolStart at -999984 and ErrProtocolEnd at -999989 bound the protocol codes
        /// between them.
        /// </summary>
        ErrProtocolStart = -999984,
        ErrProtocolTimeout = -999985,
        ErrProtocolRange = -999986,
        ErrProtocolVersion = -999987,
        ErrProtocolGeneral = -999988,
        ErrProtocolEnd = -999989,
        ErrComStart = -999990,
        ErrCommGeneral = -999991,
        /// <summary>
        /// At -999979, this lies outside the ErrComStart to ErrComEnd span of -999990 to -999995.
        /// </summary>
        ErrCommPortNotDefined = -999979,
        ErrCommPortNotFound = -999992,
        ErrCommPortClose = -999993,
        ErrCommBaudrate = -999994,
        ErrComEnd = -999995,
        ErrTablesMetadataFileNotFound = -22,
        ErrDataStart = -999996,
        ErrDataBlockFailed = -999997,
        ErrDataGeneral = -999998,
        ErrProgram = -999999,
        ErrDataEnd = -1000000,

        ErrNONE = 0,
        LoadProgressMessage = -1,

  
    }
}
