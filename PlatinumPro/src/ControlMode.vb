' Defines the control-mode table used by the broiler and pig variants. CreateTable picks which of
' the two subclasses to build from the controller type. PrepareMDT rewrites the house-mode
' metadata row to match the growing-zone count. CopyDataForReceive and CopyDataForTransmit step
' the same ordered list of one-byte fields through conv_buf, adding newer fields as MemoryVersion
' rises. The fields are spread over four structure instances: base fields in m_structControlMode
' and only the added ones in the versioned structures, so both copy methods must keep the same
' order and the same version thresholds.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports DalnoMex
Imports SolnoLio
Imports System
Imports DevicesGroupsManager
Imports DevicesGroupsManager.VelvonoUnitsConverterClass
Imports System.Data
Imports PlatinumPro.modConsts

Public Class ControlMode
    Inherits cPlatinumTableFactoryWrapper
    Public Sub New()
        m_intTableCommandID = 43
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    ''' <summary>
    ''' Initializes the table from the preferences and RelatedObjects, then chooses the concrete
    ''' class by PlatinumType: the five ControllerType values listed in the first case get a
    ''' ControlModePigs object, and every other type gets a ControlModeBroiler. The created object
    ''' is both stored in m_objActiveObject and returned.
    ''' </summary>
    Public Overrides Function CreateTable(TablePreferncesSet As Object) As SolnoLio.cTable
        InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case PlatinumType
            Case CType(46, ControllerType), CType(1106, ControllerType), CType(1114, ControllerType), CType(1117, ControllerType), CType(1120, ControllerType)
                m_objActiveObject = CreateObjectReference("ControlModePigs", False, True)
            Case Else
                m_objActiveObject = CreateObjectReference("ControlModeBroiler", False, True)
        End Select
        Return m_objActiveObject
    End Function
    ''' <summary>
    ''' Base record of seven one-byte settings; every memory version reads and writes these fields
    ''' through m_structControlMode.
    ''' </summary>
    Protected Structure ControlMode_Struct
        Dim House_Mode As Byte
        Dim Temp_Curve As Byte
        Dim Min_Vent As Byte
        Dim Ntrl_Vent As Byte
        Dim Tunnel As Byte
        Dim Min_Max As Byte
        Dim Empty_House As Byte
    End Structure
    ''' <summary>
    ''' Layout from memory version 11: VarHeatMode sits between Min_Max and Empty_House, and
    ''' Heat_Cycle follows Empty_House, the same positions the copy methods give them.
    ''' </summary>
    Public Structure ControlMode_Struct_Ver2
        Dim House_Mode As Byte
        Dim Temp_Curve As Byte
        Dim Min_Vent As Byte
        Dim Ntrl_Vent As Byte
        Dim Tunnel As Byte
        Dim Min_Max As Byte
        Dim VarHeatMode As Byte
        Dim Empty_House As Byte
        Dim Heat_Cycle As Byte
    End Structure

    ''' <summary>
    ''' Adds enable_THI after Heat_Cycle; the copy methods handle it from memory version 27.
    ''' </summary>
    Public Structure ControlMode_Struct_Ver4
        Dim House_Mode As Byte
        Dim Temp_Curve As Byte
        Dim Min_Vent As Byte
        Dim Ntrl_Vent As Byte
        Dim Tunnel As Byte
        Dim Min_Max As Byte
        Dim VarHeatMode As Byte
        Dim Empty_House As Byte
        Dim Heat_Cycle As Byte
        Dim enable_THI As Byte
    End Structure
    ''' <summary>
    ''' Adds CoolRamping at the end; the copy methods handle it from memory version 29.
    ''' </summary>
    Public Structure ControlMode_Struct_Ver5
        Dim House_Mode As Byte
        Dim Temp_Curve As Byte
        Dim Min_Vent As Byte
        Dim Ntrl_Vent As Byte
        Dim Tunnel As Byte
        Dim Min_Max As Byte
        Dim VarHeatMode As Byte
        Dim Empty_House As Byte
        Dim Heat_Cycle As Byte
        Dim enable_THI As Byte
        Dim CoolRamping As Byte
    End Structure
    ''' <summary>
    ''' Four separate instances. Base fields are only ever used through m_structControlMode, and
    ''' from the versioned structures only the fields each layout adds are used. A same-named field
    ''' in a versioned structure, such as m_structControlModeVer2.Empty_House, is therefore not the
    ''' value copied or shown.
    ''' </summary>
    Protected m_structControlMode As ControlMode_Struct
    Protected m_structControlModeVer2 As ControlMode_Struct_Ver2
    Protected m_structControlModeVer4 As ControlMode_Struct_Ver4
    Protected m_structControlModeVer5 As ControlMode_Struct_Ver5

    ''' <summary>
    ''' Rebuilds the choices of the ControlMode_House_Mode metadata row: Full House plus one brood
    ''' option per extra growing zone. listOfValues collects key:value pairs ended by semicolons,
    ''' and dataToshow collects the same keys joined by colons after a &lt;ListOfValues&gt; marker.
    ''' For m_intGrowingZone = 3 this gives ListOfValues
    ''' "LangKey_FullHouse:0;LangKey_FirstBrood:1;LangKey_SecondBrood:2" and a LangKey ending in
    ''' "&lt;ListOfValues&gt;LangKey_FullHouse:LangKey_FirstBrood:LangKey_SecondBrood".
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Dim ControlModeDataRow As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "ControlMode_House_Mode")).FirstOrDefault
            Dim listOfValues As New StringBuilder
            Dim dataToshow As New StringBuilder
            dataToshow.AppendFormat("<ListOfValues>")
            listOfValues.AppendFormat("{0}:{1};", "LangKey_FullHouse", 0)
            dataToshow.AppendFormat("{0}", "LangKey_FullHouse")

            ' The three zone checks are separate Ifs but exclude each other by value, so at most
            ' one block adds options; any zone count other than 2, 3 or 4 leaves only Full House.
            If m_intGrowingZone = 2 Then
                listOfValues.AppendFormat("{0}:{1};", "LangKey_FirstBrood", 1)
                dataToshow.AppendFormat(":{0}", "LangKey_FirstBrood")
            End If
            If m_intGrowingZone = 3 Then
                listOfValues.AppendFormat("{0}:{1};", "LangKey_FirstBrood", 1)
                listOfValues.AppendFormat("{0}:{1};", "LangKey_SecondBrood", 2)
                dataToshow.AppendFormat(":{0}:{1}", "LangKey_FirstBrood", "LangKey_SecondBrood")

            End If
            If m_intGrowingZone = 4 Then
                listOfValues.AppendFormat("{0}:{1};", "LangKey_FirstBrood", 1)
                listOfValues.AppendFormat("{0}:{1};", "LangKey_SecondBrood", 2)
                listOfValues.AppendFormat("{0}:{1};", "LangKey_ThirdBrood", 3)
                dataToshow.AppendFormat(":{0}:{1}:{2}", "LangKey_FirstBrood", "LangKey_SecondBrood", "LangKey_ThirdBrood")
            End If
            ' Keeps the LangKey text up to the first existing <ListOfValues> marker and replaces
            ' everything after it, so repeated calls do not stack lists. A missing row, or a
            ' LangKey without the marker, throws here and ends in the Catch.
            Dim temp As String = ControlModeDataRow("LangKey").ToString()
            temp = temp.Substring(0, ControlModeDataRow("LangKey").IndexOf("<ListOfValues>"))
            ' Drops the trailing semicolon; the Full House entry is always present, so the builder
            ' is never empty at this point.
            listOfValues = listOfValues.Remove(listOfValues.Length - 1, 1)
            ControlModeDataRow("ListOfValues") = listOfValues.ToString()
            ControlModeDataRow("LangKey") = temp + dataToshow.ToString()
            Return True
        Catch ex As Exception

            ' Errors are written to the error file and reported as False rather than thrown to the
            ' caller.
            DalnoMex.Utilities.WriteErrorToFile("ControlMode", "PrepareMDT", 0, 0, ex.ToString())

            Return False
        End Try
    End Function



    ''' <summary>
    ''' Passes each field to ElementConverterA together with conv_buf and m_enumDataDirection in a
    ''' fixed order, adding fields by MemoryVersion: 7 below 11, 9 from 11 to 26, 10 for 27 and 28,
    ''' and 11 from 29. This sequence matches CopyDataForTransmit field for field, so a change to
    ''' one belongs in the other.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim uni As Integer = 1
        ElementConverterA(conv_buf, m_structControlMode.House_Mode, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Temp_Curve, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Min_Vent, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Ntrl_Vent, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Tunnel, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Min_Max, m_enumDataDirection, uni)
        ' VarHeatMode comes before Empty_House from version 11, so its check sits between Min_Max
        ' and Empty_House instead of with Heat_Cycle.
        If MemoryVersion >= 11 Then
            ElementConverterA(conv_buf, m_structControlModeVer2.VarHeatMode, m_enumDataDirection, uni)
        End If
        ElementConverterA(conv_buf, m_structControlMode.Empty_House, m_enumDataDirection, uni)

        If MemoryVersion >= 11 Then
            ElementConverterA(conv_buf, m_structControlModeVer2.Heat_Cycle, m_enumDataDirection, uni)
        End If
        If MemoryVersion >= 27 Then
            ElementConverterA(conv_buf, m_structControlModeVer4.enable_THI, m_enumDataDirection, uni)
        End If
        If MemoryVersion >= 29 Then
            ElementConverterA(conv_buf, m_structControlModeVer5.CoolRamping, m_enumDataDirection, uni)
        End If
    End Sub
    ''' <summary>
    ''' Same field sequence and thresholds as CopyDataForReceive. For example, MemoryVersion 27
    ''' handles ten fields, including enable_THI but not CoolRamping.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim uni As Integer = 1
        ElementConverterA(conv_buf, m_structControlMode.House_Mode, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Temp_Curve, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Min_Vent, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Ntrl_Vent, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Tunnel, m_enumDataDirection, uni)
        ElementConverterA(conv_buf, m_structControlMode.Min_Max, m_enumDataDirection, uni)
        If MemoryVersion >= 11 Then
            ElementConverterA(conv_buf, m_structControlModeVer2.VarHeatMode, m_enumDataDirection, uni)
        End If
        ElementConverterA(conv_buf, m_structControlMode.Empty_House, m_enumDataDirection, uni)
        If MemoryVersion >= 11 Then
            ElementConverterA(conv_buf, m_structControlModeVer2.Heat_Cycle, m_enumDataDirection, uni)
        End If


        If MemoryVersion >= 27 Then
            ElementConverterA(conv_buf, m_structControlModeVer4.enable_THI, m_enumDataDirection, uni)
        End If
        If MemoryVersion >= 29 Then
            ElementConverterA(conv_buf, m_structControlModeVer5.CoolRamping, m_enumDataDirection, uni)
        End If

    End Sub
End Class
