''' <summary>
''' Structure describs the error\problems accured in the data trasfer process.
''' </summary>
Public Structure CommunicarionErrorInfo

    ''' <summary>
    ''' Carry the error code
    ''' </summary>
    Public ErrorCode As CommunicationErrorCodes

    ''' <summary>
    ''' Carry the device type that got error while communicating the device is connected to the transporter (in this case Modem)
    ''' </summary>
    Public ConnectionType As TransportersType

    ''' <summary>
    '''  Carry hte phone number that the modem got unsucsses while dialing
    ''' </summary>
    Public PhoneNumber As String
    ''' <summary>
    ''' These string fields, like the others in this structure, stay Nothing until they are
    ''' assigned.
    ''' </summary>
    Public InternetDeviceSN As String
    Public Account As String
    Public PWD As String

    ''' <summary>
    ''' complete error description of the problem
    ''' </summary>
    Public ErrorDescription As String

    ''' <summary>
    ''' Carry the name of the module that projected the error
    ''' </summary>
    Public ModuleName As String

    ''' <summary>
    ''' Carry the function within the module that projected the error
    ''' </summary>
    Public FunctionName As String
    Public URL As String

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New(ModuleName As String)
        ' CE_None is 0, the same as the zeroed default every structure gets. This constructor
        ' therefore differs from a plain declaration only in setting ModuleName.
        ErrorCode = CommunicationErrorCodes.CE_None
        Me.ModuleName = ModuleName
    End Sub
End Structure
