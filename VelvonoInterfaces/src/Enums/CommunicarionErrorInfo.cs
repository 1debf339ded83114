/*
 * Value type that bundles one communication failure: its error code and transport, connection
 * details, a description, and module and function names.
 */
using System;

namespace Velvono.Interfaces.Enums
{
    public struct CommunicarionErrorInfo
    {
        public CommunicationErrorCodes ErrorCode;
        public TransportersType ConnectionType;
        public String PhoneNumber;
        public String InternetDeviceSN;
        public String Account;
        public String PWD;
        public String ErrorDescription;
        public String ModuleName;
        public String FunctionName;
        public String URL;
    }
}
