Public Class MODBUSTcpListener

    Dim Thread_ListenTcp As Threading.Thread
    Dim msg() As Byte
    Dim server As Net.Sockets.TcpListener = Nothing

    Dim refreshMethod_ As GlobalVariables.Dlg_NoArgs
    Dim Soket As Net.Sockets.Socket

    Dim AnswerLength As Integer

    Dim bolStopThread As Boolean

    Function ArrayToInt(ByVal arrTab() As Byte, ByVal iOffset As Integer) As Integer
        Dim iInteger As Integer
        iInteger = arrTab(iOffset) + arrTab(iOffset + 1) * 256 + arrTab(iOffset + 2) * 256 * 256 + (CInt(arrTab(iOffset + 3)) << 24)
        Return iInteger

    End Function

    Public Sub Listen()
        Dim WhatPort As Integer


        Dim nstream As System.Net.Sockets.NetworkStream = Nothing
        WhatPort = intTCPModbusPort

        Do

            Try
                Dim ipaddress As System.Net.IPAddress = System.Net.IPAddress.Any
                server = New System.Net.Sockets.TcpListener(ipaddress, WhatPort)
                server.Start()

                Dim bytesReceived(1024) As Byte

                Do Until bolStopThread

                    Dim tcpCon As Net.Sockets.TcpClient = server.AcceptTcpClient

                    nstream = tcpCon.GetStream
                    Soket = tcpCon.Client

                    Dim int As Integer = 1
                    Dim iDane As Integer = 0
                    While (int <> 0)
                        int = nstream.Read(bytesReceived, iDane, bytesReceived.Length - iDane)

                        If int = 0 Then
                            System.Threading.Thread.Sleep(50)
                            Exit While
                        End If
                        iDane += int

                        Do While iDane >= 6
                        Dim iRamka As Integer = 6 + bytesReceived(5) + bytesReceived(4) * 256
                        If iDane < iRamka Then Exit Do

                        Try

                            If bytesReceived(2) = 0 And bytesReceived(3) = 0 Then


                                Select Case bytesReceived(7)
                                    Case 1

                                        ReDim msg(11)
                                        msg(0) = bytesReceived(0)
                                        msg(1) = bytesReceived(1)
                                        msg(2) = bytesReceived(2)
                                        msg(3) = bytesReceived(3)
                                        msg(4) = 0
                                        msg(5) = 6
                                        msg(6) = bytesReceived(6)
                                        msg(7) = 1
                                        msg(8) = 3
                                        msg(9) = 22
                                        msg(10) = 23
                                        msg(11) = 24


                                    Case 3
                                        Dim iloscRejestrow As Integer = bytesReceived(11) + bytesReceived(10) * 256
                                        If iloscRejestrow > 127 Then
                                            ReDim msg(8)
                                            msg(0) = bytesReceived(0)
                                            msg(1) = bytesReceived(1)
                                            msg(2) = bytesReceived(2)
                                            msg(3) = bytesReceived(3)
                                            msg(4) = 0
                                            msg(5) = 3
                                            msg(6) = bytesReceived(6)
                                            msg(7) = CByte(bytesReceived(7) Or &H80)
                                            msg(8) = 3
                                        Else
                                            ReDim msg(11)
                                            PrzygotujRejestry(bytesReceived(9), bytesReceived(8), bytesReceived(11), bytesReceived(10))

                                            ReDim msg(wyTablica.Length + 8)

                                            msg(0) = bytesReceived(0)
                                            msg(1) = bytesReceived(1)
                                            msg(2) = bytesReceived(2)
                                            msg(3) = bytesReceived(3)

                                            msg(6) = bytesReceived(6)
                                            msg(7) = bytesReceived(7)

                                            msg(4) = (2 * (bytesReceived(11) + bytesReceived(10) * 256) + 3) \ 256
                                            msg(5) = (2 * (bytesReceived(11) + bytesReceived(10) * 256) + 3) Mod 256

                                            msg(8) = 2 * (bytesReceived(11) + bytesReceived(10) * 256)

                                            System.Array.Copy(wyTablica, 0, msg, 9, wyTablica.Length)
                                        End If


                                    Case 6

                                        ReDim msg(11)
                                        msg(0) = bytesReceived(0)
                                        msg(1) = bytesReceived(1)
                                        msg(2) = bytesReceived(2)
                                        msg(3) = bytesReceived(3)

                                        msg(4) = bytesReceived(4)
                                        msg(5) = bytesReceived(5)
                                        msg(6) = bytesReceived(6)
                                        msg(7) = bytesReceived(7)
                                        msg(8) = bytesReceived(8)
                                        msg(9) = bytesReceived(9)
                                        msg(10) = bytesReceived(10)
                                        msg(11) = bytesReceived(11)


                                        subZapiszRejestrNr(bytesReceived(9), bytesReceived(8), bytesReceived(11), bytesReceived(10))

                                    Case Else
                                        ReDim msg(8)
                                        msg(0) = bytesReceived(0)
                                        msg(1) = bytesReceived(1)
                                        msg(2) = bytesReceived(2)
                                        msg(3) = bytesReceived(3)
                                        msg(4) = 0
                                        msg(5) = 3
                                        msg(6) = bytesReceived(6)
                                        msg(7) = CByte(bytesReceived(7) Or &H80)
                                        msg(8) = 1
                                End Select


                                If msg IsNot Nothing Then
                                    nstream.Write(msg, 0, msg.Length)
                                End If
                            End If

                        Catch ex As Exception
                            Debug.WriteLine("MODBUS.Listen in loop ex: " & ex.Message)
                            server.Stop()
                            Exit While
                        End Try
                        System.Array.Copy(bytesReceived, iRamka, bytesReceived, 0, iDane - iRamka)
                        iDane -= iRamka
                        Loop
                    End While

                    tcpCon.Close()

                Loop

            Catch ex As Exception
                Debug.WriteLine("MODBUS.Listen ex: " & ex.Message)

            Finally
                If nstream IsNot Nothing Then
                    nstream.Close()
                End If
                If server IsNot Nothing Then
                    server.Stop()
                End If
            End Try
        Loop Until bolStopThread = True
    End Sub

    Dim binReader As IO.BinaryReader = Nothing
    Dim flStream As IO.FileStream = Nothing
    Dim binWriter As IO.BinaryWriter = Nothing

    Dim wyTablica() As Byte

    Dim tymArr(1) As Byte

    Private Function PrzygotujRejestry(ByVal weAdrPierwszLo As Byte, ByVal weAdrPierwszHi As Byte, ByVal weIleLo As Byte, ByVal weIleHi As Byte) As Byte
        Dim i As Integer
        Dim ilosc As Object
        Dim Adres As Integer
        Dim AdresL As Long
        Dim weIle As Integer

        i = 255
        weIle = weIleLo + (256 * weIleHi)
        ReDim wyTablica(2 * weIle - 1)
        'Adres Wirtualny
        If weAdrPierwszLo + weAdrPierwszHi * 256 >= 30000 And weAdrPierwszLo + weAdrPierwszHi * 256 < 40000 Then

            Dim pom As Integer
            Adres = weAdrPierwszLo + weAdrPierwszHi * 256 - 30000

            pom = Adres
            For ilosc = 0 To UBound(wyTablica) Step 2

                pom = (Adres + ilosc \ 2) \ 2
                AdresL = (Adres + ilosc \ 2)
                If pom <= 119 Then 'Rejestry ze średnimi pomiarowymi

                    Select Case (Adres + ilosc / 2) Mod 2

                        Case 0
                            If pMeasureBlocks(pom) IsNot Nothing Then
                                Dim iint As Integer = pBuffers.getLastAvrValue(pom) + 32768
                                wyTablica(ilosc) = iint \ 256
                                wyTablica(ilosc + 1) = iint Mod 256
                            End If

                        Case Else
                            wyTablica(ilosc) = 255
                            wyTablica(ilosc + 1) = 255
                            If pMeasureBlocks(pom) IsNot Nothing Then
                                wyTablica(ilosc) = modMain.NumerJednostki(pMeasureBlocks(pom).baseUnit.BaseUnit)
                                wyTablica(ilosc + 1) = pMeasureBlocks(pom).baseUnit.DP
                            End If
                    End Select

                Else

                    PobierzRejestrNr(30000 + AdresL)

                    wyTablica(ilosc) = tymArr(0)
                    wyTablica(ilosc + 1) = tymArr(1)
                End If

            Next ilosc
        ElseIf weAdrPierwszLo + weAdrPierwszHi * 256 >= 40000 Then
            For ilosc = 0 To UBound(wyTablica) Step 2

                AdresL = ilosc \ 2

                PobierzRejestrNr(weAdrPierwszLo + weAdrPierwszHi * 256 + AdresL)

                wyTablica(ilosc) = tymArr(0)
                wyTablica(ilosc + 1) = tymArr(1)


            Next ilosc

        End If

        Return i


    End Function

    Private Function PobierzRejestrNr(ByVal NrRejestr As Long) As System.Array
        Dim tymtabFC03() As Collection = Nothing
        Dim il As Integer
        Dim tabCol() As Collection

        Select Case NrRejestr
            Case 30240
                tymtabFC03 = clsDataBase.mGetRecords(clsDataBase.TableName.Fuel, "F_NAME, F_ID, F_MODE", "F_ACTIVE = 1", "")
                If tymtabFC03 IsNot Nothing Then
                    il = tymtabFC03.Length
                Else
                    il = 0
                End If

                tymArr(0) = il
                tymArr(1) = 0

            Case 40000, 40240

                tymArr(0) = ActiveFuelID
                tymArr(1) = 0

            Case 40241
                tymArr(0) = NOinNOxSource
                tymArr(1) = AVRtime

            Case 40241
                tymArr(0) = NOinNOxSource
                tymArr(1) = AVRtime

            Case 40242
                tymArr(0) = NOinNOx
                tymArr(1) = O2Level


            Case 40243
                tymArr(0) = UnitTemp
                tymArr(1) = UnitPressAtm

            Case 40244
                tymArr(0) = UnitPressDiff
                tymArr(1) = O2LevelSource

            Case 40245

                tabCol = Nothing

                tabCol = clsDataBase.mGetRecords(clsDataBase.TableName.Person, "P_ID", "P_ACTIVE = 1", "")
                If tabCol IsNot Nothing Then
                    il = tabCol.Length - 1
                Else
                    il = 0
                End If

                tymArr(0) = il
                tymArr(1) = ActiveUserID

            Case 40246
                tymArr(0) = PVHData.PumpEfficiency
                tymArr(1) = PVHData.PumpEfficiency2

            Case 40247
                tymArr(0) = PVHData.HoseTemp \ 256
                tymArr(1) = PVHData.HoseTemp Mod 256

            Case 40248
                tymArr(0) = PeltierDryerData.CoolerTemp \ 256
                tymArr(1) = PeltierDryerData.CoolerTemp Mod 256

            Case 40249
                tymArr(0) = BacklightLevel
                tymArr(1) = 0

            Case Else
                tymArr(0) = 255
                tymArr(1) = 255
        End Select
        Return tymArr

    End Function

    Private Sub subZapiszRejestrNr(ByVal weAdrPierwszLo As Byte, ByVal weAdrPierwszHi As Byte, ByVal weWartLo As Byte, ByVal weWartHi As Byte)
        Dim bolsave As Boolean
        Dim strfield As Integer

        strfield = CInt(clsDataBase.mGetField(clsDataBase.TableName.Person, _
            "P_SETTINGS", _
            "P_ID = " & ActiveUserID.ToString, ""))


        Select Case weAdrPierwszLo + weAdrPierwszHi * 256

            Case 40240
                ActiveFuelID = weWartHi
                Synchronize02Level()

            Case 40241
                Dim tymNOinNOxSource As Integer
                Dim lnx As Integer


                tymNOinNOxSource = weWartHi
                Select Case tymNOinNOxSource
                    Case 0, 1
                        tymNOinNOxSource = weWartHi

                    Case Else
                        tymNOinNOxSource = NOinNOxSource

                End Select


                bolsave = clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_NO_IN_NOX_SOURCE", tymNOinNOxSource.ToString, "PS_ID=" & strfield.ToString)

                If bolsave = True Then
                    NOinNOxSource = tymNOinNOxSource
                    Debug.WriteLine("Zapisano poprawnie tymNOinNOxSource")
                End If


                lnx = weWartLo
                Select Case lnx
                    Case 2, 6, 10, 20, 30, 60, 120, 180

                    Case Else
                        Exit Sub

                End Select

                bolsave = clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_TAVR", lnx, "SET_ID=1")
                If bolsave = True Then
                    AVRtime = lnx
                    Debug.WriteLine("Zapisano poprawnie AVRTime")
                End If

            Case 40242
                Dim tymNOinNOx As Integer
                Dim tymO2Level As Integer


                tymNOinNOx = weWartHi
                If tymNOinNOx >= 0 And tymNOinNOx <= 100 Then
                    tymNOinNOx = weWartHi
                Else
                    tymNOinNOx = NOinNOx
                End If

                tymO2Level = weWartLo
                If tymO2Level >= 0 And tymO2Level <= 100 Then
                    tymO2Level = weWartLo
                Else
                    tymO2Level = O2Level
                End If

                bolsave = clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_NO_IN_NOX, PS_O2_REL", tymNOinNOx.ToString & ", " & tymO2Level.ToString, "PS_ID=" & strfield.ToString)
                If bolsave = True Then
                    NOinNOx = tymNOinNOx
                    O2Level = tymO2Level
                    Debug.WriteLine("Zapisano poprawnie tymNOinNOx i tymO2Level")
                End If

            Case 40243
                Dim tymUnitTemp As Integer
                Dim tymUnitPressAtm As Integer

                tymUnitTemp = weWartHi
                Select Case tymUnitTemp
                    Case 2, 3, 21

                        tymUnitTemp = weWartHi

                    Case Else
                        tymUnitTemp = UnitTemp

                End Select

                tymUnitPressAtm = weWartLo
                Select Case tymUnitPressAtm
                    Case 6, 7, 18, 19, 20
                        tymUnitPressAtm = weWartLo

                    Case Else
                        tymUnitPressAtm = UnitPressAtm

                End Select

                bolsave = clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_TEMP_UNIT, PS_PRESS_ATM_UNIT", tymUnitTemp.ToString & ", " & tymUnitPressAtm.ToString, "PS_ID=" & strfield.ToString)
                If bolsave = True Then
                    UnitTemp = tymUnitTemp
                    UnitPressAtm = tymUnitPressAtm
                    Debug.WriteLine("Zapisano poprawnie tymUnitTemp i tymUnitPressAtm")
                End If

            Case 40244
                Dim tymUnitPressDiff As Integer
                Dim tymO2LevelSource As Integer


                tymUnitPressDiff = weWartHi
                Select Case tymUnitPressDiff
                    Case 2, 3, 21
                        tymUnitPressDiff = weWartHi

                    Case Else
                        tymUnitPressDiff = UnitPressDiff

                End Select


                tymO2LevelSource = weWartLo
                Select Case tymO2LevelSource
                    Case 0, 1
                        tymO2LevelSource = weWartLo

                    Case Else
                        tymO2LevelSource = O2LevelSource

                End Select

                bolsave = clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_PRESS_DIFF_UNIT, PS_O2_SOURCE", tymUnitPressDiff.ToString & ", " & tymO2LevelSource.ToString, "PS_ID=" & strfield.ToString)
                If bolsave = True Then
                    UnitPressDiff = tymUnitPressDiff
                    O2LevelSource = tymO2LevelSource
                    Debug.WriteLine("Zapisano poprawnie tymUnitPressDiff i tymO2LevelSource")
                End If


            Case 40245
                Dim ActiveUserIDTemp As Byte
                Dim tabCol() As Collection
                Dim row As Integer

                tabCol = Nothing
                row = weWartLo
                tabCol = clsDataBase.mGetRecords(clsDataBase.TableName.Person, "P_ID", "P_ACTIVE = 1", "")
                If tabCol IsNot Nothing Then
                    ActiveUserIDTemp = CByte(tabCol.Length - 1)
                Else
                    ActiveUserIDTemp = 0
                End If

                If ActiveUserIDTemp < row Then
                    row = ActiveUserID
                End If

                LoadOperator(row)


            Case 40246
                If weWartHi >= 0 And weWartHi <= 100 Then
                    PVHData.PumpEfficiency_new = weWartHi
                End If

                If weWartLo >= 80 And weWartLo <= 254 Then
                    PVHData.PumpEfficiency2_new = weWartLo
                End If

                clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_DRYER_POMP, SET_PUMP2", PVHData.PumpEfficiency_new & ", " & PVHData.PumpEfficiency2_new, "SET_ID=1")

            Case 40247
                Dim ilel As Integer

                ilel = weWartHi * 256 + weWartLo
                If ilel >= 2000 Then ilel = 1800
                PVHData.HoseTemp_new = ilel
                clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_DRYER_HOSE", PVHData.HoseTemp_new, "SET_ID=1")

            Case 40248
                Dim il As Integer
                il = weWartHi * 256 + weWartLo
                PeltierDryerData.CoolerTemp_new = il
                clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_DRYER_COOLER1", PeltierDryerData.CoolerTemp_new, "SET_ID=1")

            Case 40249
                If weWartHi > 15 Or weWartHi < 1 Then
                    BacklightLevel = 15
                Else
                    BacklightLevel = weWartHi
                End If
                bolsave = clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_BACKLIGHT", BacklightLevel, "SET_ID=1")
                If bolsave = True Then
                    Debug.WriteLine("Zapisano poprawnie BacklightLevel")

                End If

                pCom.PC104_BacklightLevel(BacklightLevel, Nothing)

        End Select

    End Sub

    Public Sub makeThreade(ByVal method As Dlg_NoArgs)

        Try
            refreshMethod_ = method
            Thread_ListenTcp = New Threading.Thread(AddressOf Listen)
            Thread_ListenTcp.IsBackground = True
            Thread_ListenTcp.Priority = Threading.ThreadPriority.BelowNormal

        Catch ex As Exception

        End Try

    End Sub

    Public Sub startThreade()
        bolStopThread = False
        Thread_ListenTcp.Start()
    End Sub


    Public Sub stopThreade()
        bolStopThread = True
        If server IsNot Nothing Then server.Stop()
        If Soket IsNot Nothing Then Soket.Close()
    End Sub


End Class
