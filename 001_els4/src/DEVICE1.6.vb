Imports System.Math
Imports skctrl4.FKT
Imports System.Net.Sockets
Imports System.Windows.Forms

Partial Module DEVICE1

    '************************************************************************************
    ' Gerät selektieren
    '
    ' DeviceNr  : Gerätenummer
    ' DoUnexpand: Expand des Baumes zurücksetzen
    ' JA        : Gerät ist gefunden
    '************************************************************************************
    Public Function Search_Device(ByVal DeviceNr As Integer, ByVal DoUnexpand As Boolean) As Boolean

        Dim DevTyp As String, devStatus As Integer, devia As String, node_found As Boolean, lastKey As String, key As String, errors As Boolean, zuo As CONSTS.ZuoDeviceType

        ' Initialisierung
        Search_Device = False

        zuo.Initialize()

        ' DeviceTyp holen
        DevTyp = Get_DeviceTyp(DeviceNr, errors)
        ' Every early exit returns False, the value set at initialization.
        If errors Then Exit Function

        ' keyItem Device
        lastKey = using2S("D-#-#", DevTyp, DeviceNr)

        ' In this mode the device is located through the device list alone, and the function
        ' returns True even when nothing got selected.
        If DEFAULT_ELS_VERSION Then

            els4F.Select_tv1("tvlv-geraet", DoUnexpand, True) ' (Re)Select tv1 area letzte Geräteliste

            els4F.lv2.SelectKeyItem(lastKey, False, False, True) ' Gefundenes Listeneintrag selektieren

            ' Clicking only happens when SelectKeyItem actually selected an entry.
            If els4F.lv2.SelectCount > 0 Then els4F.lv2.DoClick(True)

            Return True

        Else

            ' über Listen kann das Gerät nicht gefunden werden.
            Get_Device_Zuordnung(DeviceNr, zuo, errors)
            If errors Then Exit Function

            ' A positive zuo.DeviceNr means the device is reached through its assigned area or
            ' modem node. Otherwise the branch is picked from the device's own type.
            If zuo.DeviceNr > 0 Then

                If zuo.IsArea Then

                    ' This key is built from the assigned device in zuo, not the searched one.
                    ' lastKey still holds the searched device for the list lookup after the tree
                    ' selection.
                    devia = using2S("D-#-#", zuo.DeviceTyp.Value, zuo.DeviceNr)
                    key = tvlvAreaKey(devia)
                    ' With DoUnexpand the parent branch is always reselected. Without it, the
                    ' branch is reselected only when the target node is not in tv1 yet.
                    If Not DoUnexpand Then
                        If els4F.tv1.NodeExists(key) Then node_found = True
                    End If
                    If Not node_found Then els4F.Select_tv1("tvlv-area", DoUnexpand, True) ' (Re)Select Area Baumansicht selektieren 

                ElseIf zuo.IsModem Then

                    devia = using2S("D-#-#", zuo.DeviceTyp.Value, zuo.DeviceNr)
                    key = tvlvDeviceKey(devia, "tvlv-geraet_MX", errors)
                    If errors Then Exit Function

                    If Not DoUnexpand Then
                        If els4F.tv1.NodeExists(key) Then node_found = True
                    End If

                    If Not node_found Then els4F.Select_tv1("tvlv-geraet_MX", DoUnexpand, True) ' (Re)Select tv1 area Modem im TVLV Modem Listen_Mx 

                Else 'not IsModem and not IsArea
                    ' Zahlen das Device nicht in der Liste 
                    BeepZ()
                    ' Assignments that are neither area nor modem return False after the beep.
                    Exit Function
                End If

                ' This tree selection must come before the key lookup below, because that lookup
                ' reads lv1.lKey.
                els4F.Select_tv1(key, DoUnexpand, False) ' selektieren Modem im Baum

                ' device-node des Moden is selected
                ' auf liste lv1 baume (alarm, area, modem)
                key = tvlvDeviceKey(lastKey, els4F.lv1.lKey, errors)
                If errors Then Exit Function

                els4F.lv1.SelectKeyItem(key, False, False, True) ' selektieren Gerät in Liste

                If els4F.lv1.SelectCount > 0 Then els4F.lv1.DoClick(True)

                Return True

            Else

                Select Case DevTyp

                    Case "04", "05", "06", "07", "08", "09", "0E", "31", "33", "35", "3D"

                        els4F.Select_tv1("tvlv-hheld", DoUnexpand, False) ' (Re)Select tv1 area Handheld

                        key = tvlvDeviceKey(lastKey, els4F.lv1.lKey, errors)
                        If errors Then Exit Function

                        els4F.lv1.SelectKeyItem(key, False, False, True) ' selektiere Gerät in Liste

                        If els4F.lv1.SelectCount > 0 Then els4F.lv1.DoClick(True)

                        Return True

                        ' Baum-Knoten TVLV-VARIO/MODEM/Flaeche
                    Case "0A", "0B"

                        key = tvlvDeviceKey(lastKey, "tvlv-geraet_MX", errors)
                        If errors Then Exit Function

                        If Not els4F.tv1.NodeExists(key) Then
                            ' modem listeKey in tv1 Baum einfuegen
                            els4F.Select_tv1("tvlv-geraet_MX", DoUnexpand, True) ' (Re)Select tv1 area Modem im TVLV Modem Listen_Mx 
                        End If

                        els4F.Select_tv1(key, DoUnexpand, False) ' selektiere Terminal im Baum

                        ' Types 0A and 0B end at the tree node, and no list entry is clicked.
                        Return True

                        ' Baum-Knoten Flaeche
                    Case "FF"

                        key = tvlvAreaKey(lastKey)
                        If errors Then Exit Function

                        If Not els4F.tv1.NodeExists(key) Then
                            els4F.Select_tv1("tvlv-area", DoUnexpand, True) ' (Re)Select tv1 area Baumansicht selektieren 
                            DoEvents(False)
                        End If

                        els4F.Select_tv1(key, DoUnexpand, False) ' selektiere Terminal im Baum
                        DoEvents(False)

                        Return True

                    Case Else

                        ' Suche über alle Geräte

                        devStatus = Get_Device_Status(DeviceNr, errors)

                        If errors Then Exit Function

                        ' A status of 0 selects the X0 device branch. Any other value selects X1.
                        If devStatus = 0 Then
                            els4F.Select_tv1("tvlv-geraet_X0", DoUnexpand, False) ' (Re)Select tv1 area Geraete Kanaele X0
                        Else
                            els4F.Select_tv1("tvlv-geraet_X1", DoUnexpand, False) ' (Re)Select tv1 area Geraete Kanaele X1
                        End If

                        ' selektieren Terminal in Liste
                        key = tvlvDeviceKey(lastKey, els4F.lv1.lKey, errors)
                        If errors Then Exit Function

                        els4F.lv1.SelectKeyItem(key, False, False, True)

                        If els4F.lv1.SelectCount > 0 Then els4F.lv1.DoClick(True) ' Klick auf lv1 Liste

                        Return True

                End Select

            End If

        End If

    End Function

End Module
