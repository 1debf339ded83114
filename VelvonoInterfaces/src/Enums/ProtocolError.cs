using System;

namespace Velvono.Interfaces.Enums
{
    public enum ProtocolError
    {
        NackNoError     = 0,    //No Error occured in communications.
        //this error has beed discussed.
        //Every process sends ENQ with io=ReadBytes, is=NoError, and proper cs in confirm
        //PC applications should receive this message and not to treat it as REAL error.
        //this values defined for continuity, although in PC applications we will deal
        //only with enums..
        NackShiftOut    = 0xE,  //Communications Problems Buffer overrun Occurs if Receiving STX
        //after another message has already been sent.
        //In this cases ignore the message and wait to receive full one.
        NackUnknown     = 0x70, //Communications problems
        NackAdd         = 0x74, //memory address is out of range or does not exist
        NackRange       = 0x75, //memory data is wrong or out of range
        NackBOF         = 0x76, //Block is to big or there are too many blocks to fit in buffer
        NackTimeout     = 0x77, //Communications problems
        NackID          = 0x78, //Application ID is not found or not supported
        NackHardware    = 0x79, //Hardware failure
        NackReadOnly    = 0x7A, //the address that are trying to write to is read only access
        NackPassword    = 0x7B, //password is incorrect
        NackVersion     = 0x7C, //loaded version number is incorrect or not supported
        NackBlock       = 0x7D, //block is duplicated with a block that already exist
        NackHeader      = 0x7E, //header verification failed
        NackBusy        = 0x7F, //enables stoping the monitor process while controller is Busy

        NackIllegalReq  = 0x73,
        NackChecksum    = 0x80, //checksum verification failed
        SkipNormalRead  = 0xFF
    }
}
