Option Explicit On
Imports DalnoMex
Imports GalneNix

Partial Public Class CommunicationManager
#Region "Struct"
    ''' <summary>
    ''' The ConsumersEventsHandlers structure holds information that describes the method
    ''' which is used to handle the consumer's events.
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure ConsumersEventsHandlers
        ''' <summary>
        ''' The communication event this handler is meant for.
        ''' </summary>
        Dim EventRequested As CommunicationEvents
        Dim EventsHandler As Action(Of Object)
    End Structure

    ''' <summary>
    ''' Pairs a communication event with the action that handles it
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure CommunicationAction
        ''' <summary>
        ''' A value type: the list stores a copy, so changing a local instance after adding it does
        ''' not alter the stored entry.
        ''' </summary>
        Dim EventAction As Action(Of Object)
        ''' <summary>
        ''' The event under which this action is registered with the transporter.
        ''' </summary>
        Dim CommincationEvent As CommunicationEvents
    End Structure
#End Region

#Region "Private Members"


#Region "Message Assembly"

#End Region

#End Region

#Region "Delagtes"
    ''' <summary>
    ''' Thrown when the request for redirect to transport retry dialog is called
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RequestToDisconnect()
#End Region
End Class
