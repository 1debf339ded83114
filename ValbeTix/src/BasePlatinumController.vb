' Gives Platinum controllers a shared base over EmptyController, with pass-through constructors
' and overridable hooks that do nothing here, so derived controllers fill them in. It adds state
' for whether the vent and curtain table may open and an accompanying message, and it supplies the
' temporary reminder table as a TempReminder whose TableCmd is 65.
Option Strict On
Imports DalnoMex
Imports SolnoLio

Public Class BasePlatinumController
    Inherits EmptyController

    Protected m_strSelectedMenu As String     ' הצלת שם טבלה לצורך חזרה
    ''' <summary>
    ''' Starts as False, so the vent and curtain table is treated as closed until a derived
    ''' controller sets it.
    ''' </summary>
    Protected m_boolVentAndCurtainTableCanOpen As Boolean = False
    Protected m_strVentAndCurtainsMsg As String

#Region "Constructors"
    ' בנאי ללא פרמטרים 
    Public Sub New()
        MyBase.New()

    End Sub

    ' בנאי עם פרמטרים
    Public Sub New(_objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)                 ' אתחול הבנאי עם כלל נתוני התקשורת של הברידג
    End Sub


#End Region
#Region "Abstract Functions Sections"
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++   Abstract Functions   +++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Overrides Sub InitControlerSpecailMembers()

    End Sub
    Protected Overridable Function CheckRelayGroupExisiting(Relay_Group As RelayGruop) As RelayGroupExistingStatus

    End Function

    Protected Overridable Sub VentAndCurtainsLevelBL()

    End Sub
#End Region

    Protected Overridable Sub Collect_CreateTablesObjects(ByRef ListCollectTables As List(Of Object), clearRelayted As Boolean)

    End Sub

    ''' <summary>
    ''' Each call builds a new TempReminder, so separate calls never receive the same instance.
    ''' </summary>
    Public Overrides Function GetTempReminderTable() As cPlatinumTable
        Return New TempReminder() With {.TableCmd = 65}
    End Function
End Class
