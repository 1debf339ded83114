''' <summary>
''' Values 0 to 3. READING_DATA and TRANSMITING_DATA are 0 and 1 here, but 21 and 34 in
''' ReadWriteTablesStates.
''' </summary>
Public Enum ReadingTableProcessStage As Integer
    ''' <summary>
    ''' Reading data from controller.
    ''' </summary>
    ''' <remarks></remarks>
    READING_DATA
    ''' <summary>
    ''' Sending data to all houses. same data.
    ''' </summary>
    ''' <remarks></remarks>
    TRANSMITING_DATA
    ''' <summary>
    ''' Reding set point data from controller.
    ''' </summary>
    ''' <remarks></remarks>
    READING_SET_POINT_DATA
    ''' <summary>
    ''' Send set point data to all houses same set point data .
    ''' </summary>
    ''' <remarks></remarks>
    TRANSMITING_SET_POINT_DATA
End Enum
