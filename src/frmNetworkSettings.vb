' Lets the operator view and edit the panel's TCP/IP addressing and the Modbus port and address on
' a touch screen, then save them and optionally reboot. The constructor builds every control,
' reads the adapter's registry values into the Manual and Dhcp fields, fills the twelve octet
' labels and writes a summary. Tapping an octet or Modbus field opens a numeric keypad and marks a
' changed field red, and the DHCP button switches between manual and automatic mode. Saving joins
' the octets back into dotted strings for the registry, stores the Modbus values in the Settings
' table, and sets the flag that makes closing offer a reboot.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System

Public Class frmNetworkSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Windows CE kernel entry point, called only from Reboot.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Private Shared Function KernelIoControl(ByVal dwIoControlCode As Integer, ByVal lpInBuf As IntPtr, ByVal nInBufSize As Integer, ByVal lpOutBuf As IntPtr, ByVal nOutBufSize As Integer, ByVal lpBytesReturned As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Restarts the panel, which takes the saved network settings.
    ''' </summary>
    Private Sub Reboot()
        ' No input or output buffers are passed; the IOCTL_HAL_REBOOT code alone selects the
        ' action.
        KernelIoControl(IOCTL_HAL_REBOOT, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' The TCP/IP settings of the panel's network adapter (clsUDPserver reads the same key),
    ''' opened for writing at each use, as the form closes it after reading and after saving;
    ''' Nothing when the key is absent.
    ''' </summary>
    Private ReadOnly Property regKey() As RegistryKey
        Get
            ' Each read of the property opens its own RegistryKey, so every regKey expression
            ' below works on a separate handle; True requests the write access that SetValue
            ' needs.
            Return Registry.LocalMachine.OpenSubKey("Comm\PCI\E100CE51\Parms\TCPIP\", True)
        End Get
    End Property

#Region "InitializeComponent"

    Private btnSave As mGraphicButton
    Private lblInfo As clsLabel2

    ''' <summary>
    ''' CreateForm reassigns this after lblDHCPmode has taken it, so that caption keeps Arial 16
    ''' bold while the later captions get the 24px font.
    ''' </summary>
    Private FontLabel As Drawing.Font = New Drawing.Font("Arial", 16, FontStyle.Bold)
    Private FontLabelSelected As Drawing.Font = New Drawing.Font("Arial", 18, FontStyle.Bold)

    Private lblNetworkSettings As mStretchPictbox
    Private lblIP As mStretchPictbox
    Private lblSubnetMask As mStretchPictbox
    Private lblGateway As mStretchPictbox
    ''' <summary>
    ''' Twelve octet frames, four per address: indexes 0-3 IP, 4-7 subnet mask, 8-11 gateway.
    ''' arrLabelIPtxt holds, at the same index, the tappable text label nested inside each frame.
    ''' </summary>
    Private arrLabelIP(0 To 11) As clsLabel2
    Private arrLabelIPtxt(0 To 11) As clsLabel2

    Private arrLabelBUS As clsLabel2
    Private arrLabelBUSAddrtxt As clsLabel2
    Private LabelMODBUStxt As clsLabel2
    Private LabelMODBUSAddrtxt As clsLabel2
    Private LabelMODBUSPorttxt As clsLabel2
    Private arrLabelBUSPorttxt As clsLabel2

    Private lblDHCPmode As mStretchPictbox
    Private btnDHCPrenew As clsButton

    Private btnDHCPmode As clsButton
#End Region

    ''' <summary>
    ''' Set by any edit or mode change and cleared by SaveNetworkSettings; it gates saving and the
    ''' unsaved-changes prompt in FormClose.
    ''' </summary>
    Private bolModified As Boolean
    ''' <summary>
    ''' Stays False during construction so that btnDHCPmode_Click ignores clicks until setup is
    ''' finished.
    ''' </summary>
    Private bolFormLoaded As Boolean = False
    ''' <summary>
    ''' Set after a save so that FormClose asks whether to reboot.
    ''' </summary>
    Private bolRestartRequired As Boolean = False

    ''' <summary>
    ''' Arrays because the registry entries may be multi-strings; only element 0 is shown, checked
    ''' or saved.
    ''' </summary>
    Private ManualIP() As String
    Private ManualSubnetMask() As String
    Private ManualDefaultGateway() As String

    ''' <summary>
    ''' Leased values; the summary shows them only when EnableDHCP is 1.
    ''' </summary>
    Private DhcpIPAddress As String
    Private DhcpSubnetMask As String
    Private DhcpDefaultGateway As String
    ''' <summary>
    ''' 1 selects automatic addressing; written back unchanged on save.
    ''' </summary>
    Private EnableDHCP As Integer

    Private Sub CheckInernetSettings()
        If regKey IsNot Nothing Then

            If regKey.GetValue("IpAddress") IsNot Nothing Then
                ' A multi-string is kept as the whole array; any other kind is converted to text
                ' and wrapped in a one-element array, so later code can always read element 0.
                If regKey.GetValueKind("IpAddress") = RegistryValueKind.MultiString Then
                    ManualIP = regKey.GetValue("IpAddress")
                Else
                    ReDim ManualIP(0)
                    ManualIP(0) = CStr(regKey.GetValue("IpAddress"))
                End If
            Else
                ReDim ManualIP(0)
                ManualIP(0) = "0.0.0.0"
                ' Writing a String() creates a MultiString value, so a later save of this entry
                ' keeps the array form.
                regKey.SetValue("IpAddress", ManualIP)
            End If

            If regKey.GetValue("Subnetmask") IsNot Nothing Then
                If regKey.GetValueKind("Subnetmask") = RegistryValueKind.MultiString Then
                    ManualSubnetMask = regKey.GetValue("Subnetmask")
                Else
                    ReDim ManualSubnetMask(0)
                    ManualSubnetMask(0) = CStr(regKey.GetValue("Subnetmask"))
                End If
            Else
                ReDim ManualSubnetMask(0)
                ManualSubnetMask(0) = "0.0.0.0"
                regKey.SetValue("Subnetmask", ManualSubnetMask)
            End If

            If regKey.GetValue("DefaultGateway") IsNot Nothing Then
                If regKey.GetValueKind("DefaultGateway") = RegistryValueKind.MultiString Then
                    ManualDefaultGateway = regKey.GetValue("DefaultGateway")
                Else
                    ReDim ManualDefaultGateway(0)
                    ManualDefaultGateway(0) = CStr(regKey.GetValue("DefaultGateway"))
                End If
            Else
                ReDim ManualDefaultGateway(0)
                ManualDefaultGateway(0) = "0.0.0.0"
                regKey.SetValue("DefaultGateway", ManualDefaultGateway)
            End If
            ' A missing Dhcp value becomes an empty string through CStr, and a missing EnableDHCP
            ' becomes 0 through CInt.
            DhcpIPAddress = CStr(regKey.GetValue("DhcpIPAddress"))
            DhcpSubnetMask = CStr(regKey.GetValue("DhcpSubnetMask"))
            DhcpDefaultGateway = CStr(regKey.GetValue("DhcpDefaultGateway"))
            EnableDHCP = CInt(regKey.GetValue("EnableDHCP"))

            ' Automatic mode is shown only when DHCP is enabled and a DHCP address was actually
            ' recorded. Otherwise manual mode is selected and the manual octets are editable.
            If DhcpIPAddress <> "" And EnableDHCP = 1 Then
                btnDHCPmode.Active = True
                IPedition(False)
                btnDHCPmode.Text = arrLang("frmIRinfo_005")
            Else
                btnDHCPmode.Active = False
                IPedition(True)
                btnDHCPmode.Text = arrLang("frmInternet_018")
                ' Forced to 0 so that a later save writes manual mode. For example, EnableDHCP 1
                ' with an empty DhcpIPAddress lands here and is stored as 0.
                EnableDHCP = 0
            End If

            regKey.Flush()
            regKey.Close()
        End If

        'Assign the configured network settings to the labels
        arrLabelIPtxt(0).Text = GetAddressPart(ManualIP(0), 1).Trim
        ' Parts 1 to 4 of element 0 of each address fill the four labels of its row, trimmed.
        arrLabelIPtxt(1).Text = GetAddressPart(ManualIP(0), 2).Trim
        arrLabelIPtxt(2).Text = GetAddressPart(ManualIP(0), 3).Trim
        arrLabelIPtxt(3).Text = GetAddressPart(ManualIP(0), 4).Trim
        arrLabelIPtxt(4).Text = GetAddressPart(ManualSubnetMask(0), 1).Trim
        arrLabelIPtxt(5).Text = GetAddressPart(ManualSubnetMask(0), 2).Trim
        arrLabelIPtxt(6).Text = GetAddressPart(ManualSubnetMask(0), 3).Trim
        arrLabelIPtxt(7).Text = GetAddressPart(ManualSubnetMask(0), 4).Trim
        arrLabelIPtxt(8).Text = GetAddressPart(ManualDefaultGateway(0), 1).Trim
        arrLabelIPtxt(9).Text = GetAddressPart(ManualDefaultGateway(0), 2).Trim
        arrLabelIPtxt(10).Text = GetAddressPart(ManualDefaultGateway(0), 3).Trim
        arrLabelIPtxt(11).Text = GetAddressPart(ManualDefaultGateway(0), 4).Trim

        ' Filling the labels is not an edit, so saving stays off until something changes.
        btnSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Writes the edited octets and the DHCP mode to the registry and the Modbus fields to the
    ''' database, then clears the change markers.
    ''' </summary>
    Private Sub SaveNetworkSettings()
        ' Build the IPs registry strings and write them.
        Dim SaveManualIP(0) As String '1 posicio
        Dim SaveManualSubnetMask(0) As String
        Dim SaveManualDefaultGateway(0) As String
        Dim i As Integer

        ' Example: labels 0-3 holding 192, 168, 1 and 10 yield 192.168.1.10.
        SaveManualIP(0) = arrLabelIPtxt(0).Text.Trim & "." & arrLabelIPtxt(1).Text.Trim & "." & arrLabelIPtxt(2).Text.Trim & "." & arrLabelIPtxt(3).Text.Trim
        SaveManualSubnetMask(0) = arrLabelIPtxt(4).Text.Trim & "." & arrLabelIPtxt(5).Text.Trim & "." & arrLabelIPtxt(6).Text.Trim & "." & arrLabelIPtxt(7).Text.Trim
        SaveManualDefaultGateway(0) = arrLabelIPtxt(8).Text.Trim & "." & arrLabelIPtxt(9).Text.Trim & "." & arrLabelIPtxt(10).Text.Trim & "." & arrLabelIPtxt(11).Text.Trim

        ' An entry is written only when the value read at load was non-empty, and in the kind
        ' already stored: the array for a MultiString, otherwise plain text. CheckInernetSettings
        ' creates all three entries when they are missing, so each one has a kind here.
        If ManualIP(0) <> "" Then
            If regKey.GetValueKind("IpAddress") = RegistryValueKind.MultiString Then
                regKey.SetValue("IpAddress", SaveManualIP)
            Else
                regKey.SetValue("IpAddress", SaveManualIP(0))
            End If
        End If
        If ManualSubnetMask(0) <> "" Then
            If regKey.GetValueKind("Subnetmask") = RegistryValueKind.MultiString Then
                regKey.SetValue("Subnetmask", SaveManualSubnetMask)
            Else
                regKey.SetValue("Subnetmask", SaveManualSubnetMask(0))
            End If
        End If
        If ManualDefaultGateway(0) <> "" Then
            If regKey.GetValueKind("DefaultGateway") = RegistryValueKind.MultiString Then
                regKey.SetValue("DefaultGateway", SaveManualDefaultGateway)
            Else
                regKey.SetValue("DefaultGateway", SaveManualDefaultGateway(0))
            End If
        End If

        ' An Integer is stored as a DWORD value holding whichever mode the button last chose.
        regKey.SetValue("EnableDHCP", EnableDHCP)

        regKey.Flush()
        regKey.Close()

        ' The global Modbus values take the label text before being stored in Settings row
        ' SET_ID=1.
        intTCPModbusPort = arrLabelBUSPorttxt.Text
        intModbusAddr = arrLabelBUSAddrtxt.Text

        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_MODBUS_PORT", intTCPModbusPort.ToString, "SET_ID=1")
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_MODBUS_ADDR", intModbusAddr.ToString, "SET_ID=1")

        ' Black replaces the red edit marks on every octet and on both Modbus fields.
        For i = 0 To arrLabelIPtxt.Length - 1
            arrLabelIPtxt(i).ForeColor = Color.Black
        Next
        arrLabelBUSPorttxt.ForeColor = Color.Black
        arrLabelBUSAddrtxt.ForeColor = Color.Black

        bolRestartRequired = True
        bolModified = False
        btnSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Acts only when something has changed; after saving it confirms and enables the button that
    ''' offers a reboot.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If bolModified Then
            SaveNetworkSettings()
            MyMsgBox(cDecisionIco.EXCLAMATION, StatusBar.Text, arrLang("frmInternet_010"))
            ' The renew button starts disabled in CreateForm and becomes usable only here, after a
            ' save.
            btnDHCPrenew.Disabled = False
            btnDHCPrenew.Enabled = True
        End If
    End Sub

#Region "Personalitzacio de la pantalla"

    ''' <summary>
    ''' Builds every control in code: the DHCP row at y=170, three rows of four octet fields from
    ''' y=220, the Modbus box over the summary panel, and the bottom bar at y=380.
    ''' </summary>
    Private Sub CreateForm()
        Me.SuspendLayout()

        lblDHCPmode = New mStretchPictbox()
        lblDHCPmode.MainFont = FontLabel
        lblDHCPmode.Location = New Point(70, 170)
        lblDHCPmode.Name = "lblDHCPmode"
        lblDHCPmode.Size = New Size(300, 50)
        lblDHCPmode.MainText = arrLang("frmInternet_013")
        lblDHCPmode.TextAlign = mStretchPictbox.TextAlignType.MiddleLeft
        lblDHCPmode.Visible = True
        lblDHCPmode.Image = clsResources.getBitmap("field_252x50")
        Me.Controls.Add(lblDHCPmode)

        btnDHCPmode = New clsButton
        btnDHCPmode.Name = "btnSelectCsv"
        btnDHCPmode.Location = New Point(370, 170)
        btnDHCPmode.Size = New Size(100, 50)
        btnDHCPmode.Text = arrLang("frmInternet_012")
        btnDHCPmode.Font = FontFromLogFont(Font_28px_normal)
        btnDHCPmode.IMG_Active = clsResources.getBitmap("btn_110x50_Down")
        btnDHCPmode.IMG_Normal = clsResources.getBitmap("btn_110x50_Up")
        btnDHCPmode.IMG_Disabled = clsResources.getBitmap("btn_110x50_Disabled")
        btnDHCPmode.Active = False
        btnDHCPmode.Disabled = False
        btnDHCPmode.Enabled = True
        btnDHCPmode.Monostable = False
        AddHandler btnDHCPmode.Click, AddressOf btnDHCPmode_Click
        Me.Controls.Add(btnDHCPmode)

        btnDHCPrenew = New clsButton
        btnDHCPrenew.Name = "btnSelectCsv"
        btnDHCPrenew.Location = New Point(470, 170)
        btnDHCPrenew.Size = New Size(100, 50)
        btnDHCPrenew.Text = arrLang("frmInternet_012")
        btnDHCPrenew.Font = FontFromLogFont(Font_28px_normal)
        btnDHCPrenew.IMG_Active = clsResources.getBitmap("btn_110x50_Down")
        btnDHCPrenew.IMG_Normal = clsResources.getBitmap("btn_110x50_Up")
        btnDHCPrenew.IMG_Disabled = clsResources.getBitmap("btn_110x50_Disabled")
        btnDHCPrenew.Active = False
        ' Stays unusable until SaveButton_Click enables it.
        btnDHCPrenew.Disabled = True
        btnDHCPrenew.Enabled = False
        AddHandler btnDHCPrenew.Click, AddressOf btnDHCPrenew_Click
        Me.Controls.Add(btnDHCPrenew)

        'Boto sortir
        Dim btnClose As mGraphicButton
        btnClose = New mGraphicButton()
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        ' Bottom bar layout: close at x=0 and save at x=50, then help, snapshot, scroll down and
        ' scroll up at 440 to 590, each 50 wide.
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf FormClose

        'Boto guardar
        btnSave = New mGraphicButton()
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New Point(50, 380)
        btnSave.Size = New Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        btnSave.Enabled = False
        AddHandler btnSave.Click, AddressOf SaveButton_Click
        Me.Controls.Add(btnSave)

        'Boto pujar
        Dim btnscrollUP As mGraphicButton
        btnscrollUP = New mGraphicButton()
        btnscrollUP.Name = "btnScrollUp"
        btnscrollUP.Text = ""
        btnscrollUP.Location = New Point(590, 380)
        btnscrollUP.Size = New Size(50, 50)
        btnscrollUP.PlacementType = PlacementType.ONLY_ICO
        btnscrollUP.IcoFilePath = "ico_46x46_up"
        btnscrollUP.GreyedIcoFilePath = "ico_46x46_up_OFF"
        ' The scroll buttons get no Click handler and stay disabled.
        btnscrollUP.Enabled = False
        Me.Controls.Add(btnscrollUP)

        'Boto baixar
        Dim btnscrollDOWN As mGraphicButton
        btnscrollDOWN = New mGraphicButton()
        btnscrollDOWN.Name = "btnScrollDown"
        btnscrollDOWN.Text = ""
        btnscrollDOWN.Location = New Point(540, 380)
        btnscrollDOWN.Size = New Size(50, 50)
        btnscrollDOWN.PlacementType = PlacementType.ONLY_ICO
        btnscrollDOWN.IcoFilePath = "ico_46x46_down"
        btnscrollDOWN.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnscrollDOWN.Enabled = False
        Me.Controls.Add(btnscrollDOWN)

        'Boto captura
        Dim btnSnapShot As mGraphicButton
        btnSnapShot = New mGraphicButton()
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(490, 380)
        btnSnapShot.Size = New Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        'Boto ajuda
        Dim btnHelpShow As mGraphicButton
        btnHelpShow = New mGraphicButton()
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(440, 380)
        btnHelpShow.Size = New Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelpShow)

        'Barra d'estat
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        ' A margin of 110 starts the text past the close and save buttons, which cover x 0 to 100
        ' of this bar.
        lblInfo.TextMarginLeft = 110
        lblInfo.TextMarginTop = 3
        lblInfo.Size = New Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_2_4")
        lblInfo.BringToFront()
        Me.Controls.Add(lblInfo)

        ' Labels displaying ip values
        Dim field_Image As Drawing.Image = clsResources.getBitmap("frm_DateTime_lblDay")
        ' Replaced here, after lblDHCPmode was built, so only the later captions use this font.
        FontLabel = FontFromLogFont(Font_24px_normal)
        Dim y As Integer
        Dim x As Integer

        For y = 0 To 2
            For x = 0 To 3
                ' Index y*4+x maps row y (0 IP, 1 mask, 2 gateway) and column x onto the flat
                ' arrays. For example, y=1 and x=2 give index 6, the mask's third octet, placed at
                ' (470, 270) beside lblSubnetMask.
                arrLabelIP(y * 4 + x) = New clsLabel2()
                arrLabelIP(y * 4 + x).BeepON = True
                arrLabelIP(y * 4 + x).Size = New Size(50, 50)
                arrLabelIP(y * 4 + x).Location = New Point(370 + 50 * x, 220 + 50 * y)
                arrLabelIP(y * 4 + x).Font = FontFromLogFont(Font_14px_bold)
                arrLabelIP(y * 4 + x).Enabled = True
                arrLabelIP(y * 4 + x).TextAlign = clsLabel2.TextAlignType.MiddleCenter
                arrLabelIP(y * 4 + x).TextMarginLeft = 3
                arrLabelIP(y * 4 + x).Name = "arrLabelIP" & y.ToString
                arrLabelIP(y * 4 + x).Text = ""
                arrLabelIP(y * 4 + x).BackgroundImg = field_Image
                Me.Controls.Add(arrLabelIP(y * 4 + x))

                arrLabelIPtxt(y * 4 + x) = New clsLabel2()
                arrLabelIPtxt(y * 4 + x).BeepON = True
                arrLabelIPtxt(y * 4 + x).Size = New Size(40, 40)
                ' The 40x40 text label sits 5 pixels inside its 50x50 frame, and it is the control
                ' that takes clicks.
                arrLabelIPtxt(y * 4 + x).Location = New Point(5, 5)
                arrLabelIPtxt(y * 4 + x).Font = FontFromLogFont(Font_14px_bold)
                arrLabelIPtxt(y * 4 + x).Enabled = True
                arrLabelIPtxt(y * 4 + x).TextMarginRight = 3
                arrLabelIPtxt(y * 4 + x).Name = "arrLabelIPtxt" & y.ToString
                ' Placeholder text, replaced by CheckInernetSettings during construction.
                arrLabelIPtxt(y * 4 + x).Text = "s" & (y * 4 + x).ToString
                arrLabelIPtxt(y * 4 + x).TextAlign = clsLabel2.TextAlignType.MiddleCenter
                AddHandler arrLabelIPtxt(y * 4 + x).Click, AddressOf LabelIP_Click
                arrLabelIP(y * 4 + x).Controls.Add(arrLabelIPtxt(y * 4 + x)) 'Aqui posem l'onClick de la IP
            Next
        Next

        ' Text per IP
        lblIP = New mStretchPictbox()
        lblIP.Name = "lblIP"
        lblIP.MainText = "lblIP"
        lblIP.MainFont = FontLabel
        lblIP.MainText = arrLang("frmInternet_001")
        lblIP.TextAlign = mStretchPictbox.TextAlignType.MiddleLeft
        lblIP.Size = New Size(300, 50)
        ' Captions at y 220, 270 and 320 line up with the three octet rows.
        lblIP.Location = New Point(70, 220)
        lblIP.Image = clsResources.getBitmap("field_252x50")
        AddHandler lblIP.Click, AddressOf Label_IP
        Me.Controls.Add(lblIP)

        ' Text per SubnetMask
        lblSubnetMask = New mStretchPictbox()
        lblSubnetMask.Name = "lblSubnetMask"
        lblSubnetMask.MainText = "lblSubnetMask"
        lblSubnetMask.MainFont = FontLabel
        lblSubnetMask.MainText = arrLang("frmInternet_002")
        lblSubnetMask.TextAlign = mStretchPictbox.TextAlignType.MiddleLeft
        lblSubnetMask.Size = New Size(300, 50)
        lblSubnetMask.Location = New Point(70, 270)
        lblSubnetMask.Image = clsResources.getBitmap("field_252x50")
        AddHandler lblSubnetMask.Click, AddressOf Label_Subnet
        Me.Controls.Add(lblSubnetMask)

        ' Text per Default Gateway
        lblGateway = New mStretchPictbox()
        lblGateway.Name = "lblGateway"
        lblGateway.MainText = "lblGateway"
        lblGateway.MainFont = FontLabel
        lblGateway.MainText = arrLang("frmInternet_003")
        lblGateway.TextAlign = mStretchPictbox.TextAlignType.MiddleLeft
        lblGateway.Size = New Size(300, 50)
        lblGateway.Location = New Point(70, 320)
        lblGateway.Image = clsResources.getBitmap("field_252x50")
        AddHandler lblGateway.Click, AddressOf Label_Gateway
        Me.Controls.Add(lblGateway)

        ' Text per titol de configurar opcions al router
        lblNetworkSettings = New mStretchPictbox()
        lblNetworkSettings.Name = "lblNetworkSettings"
        lblNetworkSettings.MainText = "lblNetworkSettings"
        lblNetworkSettings.MainFont = FontLabel
        lblNetworkSettings.TextAlign = mStretchPictbox.TextAlignType.MiddleLeft
        ' The 500x150 summary panel spans x 70 to 570 and y 20 to 170; LoadDescriptions writes its
        ' three lines.
        lblNetworkSettings.Size = New Size(500, 150)
        lblNetworkSettings.Location = New Point(70, 20)
        lblNetworkSettings.Image = clsResources.getBitmap("field_252x50")
        AddHandler lblNetworkSettings.Click, AddressOf Label_NetworkSettings
        Me.Controls.Add(lblNetworkSettings)

        ' Camps modbus
        arrLabelBUS = New clsLabel2()
        arrLabelBUS.BeepON = True
        arrLabelBUS.Size = New Size(216, 130)
        ' At (345, 28) the 216x130 Modbus box lies inside the summary panel, which is why it is
        ' brought to the front.
        arrLabelBUS.Location = New Point(345, 28)
        arrLabelBUS.Font = FontFromLogFont(Font_14px_bold)
        arrLabelBUS.Enabled = True
        arrLabelBUS.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        arrLabelBUS.TextMarginLeft = 3
        arrLabelBUS.Name = "arrlabelBUS"
        arrLabelBUS.Text = ""
        arrLabelBUS.BackgroundImg = clsResources.getBitmap("field_216x130_image")

        arrLabelBUS.BringToFront()
        Me.Controls.Add(arrLabelBUS)
        arrLabelBUS.BringToFront()

        arrLabelBUSPorttxt = New clsLabel2()
        arrLabelBUSPorttxt.BeepON = True

        arrLabelBUSPorttxt.Size = New Size(96, 26)
        arrLabelBUSPorttxt.Location = New Point(111, 60)
        arrLabelBUSPorttxt.Font = FontFromLogFont(Font_14px_bold)
        arrLabelBUSPorttxt.Enabled = True
        arrLabelBUSPorttxt.TextMarginRight = 3
        arrLabelBUSPorttxt.Name = "arrLabelBUSporttxt"
        ' Default text, replaced from intTCPModbusPort by LoadDescriptions.
        arrLabelBUSPorttxt.Text = "500"
        arrLabelBUSPorttxt.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        AddHandler arrLabelBUSPorttxt.Click, AddressOf LabelBUSPort_Click
        arrLabelBUS.Controls.Add(arrLabelBUSPorttxt)

        arrLabelBUSAddrtxt = New clsLabel2()
        arrLabelBUSAddrtxt.BeepON = True

        arrLabelBUSAddrtxt.Size = New Size(96, 26)
        arrLabelBUSAddrtxt.Location = New Point(111, 95)
        arrLabelBUSAddrtxt.Font = FontFromLogFont(Font_14px_bold)
        arrLabelBUSAddrtxt.Enabled = True
        arrLabelBUSAddrtxt.TextMarginRight = 3
        arrLabelBUSAddrtxt.Name = "arrLabelBUSAddrtxt"
        arrLabelBUSAddrtxt.Text = "0"
        arrLabelBUSAddrtxt.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        AddHandler arrLabelBUSAddrtxt.Click, AddressOf LabelBUSAddr_Click
        arrLabelBUS.Controls.Add(arrLabelBUSAddrtxt)

        LabelMODBUStxt = New clsLabel2()
        LabelMODBUStxt.BeepON = True

        LabelMODBUStxt.Size = New Size(216, 32)
        LabelMODBUStxt.Location = New Point(0, 5)
        LabelMODBUStxt.Font = FontFromLogFont(Font_24px_bold)
        LabelMODBUStxt.Enabled = True
        LabelMODBUStxt.TextMarginRight = 3
        LabelMODBUStxt.Name = "LabelMODBUStxt"
        LabelMODBUStxt.Text = "Modbus settings"
        LabelMODBUStxt.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        arrLabelBUS.Controls.Add(LabelMODBUStxt)

        LabelMODBUSAddrtxt = New clsLabel2()
        LabelMODBUSAddrtxt.BeepON = True

        LabelMODBUSAddrtxt.Size = New Size(96, 26)
        LabelMODBUSAddrtxt.Location = New Point(5, 95)
        LabelMODBUSAddrtxt.Font = FontFromLogFont(Font_18px_bold)
        LabelMODBUSAddrtxt.Enabled = True
        LabelMODBUSAddrtxt.TextMarginRight = 3
        LabelMODBUSAddrtxt.Name = "LabelMODBUSAddrtxt"
        LabelMODBUSAddrtxt.Text = "Address"
        LabelMODBUSAddrtxt.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        arrLabelBUS.Controls.Add(LabelMODBUSAddrtxt)

        LabelMODBUSPorttxt = New clsLabel2()
        LabelMODBUSPorttxt.BeepON = True

        LabelMODBUSPorttxt.Size = New Size(96, 26)
        LabelMODBUSPorttxt.Location = New Point(5, 60)
        LabelMODBUSPorttxt.Font = FontFromLogFont(Font_18px_bold)
        LabelMODBUSPorttxt.Enabled = True
        LabelMODBUSPorttxt.TextMarginRight = 3
        LabelMODBUSPorttxt.Name = "LabelMODBUSPorttxt"
        LabelMODBUSPorttxt.Text = "Port"
        LabelMODBUSPorttxt.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        arrLabelBUS.Controls.Add(LabelMODBUSPorttxt)

        arrLabelBUS.BringToFront()
        arrLabelBUSPorttxt.BringToFront()
        arrLabelBUSAddrtxt.BringToFront()
        arrLabelBUSAddrtxt.BringToFront()

        ' End Camps modbus
    End Sub
#End Region

    ''' <summary>
    ''' Fills the summary with the leased Dhcp values when EnableDHCP is 1, otherwise with element 0
    ''' of the manual values. It runs only from the constructor, so later edits and saves do not
    ''' refresh it.
    ''' </summary>
    Private Sub LoadDescriptions()
        If EnableDHCP = 1 Then
            lblNetworkSettings.MainText = arrLang("frmInternet_001") & ": " & DhcpIPAddress & vbCrLf & arrLang("frmInternet_002") & ": " & DhcpSubnetMask & vbCrLf & arrLang("frmInternet_003") & ": " & DhcpDefaultGateway
        Else
            lblNetworkSettings.MainText = arrLang("frmInternet_001") & ": " & ManualIP(0) & vbCrLf & arrLang("frmInternet_002") & ": " & ManualSubnetMask(0) & vbCrLf & arrLang("frmInternet_003") & ": " & ManualDefaultGateway(0)
        End If
        ' The Modbus labels take the current globals, overwriting the CreateForm defaults.
        arrLabelBUSPorttxt.Text = intTCPModbusPort
        arrLabelBUSAddrtxt.Text = intModbusAddr

        StatusBar.Text = arrLang("frmInternet_000")
    End Sub

#Region "Labels click & moviments"

    ''' <summary>
    ''' The four caption handlers only put a help text for the tapped caption into the bottom bar.
    ''' </summary>
    Private Sub Label_NetworkSettings(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim evSender As mStretchPictbox = CType(sender, mStretchPictbox)
        lblInfo.Text = arrLang("frmInternet_017")
    End Sub

    Private Sub Label_IP(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim evSender As mStretchPictbox = CType(sender, mStretchPictbox)
        lblInfo.Text = arrLang("frmInternet_014")
    End Sub

    Private Sub Label_Gateway(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim evSender As mStretchPictbox = CType(sender, mStretchPictbox)
        lblInfo.Text = arrLang("frmInternet_016")
    End Sub

    Private Sub Label_Subnet(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim evSender As mStretchPictbox = CType(sender, mStretchPictbox)
        lblInfo.Text = arrLang("frmInternet_015")
    End Sub

    ''' <summary>
    ''' Shared by all twelve octet labels: it opens the numeric keypad limited to 0-255, and a
    ''' result that differs from the old text enables saving and marks the label red.
    ''' </summary>
    Private Sub LabelIP_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Numres As NumKbdResult
        Dim evSender As clsLabel2 = CType(sender, clsLabel2)

        Dim PreviousValue As String = evSender.Text

        Numres = frmKeybordNum.EditNumber(evSender.Text, 0, 255, "", "", "##0", False, False, "")
        evSender.Text = Numres.ToString

        ' Re-entering the same value leaves the label unmarked and saving unchanged.
        If evSender.Text.Trim <> PreviousValue Then
            bolModified = True
            btnSave.Enabled = True
            evSender.ForeColor = Color.Red
        End If
    End Sub

    Private Sub LabelBUSPort_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Numres As NumKbdResult
        Dim evSender As clsLabel2 = CType(sender, clsLabel2)

        Dim PreviousValue As String = evSender.Text

        ' The port accepts 0 to 9000.
        Numres = frmKeybordNum.EditNumber(evSender.Text, 0, 9000, "", "", "##0", False, False, "")
        evSender.Text = Numres.ToString

        If evSender.Text.Trim <> PreviousValue Then
            bolModified = True
            btnSave.Enabled = True
            evSender.ForeColor = Color.Red
        End If
    End Sub

    Private Sub LabelBUSAddr_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Numres As NumKbdResult
        Dim evSender As clsLabel2 = CType(sender, clsLabel2)

        Dim PreviousValue As String = evSender.Text

        ' The Modbus address uses the same 0-255 range as an octet.
        Numres = frmKeybordNum.EditNumber(evSender.Text, 0, 255, "", "", "##0", False, False, "")
        evSender.Text = Numres.ToString

        If evSender.Text.Trim <> PreviousValue Then
            bolModified = True
            btnSave.Enabled = True
            evSender.ForeColor = Color.Red
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Asks for confirmation and reboots on Yes, while No and Cancel leave everything as it is. The
    ''' answer is read from YesNoCancel after the dialog has closed.
    ''' </summary>
    Private Sub btnDHCPrenew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim OnDecisionWindow As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, StatusBar.Text, arrLang("frmInternet_009"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        OnDecisionWindow.ShowDialog()
        OnDecisionWindow.Dispose()
        Select Case YesNoCancel
            Case Constans.Answer.YES
                Reboot()
            Case Constans.Answer.NO
            Case Constans.Answer.CANCEL
        End Select
    End Sub

    Private Sub btnDHCPmode_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ignores clicks until the constructor has set bolFormLoaded.
        If bolFormLoaded = False Then Exit Sub
        ' Active False switches to manual, with the octets editable and EnableDHCP 0; Active True
        ' switches to automatic, with the octets greyed and EnableDHCP 1. The registry changes
        ' only when SaveNetworkSettings runs.
        If btnDHCPmode.Active = False Then
            ' changes to MANUAL IP assignation
            IPedition(True)
            EnableDHCP = 0
            btnDHCPmode.Text = arrLang("frmInternet_018")
        Else
            ' changes to AUTOMATIC IP assignation
            IPedition(False)
            EnableDHCP = 1
            btnDHCPmode.Text = arrLang("frmIRinfo_005")
        End If
        bolModified = True
        btnSave.Enabled = True
        btnDHCPmode.ForeColor = Color.Red
    End Sub

    ''' <summary>
    ''' True enables the twelve octets in black, and False disables and greys them along with the
    ''' three captions. Enabling also clears any red edit marks.
    ''' </summary>
    Private Sub IPedition(ByVal value As Boolean)
        Dim i As Integer
        If value = True Then
            For i = 0 To 11
                arrLabelIPtxt(i).Enabled = True
                arrLabelIP(i).Enabled = True
                arrLabelIPtxt(i).ForeColor = Color.Black
            Next

            lblIP.MainForeColor = Color.Black
            lblSubnetMask.MainForeColor = Color.Black
            lblGateway.MainForeColor = Color.Black

        Else
            For i = 0 To 11
                arrLabelIPtxt(i).Enabled = False
                arrLabelIP(i).Enabled = False
                arrLabelIPtxt(i).ForeColor = Color.Gray
            Next

            lblIP.MainForeColor = Color.Gray
            lblSubnetMask.MainForeColor = Color.Gray
            lblGateway.MainForeColor = Color.Gray
        End If
    End Sub

#Region "Botonera comuna"

    ''' <summary>
    ''' Button captures go to the device target, while the Snapshot key in frmMain_KeyDown uses the
    ''' pendrive target.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' With unsaved edits, Yes saves, No discards and Cancel aborts the close. A pending restart
    ''' then prompts for a reboot before the status bar is reset and the form closes.
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        If bolModified Then
            Dim OnDecisionWindow As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, StatusBar.Text, arrLang("frmInternet_008"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            OnDecisionWindow.ShowDialog()
            OnDecisionWindow.Dispose()
            Select Case YesNoCancel
                Case Constans.Answer.YES
                    SaveNetworkSettings()
                Case Constans.Answer.NO
                    ' No also drops the restart request from an earlier save. For example, saving,
                    ' editing again, closing and answering No gives no reboot prompt.
                    bolRestartRequired = False
                Case Constans.Answer.CANCEL
                    ' Cancel returns with the form still open and the edits intact.
                    Exit Sub
            End Select
        End If
        If bolRestartRequired Then
            Dim OnDecisionWindow As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.EXCLAMATION, StatusBar.Text, arrLang("frmInternet_011"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            OnDecisionWindow.ShowDialog()
            OnDecisionWindow.Dispose()
            Select Case YesNoCancel
                Case Constans.Answer.YES
                    Reboot()
                Case Constans.Answer.NO
            End Select
        End If

        ' Restores the shared status bar before closing.
        StatusBar.ShowQuickMenuIco()
        StatusBar.Text = ""
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hides Form.ShowDialog so that the status-bar title is set and the form is kept on top before
    ''' it is shown modally.
    ''' </summary>
    Public Overloads Sub ShowDialog(Optional ByVal bolEditDateTime As Boolean = False)
        StatusBar.Text = arrLang("mMenuStr_147")
        TopMost = True
        MyBase.ShowDialog()
    End Sub

#End Region

    ''' <summary>
    ''' The order matters: the controls come first, then the registry read that fills them, then the
    ''' summary, and only then is bolFormLoaded set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)

        ' Lets frmMain_KeyDown see key presses before the focused control.
        Me.KeyPreview = True

        CreateForm()
        CheckInernetSettings() 'Demanem els camps netejos valors de device
        LoadDescriptions() 'Carreguem les descripcions dels camps en pantalla
        bolFormLoaded = True
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub
End Class
