' Copies a user's analogue-output template into a session record, toggles the shared
' recording-pause flag, and reacts to Windows CE device-change broadcasts.
' SaveAnaOutSettingsWithSession reads the user's AO_SID=0 row through clsDataBase and writes its
' channel columns to the row for the given session. It updates that row if it exists and adds one
' otherwise. The nested WinMessage window decodes WM_DEVICECHANGE port broadcasts and routes each
' one by its device-name prefix. HID shows or hides the cursor, DSK queues modMain.checkUSBDevice,
' and COM either queues modMain.InitUSBDevice or frees the port.
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub SaveAnaOutSettingsWithSession(ByVal SessionID As Integer)
        ' Session 0 holds the template row read below, so saving into it would write the template
        ' onto itself; zero therefore does nothing.
        If SessionID = 0 Then Exit Sub

        Dim ResultCollection As Collection
        Dim FieldsSQL As String = "AO_UID, AO_SID"
        Dim ValueSQL As String

        ' UID and SID are quoted here, while the channel values added in the loop go in unquoted,
        ' exactly as the template row returns them.
        ValueSQL = "'" & GlobalVariables.ActiveUserID & "','" & SessionID & "'"

        ' The template is the user's row with AO_SID=0; if it does not exist, nothing is saved.
        ResultCollection = clsDataBase.mGetRecord(clsDataBase.TableName.AnaOutSettings, "*", "AO_UID=" & GlobalVariables.ActiveUserID & " AND AO_SID=" & 0, "")

        If ResultCollection IsNot Nothing Then

            ' Channels 40 to 55 give 16 channels of six columns each, so both lists end with 2 +
            ' 96 = 98 entries; for i = 40 the field list gains ",AO_40_SOURCE, AO_40_MINRANGE,
            ' ..." and the value list gains the six matching template values in the same order.
            For i = 40 To 55

                FieldsSQL &= ",AO_" & i & "_SOURCE" _
                          & ", AO_" & i & "_MINRANGE" _
                          & ", AO_" & i & "_MAXRANGE" _
                          & ", AO_" & i & "_RANGE_TYPE" _
                          & ", AO_" & i & "_WHEN_ERROR" _
                          & ", AO_" & i & "_WHEN_VENTILATION"

                ValueSQL &= "," & ResultCollection.Item("AO_" & i & "_SOURCE") _
                          & "," & ResultCollection.Item("AO_" & i & "_MINRANGE") _
                          & "," & ResultCollection.Item("AO_" & i & "_MAXRANGE") _
                          & "," & ResultCollection.Item("AO_" & i & "_RANGE_TYPE") _
                          & "," & ResultCollection.Item("AO_" & i & "_WHEN_ERROR") _
                          & "," & ResultCollection.Item("AO_" & i & "_WHEN_VENTILATION")

            Next i

            ' An existing row for this user and session supplies the AO_ID that decides between
            ' overwriting it and inserting a new row with the same field and value lists.
            ResultCollection = clsDataBase.mGetRecord(clsDataBase.TableName.AnaOutSettings, "*", "AO_UID=" & GlobalVariables.ActiveUserID & " AND AO_SID=" & SessionID, "")
            If ResultCollection IsNot Nothing Then
                Call clsDataBase.mSaveRecord(clsDataBase.TableName.AnaOutSettings, FieldsSQL, ValueSQL, "AO_ID=" & ResultCollection.Item("AO_ID"))
            Else
                Call clsDataBase.mAddRecord(clsDataBase.TableName.AnaOutSettings, FieldsSQL, ValueSQL)
            End If
        End If
    End Sub

    Private Sub PauseRecording()
        ' Sets the shared RecPause flag; UnPauseRecording below clears it.
        GlobalVariables.RecPause = True
    End Sub

    Private Sub UnPauseRecording()
        GlobalVariables.RecPause = False
    End Sub

