' Decides whether two controllers have matching device wiring for the groups tied to one table id.
' For each table, one private function picks a fixed list of named device groups. It walks them in
' order, asking each controller's groups manager first for a connected-device count and then for
' the ordered list of device IDs, and stops with False at the first group that differs. Table ids
' with no Case answer True. The function only reads the two controllers and keeps no state between
' calls. Any exception is logged and turned into a False result.
#Region "Option Statements"

Option Explicit On
Imports DalnoMex
Imports DalnoMex.Utilities

#End Region

Partial Friend Class clsSite : Implements IDisposable

#Region "ValidSendToAll"

    ''' <summary>
    ''' Returns True when SecondaryHouse matches MainHouse on every group the table id selects, and
    ''' False at the first difference or on an exception. Every comparison here is symmetric
    ''' (&lt;&gt;, =, SequenceEqual), so swapping the two arguments changes nothing, except that the
    ''' controller-type tests in the iVTunnel and iHeatProgram branches read MainHouse only. A new
    ''' table id with no Case falls through to True, so a new table needs its own Case to be checked
    ''' at all.
    ''' </summary>
    Private Function CompareRelays(MainHouse As cController, SecondaryHouse As cController, TableId As Integer) As Boolean
        '00092
        '00093
        '00024
        '00018
        '00085
        '00066
        '00087
        '00071
        '00034
        '00086
        '00072
        '00074
        '00088
        '00098
        '00032
        '00016
        '00017
        '00115
        '00134
        Dim bResults As Boolean
        ' Both lists are replaced by each GroupDevicesIDs call, so at any moment they hold only
        ' the latest group's IDs. Nothing carries from one group to the next except bResults and
        ' the early returns.
        Dim lstMain As New List(Of Integer)
        Dim lstSecondary As New List(Of Integer)
        lstMain.Clear()
        lstSecondary.Clear()
        ' Exceptions from the groups manager, from the controller properties, or from
        ' SequenceEqual when either list is null (it throws ArgumentNullException) all land in the
        ' Catch at the end.
        Try
            ' Each Case returns as soon as it can decide. Three Cases can finish without a Return
            ' and drop out of the Select to the final Return True: iSilo when its maxima agree,
            ' and iHeatProgram and iVelvonoHeat after all their groups match.
            Select Case TableId
                ' Light and dimming programs share one check: only the "Light" relay group has to
                ' match.
                Case enumTables.iLightPrograms, enumTables.iDimmingProgram
                    ' The count gate runs before any list is fetched. Two controllers with, say, 3
                    ' and 2 connected light relays are rejected here without building either ID
                    ' list.
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Light", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Light", TypeOfIO.Relay) Then Return False
                    ' The same third argument, True, is passed for both controllers, so whatever
                    ' selection it makes applies equally to the two lists being compared.
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Light", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Light", TypeOfIO.Relay, True)
                    ' SequenceEqual is sensitive to both order and length. Main IDs 4,7,9 against
                    ' secondary 4,7,9 gives True. Against 4,9,7 it gives False, even though the
                    ' count gate above has already passed with 3 = 3.
                    Return lstMain.SequenceEqual(lstSecondary)

                ' The silo table compares only the maximum number of analog devices allowed in the
                ' "Silo" group. No ID lists are fetched, and equal maxima leave the Select and
                ' reach Return True.
                Case enumTables.iSilo
                    If MainHouse.m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Analog) <> SecondaryHouse.m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Analog) Then Return False

                ' Feed/water programs need three relay groups to match, in this order: Water, then
                ' Feed, then Auger. A mismatch in an earlier group ends the check before the later
                ' groups are queried.
                Case enumTables.iFeedWaterProgram
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Water", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Water", TypeOfIO.Relay, True)
                    ' bResults holds the Water result; only True goes on to the Feed group, and
                    ' False reaches the outer Else below.
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    If bResults = True Then
                        ' Feed is gated the same way: its count first, then its ordered ID list.
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Feed", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Feed", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = True Then
                            ' Auger is the last group for this table, so its SequenceEqual result
                            ' is returned directly as the answer.
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Auger", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Auger", TypeOfIO.Relay, True)
                            Return lstMain.SequenceEqual(lstSecondary)
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                ' The fans table checks the TunnelFan relay group and then the ExhaustFan relay
                ' group; both must agree in count and in ID order.
                Case enumTables.iFans
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    If bResults = True Then
                        ' Reached only when the TunnelFan lists were equal. The ExhaustFan
                        ' comparison becomes the table's result.
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Relay, True)
                        Return lstMain.SequenceEqual(lstSecondary)
                    Else
                        Return False
                    End If

                ' The ventilation-tunnel table adds a zone-inlet test only when MainHouse is one
                ' of the two CLMT_AC2000S_8 types; the secondary controller's type is never
                ' examined. Every other controller type skips the block and goes straight to the
                ' shared inlet checks at the label.
                Case enumTables.iVTunnel
                    ' Or evaluates both comparisons, and a match on either type enters the
                    ' zone-inlet block.
                    If MainHouse.ControllerInfo.ControllerType = ControllerType.CLMT_AC2000S_8 Or MainHouse.ControllerInfo.ControllerType = ControllerType.CLMT_AC2000S_8_EX Then
                        ' If the two zone inlet operation modes differ, the table is rejected at
                        ' the Else below before any group is queried.
                        If MainHouse.ZoneInletOpMode = SecondaryHouse.ZoneInletOpMode Then
                            ' In Regular mode the ZoneInletOpen relay group is compared on count
                            ' and IDs like any other group. A match falls past the End If blocks
                            ' to the shared checks at the label.
                            If MainHouse.ZoneInletOpMode = ZoneInletOperationMode.Regular Then
                                If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ZoneInletOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ZoneInletOpen", TypeOfIO.Relay) Then Return False
                                lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ZoneInletOpen", TypeOfIO.Relay, True)
                                lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ZoneInletOpen", TypeOfIO.Relay, True)
                                bResults = lstMain.SequenceEqual(lstSecondary)
                                ' Only a mismatch leaves here. A match continues to
                                ' VTunnelInControllerNone and the inlet groups.
                                If bResults = False Then Return False
                            Else

                                ' In any other mode the IDs are not compared. The condition Not
                                ' (main has none Or secondary has none) is True only when both
                                ' controllers have at least one ZoneInletOpen relay connected.
                                ' Example: if main has one and secondary has none, the inner Or is
                                ' True, Not makes it False, and the Else returns False.
                                If Not (MainHouse.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ZoneInletOpen", TypeOfIO.Relay) = False Or SecondaryHouse.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ZoneInletOpen", TypeOfIO.Relay) = False) Then
                                    ' The jump lands on the label the code would reach anyway
                                    ' after the End If blocks, so both the Regular and non-Regular
                                    ' paths continue with the inlet groups.
                                    GoTo VTunnelInControllerNone
                                Else
                                    Return False
                                End If
                            End If
                        Else
                            ' Reached when both controllers are in the zone-inlet block but their
                            ' ZoneInletOpMode values differ.
                            Return False
                        End If
                    End If
