/*
 * Defines error codes whose Description attributes hold their message text, plus codes naming
 * gateway database components.
 */
using System.ComponentModel;

namespace DalraZo.Core.Enums
{
    public enum eErrorMessage
    {
        [Description("")]
        None = 0,
        [Description("HandleClientRequest is failed.")]
        HandleClientRequestFailed = 100,

        /// <summary>
        /// The numbering jumps from 100 to 201, so the error values are not consecutive.
        /// </summary>
        [Description("The Controller Is Not Ready")]
        ControllerIsNotReady = 201,


        [Description("Unable to Initialize the Controller")]
        UnableToInitializeController = 202,


        [Description("Data Parameter is Empty")]
        DataParameterIsEmpty = 203,

        [Description("The system is busy, please try again in a moment.")]
        SYSTEM_BUSSY_TRY_AFTER_MOMENT_MSG = 204
    }
    public enum eGatewayDBComponents
    {
        None = 0,
        GatewayDBComponent_UserSettings = 1,
        GatewayDBComponent_SystemSettings = 2,
        GatewayDBComponent_RuntimeData = 3,
        GatewayDBComponent_ExternalDevices = 4,
        /// <summary>
        /// AllComponents is 99 rather than the next value 5, which sets it apart from the single
        /// components numbered 1 to 4.
        /// </summary>
        AllComponents = 99
    }
}