#Region "WindowsMessagesInterception"
    ''' <summary>
    ''' Message-only window that receives WM_DEVICECHANGE and reacts to port-type device arrivals
    ''' and removals.
    ''' </summary>
    Private Class WinMessage
        Inherits Microsoft.WindowsCE.Forms.MessageWindow

        ''' <summary>
        ''' Matches the fixed head of the Win32 DEV_BROADCAST_HDR: size, device type and a reserved
        ''' word, three Int32 values or 12 bytes.
        ''' </summary>
        Private Structure t_DEV_BROADCAST_HDR
            Dim dbch_size As Int32
            Dim dbch_devicetype As Int32
            Dim dbch_reserved As Int32
        End Structure

        Private Structure t_DEV_BROADCAST_PORT
            Dim dbcp_size As Int32
            Dim dbcp_devicetype As Int32
            Dim dbcp_reserved As Int32
            Dim dbcp_name As IntPtr
        End Structure

        Public Const WM_DEVICECHANGE As Integer = &H219
        Public DBT_DEVICEARRIVAL As IntPtr
        Public DBT_DEVICEREMOVECOMPLETE As IntPtr

        Private msgform As Windows.Forms.Form

        Protected Overrides Sub WndProc(ByRef msg As Microsoft.WindowsCE.Forms.Message)
            Select Case msg.Msg
                Case WM_DEVICECHANGE
                    Select Case msg.WParam
                        Case DBT_DEVICEARRIVAL
                            Dim hdr As New t_DEV_BROADCAST_HDR
                            ' LParam points at the broadcast header; only its device type is read
                            ' to pick a case.
                            hdr = CType(Marshal.PtrToStructure(msg.LParam, GetType(t_DEV_BROADCAST_HDR)), t_DEV_BROADCAST_HDR)
                            Dim devType As Object = hdr.dbch_devicetype
                            System.Diagnostics.Debug.WriteLine("DEVICEARRIVAL: " & devType.ToString())
                            Dim devName As String
                            Dim i As Integer, ptr As IntPtr

                            Select Case devType
                                ' 3 is the Win32 port device type, whose name follows the 12-byte
                                ' header inline, so it is read as a Unicode string at LParam + 3 *
                                ' 4.
                                Case 3
                                    i = 3 * Marshal.SizeOf(GetType(Int32))
                                    ptr = New IntPtr(msg.LParam.ToInt64() + i)
                                    devName = Marshal.PtrToStringUni(ptr)
                                    System.Diagnostics.Debug.WriteLine("DEVICE NAME: " & devName)

                                    ' DSK and COM work is queued on the thread pool so this
                                    ' handler returns without waiting for it.
                                    If devName.StartsWith("HID") Then
                                        System.Windows.Forms.Cursor.Show()
                                    ElseIf devName.StartsWith("DSK") Then
                                        Threading.ThreadPool.QueueUserWorkItem(AddressOf modMain.checkUSBDevice)
                                    ElseIf devName.StartsWith("COM") Then
                                        Threading.ThreadPool.QueueUserWorkItem(AddressOf modMain.InitUSBDevice)
                                    End If
                            End Select

                        Case DBT_DEVICEREMOVECOMPLETE
                            Dim hdr As New t_DEV_BROADCAST_HDR
                            hdr = CType(Marshal.PtrToStructure(msg.LParam, GetType(t_DEV_BROADCAST_HDR)), t_DEV_BROADCAST_HDR)
                            Dim devType As Object = hdr.dbch_devicetype
                            System.Diagnostics.Debug.WriteLine("DEVICEREMOVED: " & devType)
                            Dim devName As String
                            Dim i As Integer, ptr As IntPtr

                            Select Case devType
                                Case 3
                                    i = 3 * Marshal.SizeOf(GetType(Int32))
                                    ptr = New IntPtr(msg.LParam.ToInt64() + i)
                                    devName = Marshal.PtrToStringUni(ptr)
                                    System.Diagnostics.Debug.WriteLine("DEVICE NAME: " & devName)

                                    If devName.StartsWith("HID") Then
                                        System.Windows.Forms.Cursor.Hide()
                                    ElseIf devName.StartsWith("DSK") Then
                                        ' The pen-drive flag is cleared first, then the same check
                                        ' used on arrival is queued.
                                        GlobalVariables.bolPenDrive = False
                                        Threading.ThreadPool.QueueUserWorkItem(AddressOf modMain.checkUSBDevice)
                                    ElseIf devName.StartsWith("COM") Then
                                        ' Unlike the arrival work, the port release runs directly
                                        ' on the message thread, keyed by the removed device's
                                        ' name.
                                        Call FreeOccupiedPort(devName)
                                    End If
                            End Select
                    End Select
            End Select

            ' Every message, handled or not, is passed on for default processing.
            MyBase.WndProc(msg)
        End Sub
    End Class
#End Region


End Class
