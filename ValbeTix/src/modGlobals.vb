Imports Communication
Imports DalnoMex

''' <summary>
''' These members are shared by the whole namespace. config_set must be created before
''' DefaultSettings writes into it.
''' </summary>
Friend Module modGlobals

    Public Const SUCCEED As Boolean = True
    Public Const FAILED As Boolean = False
    Public Const YES As Boolean = True
    Public Const NO As Boolean = False
    ''' <summary>Passed where a log line takes a controller number: error lines are logged under 0.</summary>
    Public Const LOG_LEVEL_ERROR As Byte = 0

    Public WithEvents EventManagerObj As clsEventsManager

#Region "Config_Setings"

#Region "Confog Ini Files"
    ''' <summary>
    ''' Holds an instance of the Config settings class.
    ''' </summary>
    ''' <remarks></remarks>
    Public config_set As Config
#End Region

#Region "Conmunication Settings"
    ''' <summary>
    ''' Declared WithEvents, so handlers bound with Handles follow whatever object is assigned here.
    ''' </summary>
    Public WithEvents Transporter As BaseTransport

#End Region

#End Region
End Module