' Common path for every controller type. The InletOpen, AtticOpen, CurtainOpen and TunnelOpen
' relay groups must each match, in that order.
VTunnelInControllerNone:
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("InletOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("InletOpen", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("InletOpen", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("InletOpen", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    ' Each later group is queried only if the earlier one matched. A mismatch on
                    ' InletOpen, AtticOpen or CurtainOpen ends at its paired Else with False.
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("AtticOpen", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("AtticOpen", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = True Then
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                            bResults = lstMain.SequenceEqual(lstSecondary)
                            If bResults = True Then
                                If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) Then Return False
                                lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                                lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                                ' TunnelOpen is the last group here, and its comparison is
                                ' returned as the table's answer.
                                Return lstMain.SequenceEqual(lstSecondary)
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                ' The stir fan and variable stir fan tables share this check: the StirFan relay
                ' group first, then the VariableStirFan relay group.
                Case enumTables.iStirFan, enumTables.iVStirFan
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("StirFan", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("StirFan", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    If bResults = True Then
                        ' Reached only when the StirFan lists were equal. VariableStirFan then
                        ' decides the result.
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableStirFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableStirFan", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("VariableStirFan", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("VariableStirFan", TypeOfIO.Relay, True)
                        Return lstMain.SequenceEqual(lstSecondary)
                    Else
                        Return False
                    End If

                ' The two extended fans tables count connected devices per card kind rather than
                ' per I/O type. Both TunnelFan and ExhaustFan are limited to rCARD_STIR_FAN cards.
                Case enumTables.iFans_Ex, enumTables.iFans_ExCirculation
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.rCARD_STIR_FAN) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.rCARD_STIR_FAN) Then Return False
                    ' The ID lists are fetched through the GroupDevicesIDs overload that takes the
                    ' same card kind, so the list comparison uses the same card argument as the
                    ' count gate above.
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", CARD_KIND.rCARD_STIR_FAN, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", CARD_KIND.rCARD_STIR_FAN, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    If bResults = True Then
                        ' ExhaustFan is checked only after TunnelFan matched, and its list
                        ' comparison is the result.
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.rCARD_STIR_FAN) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.rCARD_STIR_FAN) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", CARD_KIND.rCARD_STIR_FAN, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", CARD_KIND.rCARD_STIR_FAN, True)
                        Return lstMain.SequenceEqual(lstSecondary)
                    Else
                        Return False
                    End If

                ' The heat program compares eight relay groups in a fixed order: Heat, RadiantLow,
                ' StirFan, CoolPad, Fogger, TunnelOpen, CurtainOpen, ExtraSystem. Each group
                ' repeats the same pattern: count gate, fetch both ID lists, compare them in
                ' order.
                Case enumTables.iHeatProgram
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Heat", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Heat", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Heat", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Heat", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    ' This early return means each later "If bResults = True" finds True, so the
                    ' blocks below run as a straight sequence of checks. Every block ends with the
                    ' same early return, which keeps that true all the way down.
                    If bResults = False Then Return False
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("RadiantLow", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("RadiantLow", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("RadiantLow", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("RadiantLow", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("StirFan", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("StirFan", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CoolPad", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CoolPad", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Fogger", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Fogger", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    ' ExtraSystem is the last group common to all controller types. The Velvono
                    ' heat table below checks the same first seven groups but not this one.
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExtraSystem", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExtraSystem", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExtraSystem", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExtraSystem", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    ' Five more groups apply only when MainHouse is a Pearl_AC2000_16 or
                    ' CLMT_AC2000_16_EX controller. For any other type the eight groups above
                    ' decide, and a full match leaves the Select to reach Return True.
                    If MainHouse.ControllerInfo.ControllerType = ControllerType.Pearl_AC2000_16 Or MainHouse.ControllerInfo.ControllerType = ControllerType.CLMT_AC2000_16_EX Then
                        ' The extra groups are checked in order: EggRoomHeat, EggRoomFan,
                        ' EggRoomCool, WorkRoomHeat, WorkRoomFan. Each is gated by its count and
                        ' then compared by ordered IDs, with the same early return after every
                        ' comparison.
                        If bResults = True Then
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("EggRoomHeat", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("EggRoomHeat", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("EggRoomHeat", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("EggRoomHeat", TypeOfIO.Relay, True)
                            bResults = lstMain.SequenceEqual(lstSecondary)
                            If bResults = False Then Return False
                        End If
                        If bResults = True Then
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("EggRoomFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("EggRoomFan", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("EggRoomFan", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("EggRoomFan", TypeOfIO.Relay, True)
                            bResults = lstMain.SequenceEqual(lstSecondary)
                            If bResults = False Then Return False
                        End If
                        If bResults = True Then
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("EggRoomCool", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("EggRoomCool", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("EggRoomCool", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("EggRoomCool", TypeOfIO.Relay, True)
                            bResults = lstMain.SequenceEqual(lstSecondary)
                            If bResults = False Then Return False
                        End If
                        If bResults = True Then
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WorkRoomHeat", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WorkRoomHeat", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("WorkRoomHeat", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("WorkRoomHeat", TypeOfIO.Relay, True)
                            bResults = lstMain.SequenceEqual(lstSecondary)
                            If bResults = False Then Return False
                        End If
                        ' After WorkRoomFan matches, no Return runs inside this Case. Control
                        ' leaves the Select, and the final Return True gives the answer.
                        If bResults = True Then
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WorkRoomFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WorkRoomFan", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("WorkRoomFan", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("WorkRoomFan", TypeOfIO.Relay, True)
                            bResults = lstMain.SequenceEqual(lstSecondary)
                            If bResults = False Then Return False
                        End If
                    End If

                ' The inlet table compares the InletOpen, AtticOpen, CurtainOpen, TunnelOpen and
                ' ZoneInletOpen relay groups in order, for every controller type.
                Case enumTables.iInlet
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("InletOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("InletOpen", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("InletOpen", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("InletOpen", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    ' The nested Ifs mean that a mismatch at any depth returns False through its
                    ' own Else. Only a run of five matches reaches the final Return.
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("AtticOpen", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("AtticOpen", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = True Then
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                            bResults = lstMain.SequenceEqual(lstSecondary)
                            If bResults = True Then
                                If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) Then Return False
                                lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                                lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                                bResults = lstMain.SequenceEqual(lstSecondary)
                                If bResults = True Then
                                    ' Here ZoneInletOpen is compared on count and IDs whatever
                                    ' ZoneInletOpMode is. This differs from the iVTunnel branch,
                                    ' which drops the ID comparison outside Regular mode.
                                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ZoneInletOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ZoneInletOpen", TypeOfIO.Relay) Then Return False
                                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ZoneInletOpen", TypeOfIO.Relay, True)
                                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ZoneInletOpen", TypeOfIO.Relay, True)
                                    ' ZoneInletOpen is the last group, and its comparison is the
                                    ' table's answer.
                                    Return lstMain.SequenceEqual(lstSecondary)
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                ' The feeders table checks the TunnelFan, ExhaustFan and VariableSpeedFan groups
                ' in order.
                Case enumTables.iFeeders
                    ' The count gate counts devices on rCARD_AC_TUNNEL cards.
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.rCARD_AC_TUNNEL) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.rCARD_AC_TUNNEL) Then Return False
                    ' The ID lists come from the relay I/O type overload, not the card overload.
                    ' For each group name, the count and the ordered IDs are therefore taken
                    ' through two different filters.
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    If bResults = True Then
                        ' ExhaustFan is reached only after the TunnelFan lists matched, and it
                        ' uses the same card-count and relay-list pairing.
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.rCARD_AC_TUNNEL) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.rCARD_AC_TUNNEL) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = True Then
                            ' VariableSpeedFan is the last group here, and its list comparison is
                            ' returned as the result.
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("VariableSpeedFan", CARD_KIND.rCARD_AC_TUNNEL) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("VariableSpeedFan", CARD_KIND.rCARD_AC_TUNNEL) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("VariableSpeedFan", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("VariableSpeedFan", TypeOfIO.Relay, True)
                            Return lstMain.SequenceEqual(lstSecondary)
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                ' The feeder cards table checks FeederWindowOpen, FeedLineDown and DrinkLineDown
                ' in order. It uses the same pairing as the feeders table: a per-card count on
                ' rCARD_AC_TUNNEL cards and ID lists by relay type.
                Case enumTables.iFeeders_Cards
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("FeederWindowOpen", CARD_KIND.rCARD_AC_TUNNEL) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("FeederWindowOpen", CARD_KIND.rCARD_AC_TUNNEL) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("FeederWindowOpen", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("FeederWindowOpen", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    If bResults = True Then
                        ' FeedLineDown is queried only after the FeederWindowOpen lists matched.
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("FeedLineDown", CARD_KIND.rCARD_AC_TUNNEL) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("FeedLineDown", CARD_KIND.rCARD_AC_TUNNEL) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("FeedLineDown", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("FeedLineDown", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = True Then
                            ' DrinkLineDown is the last group, and its comparison decides the
                            ' table.
                            If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("DrinkLineDown", CARD_KIND.rCARD_AC_TUNNEL) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("DrinkLineDown", CARD_KIND.rCARD_AC_TUNNEL) Then Return False
                            lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("DrinkLineDown", TypeOfIO.Relay, True)
                            lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("DrinkLineDown", TypeOfIO.Relay, True)
                            Return lstMain.SequenceEqual(lstSecondary)
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                ' Only the WaterOnDemand relay group has to match, first by count and then by
                ' ordered IDs.
                Case enumTables.iFeedWaterDemand
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WaterOnDemand", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WaterOnDemand", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("WaterOnDemand", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("WaterOnDemand", TypeOfIO.Relay, True)
                    Return lstMain.SequenceEqual(lstSecondary)

                ' The Velvono heat table checks the same first seven relay groups as the heat
                ' program (Heat through CurtainOpen, without ExtraSystem). It then checks
                ' TunnelFan and ExhaustFan on rCARD_STIR_FAN cards, as the extended fans tables
                ' do. No controller-type test applies here.
                Case enumTables.iVelvonoHeat
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Heat", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Heat", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Heat", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Heat", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    ' As in the heat program, this early return means every later "If bResults =
                    ' True" finds True.
                    If bResults = False Then Return False
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("RadiantLow", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("RadiantLow", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("RadiantLow", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("RadiantLow", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("StirFan", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("StirFan", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CoolPad", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CoolPad", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Fogger", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Fogger", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelOpen", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CurtainOpen", TypeOfIO.Relay, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    ' From here on, the counts and ID lists are both taken with the rCARD_STIR_FAN
                    ' card kind rather than the relay I/O type.
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.rCARD_STIR_FAN) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.rCARD_STIR_FAN) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", CARD_KIND.rCARD_STIR_FAN, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", CARD_KIND.rCARD_STIR_FAN, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If
                    ' ExhaustFan is the last group. When it matches, the Case ends without a
                    ' Return and falls to the final Return True.
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.rCARD_STIR_FAN) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.rCARD_STIR_FAN) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", CARD_KIND.rCARD_STIR_FAN, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", CARD_KIND.rCARD_STIR_FAN, True)
                        bResults = lstMain.SequenceEqual(lstSecondary)
                        If bResults = False Then Return False
                    End If

                ' Both irrigation tables check the same two relay groups as the plain fans table:
                ' TunnelFan, then ExhaustFan.
                Case enumTables.iIrrigationProgram, enumTables.iIrrigationProgramExtended
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Relay, True)
                    bResults = lstMain.SequenceEqual(lstSecondary)
                    ' ExhaustFan is queried only after the TunnelFan lists matched, and its
                    ' comparison is the result.
                    If bResults = True Then
                        If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Relay) Then Return False
                        lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Relay, True)
                        lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Relay, True)
                        Return lstMain.SequenceEqual(lstSecondary)
                    Else
                        Return False
                    End If

                ' Only the LineHopperValve relay group has to match.
                Case enumTables.iLineHopperValves
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LineHopperValve", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LineHopperValve", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("LineHopperValve", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("LineHopperValve", TypeOfIO.Relay, True)
                    Return lstMain.SequenceEqual(lstSecondary)

                ' Only the CoolPad relay group has to match.
                Case enumTables.iCoolPad
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CoolPad", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("CoolPad", TypeOfIO.Relay, True)
                    Return lstMain.SequenceEqual(lstSecondary)

                ' Only the Fogger relay group has to match.
                Case enumTables.iFoggerProgram
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Fogger", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("Fogger", TypeOfIO.Relay, True)
                    Return lstMain.SequenceEqual(lstSecondary)

                ' Only the NestOpen relay group has to match.
                Case enumTables.iNests
                    If MainHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("NestOpen", TypeOfIO.Relay) <> SecondaryHouse.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("NestOpen", TypeOfIO.Relay) Then Return False
                    lstMain = MainHouse.m_objDevicesGroupsManager.GroupDevicesIDs("NestOpen", TypeOfIO.Relay, True)
                    lstSecondary = SecondaryHouse.m_objDevicesGroupsManager.GroupDevicesIDs("NestOpen", TypeOfIO.Relay, True)
                    Return lstMain.SequenceEqual(lstSecondary)

            End Select

            ' Reached by any table id without a Case, and by the iSilo, iHeatProgram and
            ' iVelvonoHeat Cases when they end without a Return. An id that is not listed is
            ' therefore treated as matching.
            Return True
        Catch ex As Exception
            ' The error is logged under the class name with the region label "ValidSendToAll"
            ' rather than the function's own name. After logging, the function ends without a
            ' Return, so Visual Basic returns the Boolean default, False, and a failure during
            ' comparison is reported as a mismatch.
            WriteErrorToFile("clsSite", "ValidSendToAll", 0, 0, ex.ToString(), 0, False, "", Nothing, 0, Nothing)
        End Try

    End Function

#End Region

End Class
