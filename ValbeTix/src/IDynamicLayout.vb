Imports System.Windows.Forms

Public Interface IDynamicLayout

    ''' <summary>
    ''' the Data Controller
    ''' </summary>
    Property API As clsRNBLEngine

    ''' <summary>
    ''' The event carries only the layout, with no house number. LoadControllerLayout receives both.
    ''' </summary>
    Event ControllerLayoutReady(ControllerLayout As clsControllerLayout)

    ''' <summary>
    ''' Load the Data Table
    ''' </summary>
    Sub LoadLayout()

    Sub LoadControllerLayout(HouseNumber As Integer, ControllerLayout As clsControllerLayout)

    Sub LoadBroodersSummaries(ControllerLayout As clsControllerLayout)

End Interface
