' Sends fixed-size command frames over one serial port to devices picked by byte writes to an ISA
' I/O port, and watches a hardware interrupt for switch-off requests. Each public command method
' builds a byte frame and wraps it in an Order with its expected answer length and route. It
' enqueues the Order under the queue's SyncRoot lock, then either returns at once or polls
' orderServed until the serving thread releases it. ServeOrders, on a thread the constructor
' starts, takes orders one at a time, selects the route, writes the frame and collects exactly
' answerLength bytes. The reply goes to the waiting caller through arrReply and to an optional
' callback on the thread pool. A second thread waits on the interrupt and puts its own polling
' orders into the same queue; both threads loop until bolStopThreads is set.
Option Explicit On
Imports System.IO.Ports
Imports System.Threading
Imports System.Runtime.InteropServices


''' <summary>
''' PortRS is Shared, but the queue and both threads belong to each instance, so every instance's
''' ServeOrders writes to whichever port the most recent constructor created.
''' </summary>
Public Class clsCom
    ''' <summary>
    ''' The constructor opens this fixed port name; no caller can pass another one.
    ''' </summary>
    Private Const PORT_NAME = "COM2"
    Public Shared comError As Boolean
    Private Shared intCpuError As Integer
    ''' <summary>
    ''' WithEvents is what lets RS_Error handle this port's ErrorReceived event; being Shared, it is
    ''' replaced by each new instance.
    ''' </summary>
    Private Shared WithEvents PortRS As SerialPort
    ''' <summary>
    ''' One queued request and its outcome. Callers fill arrOrder, answerLength, route and
    ''' doAfterReception before enqueueing; ServeOrders fills arrReply and sets orderServed, the
    ''' only completion signal callers poll.
    ''' </summary>
    Private Class Order
        ''' <summary>
        ''' Sent byte for byte as stored; the array length is the frame length, so zero bytes left
        ''' unassigned in a Dim'd array are sent too.
        ''' </summary>
        Public arrOrder As Byte()
        ''' <summary>
        ''' Set only when exactly answerLength bytes arrived; it stays Nothing after two timeouts or
        ''' an exception, which is how every caller detects failure.
        ''' </summary>
        Public arrReply As Byte()
        ''' <summary>
        ''' Exact count ServeOrders waits for: a shorter answer ends in a timeout, and surplus bytes
        ''' are dropped before the next send. It must fit the 512-byte receive buffer.
        ''' </summary>
        Public answerLength As Integer
        ''' <summary>
        ''' Selected by SelectRoute right before this order's frame is written.
        ''' </summary>
        Public route As TRANSMISSION_ROUTE
        ''' <summary>
        ''' Queued on the thread pool with the reply on success, or with Nothing once both attempts
        ''' fail; it is not invoked when ServeOrders catches an exception.
        ''' </summary>
        Public doAfterReception As WaitCallback
        ''' <summary>
        ''' Becomes True in every outcome (success, two timeouts or an exception), so a polling loop
        ''' ends once ServeOrders has reached the order.
        ''' </summary>
        Public orderServed As Boolean
    End Class

    Public Enum Work_Phase
        NoMaster
        Heating
        Ventilation
        Measurements
        BeforeStandby
        Standby
    End Enum

    Public Enum Heater_Mode
        HNoMaster
        H0
        H50
        HKeepT0
        HKeepT1
        HKeepT2
        HKeepTx
    End Enum


    ''' <summary>
    ''' Codes passed as the zeroing type to makeZeroing and SensM_ZeroSensors; makeZeroing also
    ''' sends the code and its bitwise complement to the CPU.
    ''' </summary>
    Public Enum ZeroingCodes As Byte ' Strona 16: Sensor Multi Flags
        Pdif = 18
        ''' <summary>
        ''' &amp;H1FS is a Short literal of 31; it and the other literals are narrowed to the Byte
        ''' base type.
        ''' </summary>
        PFlow = &H1FS
        FULL_O2_PDIFF = &H40s
        FULL_O2 = &H41s
        FULL = &H42s
        ''' <summary>
        ''' The last three members are aliases carrying the values of FULL_O2_PDIFF and FULL_O2, so
        ''' Select Case and equality tests cannot tell an alias from its target.
        ''' </summary>
        SensorsZeroingBestMethod = FULL_O2_PDIFF
        SensorsZeroingAverage = FULL_O2
        Valve1 = FULL_O2
    End Enum
#Region "old enums"
    ''' <summary>
    ''' Member order gives the values 0 to 7, and SelectRoute builds its port writes from the bits
    ''' of that value. Reordering the members changes which device each name reaches.
    ''' </summary>
    Public Enum TRANSMISSION_ROUTE As Byte
        CS0_CrossPC104
        CS1_CT_DIO
        CS2_CT_ANO
        CS3_IR_CPU
        CS4_Vacat_1
        CS5_GS_NDR
        CS6_GS_PDR
        CS7_GS_PVH
    End Enum

    ''' <summary>
    ''' Implicit members count 0 to 7; the later members carry explicit codes with gaps between
    ''' them.
    ''' </summary>
    Public Enum MemType As Byte
        XDATA
        XRAM
        DATA
        Flash_Data
        pamiec_programu
        Data4PC104
        SpecialResults
        ZmienneDoSkrosnej
        SettingsFromPC104 = 11
        WorkArea = 18
        Zmienne2 = 20
        SPIModuleData = 27
        ServiceArea = 28
    End Enum

    ''' <summary>
    ''' TNTC0, PressAbs and FinalRes share the value 2, so GSS_ReadMemory and GSS_WriteMemory send
    ''' the same memory byte for all three.
    ''' </summary>
    Public Enum DryerMemoType As Byte
        RAM = 0
        Settings = 1
        TNTC0 = 2
        PressAbs = 2
        FinalRes = 2
        ResBuf0AVR = 3
        GGGx = 4
        ResBuf0 = 5
        FanRPM = 6
        EEPROM = 16
        MMA7455 = 17
    End Enum

    ''' <summary>
    ''' Same codes as MemType up to 7. After DataCzas = 10 the implicit members go on at 11 for
    ''' SettingsFromPC104 and 12 for FinalRes. CPU_IR_ReadMem and the CPU save commands send the
    ''' value as their memory byte.
    ''' </summary>
    Public Enum CPU_MemType As Byte
        XDATA
        XRAM
        DATA
        Flash_Data
        pamiec_programu
        Data4PC104
        SpecialResults
        ZmienneDoSkrosnej
        DataCzas = 10
        SettingsFromPC104
        FinalRes
        WorkArea = 18
        Zmienne2 = 20
        SPIModuleData = 27
        ServiceArea = 28
    End Enum

    ''' <summary>
    ''' Every device uses the same three values 0, 1 and 2, so a DryerMode value carries no device;
    ''' the destination route passed to GSS_SetMode decides which device receives it.
    ''' </summary>
    Public Enum DryerMode As Byte
        PDR_StartUp = 0
        PDR_Manual = 1
        PDR_Standby = 2
        NDR_StartUp = 0
        NDR_Manual = 1
        NDR_Standby = 2
        PVH_StartUp = 0
        PVH_Manual = 1
        PVH_Standby = 2
        DIO_Startup = 0
        DIO_Manual = 1
        DIO_Standby = 2
    End Enum

    ''' <summary>
    ''' Sent as the memory selector of ReadMemory_EE. Implicit members run 0 to 5, then 16 to 18
    ''' after uP_6Regs = 16, with FlashRangesTable set apart at 33.
    ''' </summary>
    Public Enum Sensor_MemType As Byte
        EEPROM
        IXRAM
        CompData
        Termostat
        CRCs
        CRCOKbits
        uP_6Regs = 16
        DTA
        SerialEE
        FlashRangesTable = 33
    End Enum

#End Region
    ''' <summary>
    ''' Sets up the shared port for 115200 baud, 8 data bits, even parity, one stop bit and no
    ''' handshake. It selects CS3_IR_CPU, opens the port, then starts the serving thread and the
    ''' interrupt thread. The queue is created before either thread starts, because ServeOrders
    ''' reads bufOrders on its first pass and the interrupt thread enqueues polls.
    ''' </summary>
    Public Sub New()
        PortRS = New SerialPort()

        PortRS.StopBits = StopBits.One
        PortRS.Parity = Parity.Even
        PortRS.Handshake = Handshake.None
        SetPortProperty(Sub() PortRS.ReceivedBytesThreshold = 4)

        ' Bounds a single Read call. ServeOrders calls Read only when bytes are already waiting,
        ' so its own 120 ms counter decides timeouts.
        PortRS.ReadTimeout = 500

        PortRS.BaudRate = 115200
        SetPortProperty(Sub() PortRS.DiscardNull = False)
        PortRS.DataBits = 8
        PortRS.RtsEnable = False
        PortRS.DtrEnable = False
        PortRS.PortName = PORT_NAME

        intBytesReceived = 0
        ' Non-generic Queue with an initial capacity of 10; it grows as needed, so 10 does not
        ' limit how many orders can be pending.
        bufOrders = New Queue(10)
        ' The route is set before Open; SelectRoute only touches BaudRate on the port, which
        ' SerialPort accepts while the port is closed.
        SelectRoute(TRANSMISSION_ROUTE.CS3_IR_CPU)

        ' Goes to the default ISA address &H2E8 before the port opens; ServeOrders writes the same
        ' value after every frame it sends.
        WriteISA(&H3)

        PortRS.Open()

        sendingThread = New Thread(AddressOf ServeOrders)
        sendingThread.Priority = ThreadPriority.AboveNormal
        ' A foreground thread: the process cannot exit until ServeOrders returns, which happens
        ' only after bolStopThreads is set.
        sendingThread.IsBackground = False
        sendingThread.Start()

        irqThread = New Thread(AddressOf ISA_InitIRQ)
        irqThread.Priority = ThreadPriority.BelowNormal
        ' Also a foreground thread; ISA_InitIRQ likewise loops until bolStopThreads, so it too
        ' keeps the process alive.
        irqThread.IsBackground = False
        irqThread.Start()
        WriteISA(&H4)
    End Sub

    ''' <summary>
    ''' Drops both buffers, then closes and disposes the shared port if it is open. The threads are
    ''' not stopped here. While ServeOrders still runs, each later order fails on the closed port,
    ''' and the exception path releases it with arrReply left Nothing.
    ''' </summary>
    Public Sub ClosePort()
        If PortRS.IsOpen Then
            PortRS.DiscardOutBuffer()
            PortRS.DiscardInBuffer()
            PortRS.Close()
            PortRS.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Raised by SerialPort on its own event thread. It counts each error kind in a separate
    ''' counter and logs the kind; it does not touch the queue or the active order.
    ''' </summary>
    Private Shared Sub RS_Error(sender As Object,
                          e As System.IO.Ports.SerialErrorReceivedEventArgs) _
          Handles PortRS.ErrorReceived
        Select Case e.EventType
            Case SerialError.RXParity
                intParityErrorsCnt += 1
            Case SerialError.Frame
                intFrameErrorsCnt += 1
            Case SerialError.Overrun
                intOverrunErrorsCnt += 1
            Case SerialError.TXFull
                intTXFullErrorsCnt += 1
            Case SerialError.RXOver
                intRXOverErrorsCnt += 1
        End Select
        Debug.WriteLine("RS_Error: " & e.EventType.ToString())
    End Sub

    ''' <summary>
    ''' The order ServeOrders is working on, Nothing between orders; only the serving thread assigns
    ''' it.
    ''' </summary>
    Private activeOrder As Order
    ''' <summary>
    ''' Route last written by SelectRoute.
    ''' </summary>
    Private activeRoute As TRANSMISSION_ROUTE
    ''' <summary>
    ''' Answer bytes collected so far in the current attempt; reset before each send.
    ''' </summary>
    Private intBytesReceived As Integer
    ''' <summary>
    ''' Answer bytes still missing; each Read asks for at most this many.
    ''' </summary>
    Private intBytesToRead As Integer
    ''' <summary>
    ''' Receive buffer of 512 bytes reused by every attempt. Replies are copied out of it before the
    ''' next order, and every answerLength must fit in it.
    ''' </summary>
    Private arrReceivedData(511) As Byte
    ''' <summary>
    ''' Set from outside to end both thread loops. Each loop checks it once per pass, so a wait
    ''' already under way finishes first; for the interrupt thread that can take about one second.
    ''' </summary>
    Public bolStopThreads As Boolean
    Private sendingThread As Thread
    Private irqThread As Thread
    ''' <summary>
    ''' Consecutive failed IR_Settings answers, counted in ServeCPU_IR and reset by the next
    ''' successful answer.
    ''' </summary>
    Private intCpuErrors As Integer
    Public DryerVersion As String

    ''' <summary>
    ''' FIFO of pending Orders. Every Enqueue and the Dequeue hold SyncRoot; the Count test in
    ''' ServeOrders reads it without the lock and only decides whether to try a Dequeue.
    ''' </summary>
    Private bufOrders As Queue

    ''' <summary>
    ''' Loop of the sending thread. Each pass serves at most one order, so frames go out one at a
    ''' time in enqueue order, and arrReceivedData and activeOrder need no further locking. An order
    ''' gets up to two attempts, each waiting about 120 ms in 10 ms steps for the full answer.
    ''' Worked: a device that never answers an order with answerLength 9 releases it after about 2 ×
    ''' 120 ms with arrReply Nothing; its callback, if any, then gets Nothing.
    ''' </summary>
    Private Sub ServeOrders()
        Dim intIteration As Integer
        Dim intWaitCounter As Integer
        Dim arrLocalOrder As Byte()
        Dim arrLocalAnswer As Byte()
        Dim localAnswerLength As Integer

        Do
            If bufOrders.Count > 0 And activeOrder Is Nothing Then
                Try
                    SyncLock bufOrders.SyncRoot
                        ' The non-generic Dequeue returns Object; late binding converts it to
                        ' Order.
                        activeOrder = bufOrders.Dequeue()
                    End SyncLock

                    ' A Nothing entry ends the pass without touching the port.
                    If activeOrder Is Nothing Then
                        Continue Do
                    End If
                    ' The route is reselected for every order, so consecutive orders to different
                    ' devices each switch the selector first.
                    SelectRoute(activeOrder.route)
                    intIteration = 0
                    ' The frame is captured once, so the retry sends the identical bytes.
                    arrLocalOrder = activeOrder.arrOrder
                    activeOrder.orderServed = False

                    Do
                        intWaitCounter = 0
                        ' Counters restart for each attempt, so part of a first answer is never
                        ' merged with the second.
                        intBytesReceived = 0
                        intBytesToRead = activeOrder.answerLength
                        localAnswerLength = intBytesToRead
                        ' Dropping leftover input keeps late or surplus bytes of an earlier
                        ' exchange out of this answer's count.
                        PortRS.DiscardInBuffer()
                        PortRS.DiscardOutBuffer()
                        PortRS.Write(arrLocalOrder, 0, arrLocalOrder.Length)
                        ' Write returns once the driver has the bytes; the 2 ms pause comes
                        ' between that and writing &H3 to the ISA port.
                        Thread.Sleep(2)
                        WriteISA(&H3)
                        While Not activeOrder Is Nothing
                            If PortRS.BytesToRead > 0 Then
                                ' Asks for at most the missing count, so bytes beyond answerLength
                                ' stay in the driver and are dropped at the next send. Worked:
                                ' with answerLength 9, a first Read of 4 bytes leaves
                                ' intBytesReceived at 4 and intBytesToRead at 5 for the next Read.
                                intBytesReceived += PortRS.Read(arrReceivedData, intBytesReceived, intBytesToRead)
                                intBytesToRead = localAnswerLength - intBytesReceived
                                If intBytesReceived = activeOrder.answerLength Then
                                    ' Copied into a fresh array because arrReceivedData is reused
                                    ' by the next order; callers and callbacks keep their own
                                    ' copy.
                                    ReDim arrLocalAnswer(intBytesReceived - 1)
                                    Array.Copy(arrReceivedData, 0, arrLocalAnswer, 0, intBytesReceived)
                                    activeOrder.arrReply = arrLocalAnswer
                                    ' Set before the callback is queued, so a polling caller can
                                    ' resume before the callback runs.
                                    activeOrder.orderServed = True
                                    If Not activeOrder.doAfterReception Is Nothing Then
                                        ' Callbacks run on pool threads, not here, so a callback
                                        ' that enqueues and waits on a new order does not block
                                        ' the serving thread.
                                        ThreadPool.QueueUserWorkItem(activeOrder.doAfterReception, arrLocalAnswer)
                                    End If
                                    WriteISA(&HB)
                                    ' Exit Do leaves the retry loop, not just the wait loop, so an
                                    ' answered first attempt is never repeated.
                                    Exit Do
                                End If
                            End If
                            ' Only these sleeps count toward the wait; 12 passes with no data
                            ' reach 120.
                            Thread.Sleep(10)
                            intWaitCounter += 10
                            If intWaitCounter >= 120 Then
                                WriteISA(&HB)
                                intIteration += 1
                                ' Leaves the wait loop; the retry loop resends the same frame
                                ' until intIteration reaches 2.
                                Exit While
                            End If
                        End While
                    Loop Until intIteration >= 2

                    ' After two timeouts the callback still runs, with Nothing, so callbacks must
                    ' handle a missing reply.
                    If Not activeOrder.doAfterReception Is Nothing Then
                        If Not activeOrder.orderServed Then
                            ThreadPool.QueueUserWorkItem(activeOrder.doAfterReception, Nothing)
                        End If
                    End If

                    ' Final release: the caller's polling loop now reads arrReply, which is still
                    ' Nothing when both attempts failed.
                    activeOrder.orderServed = True
                    activeOrder = Nothing
                    DoEvents()
                    Continue Do
                Catch ex As Exception
                    If Not activeOrder Is Nothing Then
                        activeOrder.orderServed = True
                    End If
                    activeOrder = Nothing
                    WriteISA(&HB)
                    Debug.WriteLine("Exception in clsCom2.ServeOrders(); LoopPart: " & vbCrLf & vbTab & ex.Message)
                End Try
            Else
            End If
            DoEvents()
            Thread.Sleep(10)
        Loop Until bolStopThreads
    End Sub

    ''' <summary>
    ''' Hands one byte to WRITE_PORT_UCHAR at the given I/O address, &amp;H2E8 by default. Being
    ''' Shared, it works without an instance, and the constructor and the serving loop share it.
    ''' </summary>
    Public Shared Sub WriteISA(ByVal bData As Byte, Optional ByVal iAddr As Integer = &H2E8)
        WRITE_PORT_UCHAR(iAddr, bData)
    End Sub

    ''' <summary>
    ''' IRQ line that ISA_InitIRQ maps to a system interrupt.
    ''' </summary>
    Private Const ISA_IRQ As Integer = 6
    Private Const ISA_ADDR As Integer = &H2E8
    ''' <summary>
    ''' Body of the interrupt thread. It asks the kernel for a system interrupt ID for IRQ 6 and
    ''' binds an auto-reset event to it. It then loops: wait up to 1000 ms, poll the PC104 through
    ''' PC104_AW, and acknowledge a real interrupt with InterruptDone. Either the poll or the
    ''' interrupt can set bolWylaczProgram. On exit it disables the interrupt, closes the event and
    ''' releases the ID, also after a failed initialization.
    ''' </summary>
    Public Sub ISA_InitIRQ()
        Dim hEvent As IntPtr = CreateEvent(IntPtr.Zero, False, False, IntPtr.Zero)
        ' The Win32 error codes are kept for inspection only; the one read after
        ' WaitForSingleObject is the only one logged.
        Dim iError As Integer = Marshal.GetLastWin32Error()
        Dim iRes As Integer
        Dim iSyIntID As Integer
        Dim iRet As Boolean
        Dim bytes As Byte()

        Dim dReadBytes As UInt32
        ' KernelIoControl writes the system interrupt ID into iSyIntID; only InterruptInitialize's
        ' result decides whether the loop runs.
        iRes = KernelIoControl(IOCTL_HAL_REQUEST_SYSINTR, ISA_IRQ, 4, iSyIntID, 4, dReadBytes)
        iError = Marshal.GetLastWin32Error()
        iRet = InterruptInitialize(iSyIntID, hEvent, IntPtr.Zero, 0)
        iError = Marshal.GetLastWin32Error()
        If iRet Then
            Do
                ' iRes is 0 when the event was signalled and non-zero on timeout, so the poll
                ' below runs about once a second even with no interrupt.
                iRes = WaitForSingleObject(hEvent, 1000)
                iError = Marshal.GetLastWin32Error()
                If iError <> 0 Then
                    Debug.WriteLine("Interrupt error: " + CStr(iError))
                End If
                ' Goes through GlobalVariables.pCom, not Me, and blocks this thread until
                ' ServeOrders answers or bolStopThreads is set. The interrupt is acknowledged only
                ' after this poll returns.
                bytes = GlobalVariables.pCom.PC104_AW(0, 2, 1)
                If Not bytes Is Nothing Then
                    ' The first time &H55 appears in byte 1 it only sets bolPytajOKlawisz. Both
                    ' branches leave that flag True, so any later sighting also sets
                    ' bolWylaczProgram.
                    If bytes(1) = &H55 Then
                        If Not bolPytajOKlawisz Then
                            bolPytajOKlawisz = True
                        Else
                            bolPytajOKlawisz = True
                            bolWylaczProgram = True
                            Debug.WriteLine("Wylacznik: " + CStr(bytes(1)))
                        End If
                    End If
                End If
                If iRes = 0 Then
                    ' InterruptDone lets the interrupt signal the event again; it is skipped on a
                    ' timeout, when no interrupt is pending.
                    InterruptDone(iSyIntID)
                    ' The beep is queued without waiting, and the guard means this path sets
                    ' bolWylaczProgram at most once.
                    If Not bolWylaczProgram And bolTimerEnabled Then
                        PC104_Beep(0, 2, 1)
                        bolWylaczProgram = True ' dostaliśmy SWITCH OFF od PC104
                        iError = Marshal.GetLastWin32Error()
                    End If
                End If

            Loop Until bolStopThreads
        Else
            Debug.WriteLine("Interrupt initialization faild [IRQ=" & ISA_IRQ & "]!!!")
        End If
        ' Reached both after the loop and after a failed initialization, so cleanup runs on either
        ' path.
        InterruptDisable(iSyIntID) ' Disable interrupt
        iError = Marshal.GetLastWin32Error()
        CloseHandle(hEvent)
        iRes = KernelIoControl(IOCTL_HAL_RELEASE_SYSINTR, iSyIntID, 4, Nothing, 0, dReadBytes)
    End Sub
    ''' <summary>
    ''' Writes &amp;H4, resets the baud rate, then the selector bytes, then &amp;HB and &amp;HC. The
    ''' selector bytes follow the route value bit by bit: bytes with low parts 0, 1 and 2 each gain
    ''' &amp;H8 when bit 0, 1 or 2 of the route is set. Worked: CS5_GS_NDR is 5, binary 101, giving
    ''' &amp;H8, &amp;H1 and &amp;HA. CS0_CrossPC104 writes one extra leading &amp;H0. A value
    ''' outside 0 to 7 writes no selector bytes.
    ''' </summary>
    Private Sub SelectRoute(ByVal route As TRANSMISSION_ROUTE)
        WriteISA(&H4)
        PortRS.BaudRate = 115200 '115200
        Select Case route
            Case TRANSMISSION_ROUTE.CS0_CrossPC104
                WriteISA(&H0)
                WriteISA(&H0)
                WriteISA(&H1)
                WriteISA(&H2)
            Case TRANSMISSION_ROUTE.CS1_CT_DIO
                WriteISA(&H8)
                WriteISA(&H1)
                WriteISA(&H2)
            Case TRANSMISSION_ROUTE.CS2_CT_ANO
                WriteISA(&H0)
                WriteISA(&H9)
                WriteISA(&H2)
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                WriteISA(&H8)
                WriteISA(&H9)
                WriteISA(&H2)
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                WriteISA(&H0)
                WriteISA(&H1)
                WriteISA(&HA)
            Case TRANSMISSION_ROUTE.CS5_GS_NDR
                WriteISA(&H8)
                WriteISA(&H1)
                WriteISA(&HA)
            Case TRANSMISSION_ROUTE.CS6_GS_PDR
                WriteISA(&H0)
                WriteISA(&H9)
                WriteISA(&HA)
            Case TRANSMISSION_ROUTE.CS7_GS_PVH
                WriteISA(&H8)
                WriteISA(&H9)
                WriteISA(&HA)
        End Select
        WriteISA(&HB)
        WriteISA(&HC)

        activeRoute = route
    End Sub

    ''' <summary>
    ''' Sends command 1 with the two time bytes to CS0_CrossPC104. It blocks until ServeOrders
    ''' releases the order, whatever waitForResponse holds, so it must not run on the sending
    ''' thread. Returns the 5-byte reply, or Nothing after two failed attempts.
    ''' </summary>
    Public Function PC104_SwitchOff(ByVal timeOff As Byte, ByVal timeOn As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H1
        arrOrder(1) = timeOff
        arrOrder(2) = timeOn
        arrOrder(3) = &H0
        arrOrder(4) = &H0
        ' The fields are filled inside the same lock as Enqueue; ServeOrders can see the order
        ' only after Enqueue.
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = TRANSMISSION_ROUTE.CS0_CrossPC104
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        Do While Not order.orderServed
            Thread.Sleep(5)
            DoEvents()
        Loop
        If Not order.arrReply Is Nothing Then
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True as soon as the order is queued, before anything is sent; bytes 2 to 4 stay 0.
    ''' Failures show only through dlgAnswer, which gets Nothing after two failed attempts.
    ''' </summary>
    Public Function PC104_BacklightLevel(ByVal level As Byte, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        arrOrder(0) = &H2
        arrOrder(1) = level
        Dim order As Order

        SyncLock bufOrders.SyncRoot
            order = New Order

            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = TRANSMISSION_ROUTE.CS0_CrossPC104
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Like PC104_BacklightLevel, it returns True once the order is queued; ISA_InitIRQ relies on
    ''' this to queue a beep without blocking.
    ''' </summary>
    Public Function PC104_Beep(ByVal patternNo As Byte, ByVal length As Byte,
                               ByVal repeat As Byte, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        arrOrder(0) = &H3
        arrOrder(1) = patternNo
        arrOrder(2) = length
        arrOrder(3) = repeat
        arrOrder(4) = 0
        Dim order As Order
        SyncLock bufOrders.SyncRoot
            order = New Order

            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = TRANSMISSION_ROUTE.CS0_CrossPC104
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Polls the PC104 with the fixed frame 0, 1, 0, 0, 0; patternNo, length and repeat do not
    ''' enter the frame. It waits until the order is served or bolStopThreads is set. In the second
    ''' case the result can be Nothing even though the order may still be queued.
    ''' </summary>
    Public Function PC104_AW(ByVal patternNo As Byte, ByVal length As Byte,
                               ByVal repeat As Byte, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(4) As Byte
        arrOrder(0) = &H0
        arrOrder(1) = &H1
        arrOrder(2) = 0
        arrOrder(3) = 0
        arrOrder(4) = 0
        Dim order As New Order
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = TRANSMISSION_ROUTE.CS0_CrossPC104
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        ' Once the threads stop, ServeOrders serves no more orders, so the interrupt thread stops waiting.
        Do While Not order.orderServed And Not bolStopThreads
            Thread.Sleep(5)
            DoEvents()
        Loop
        If Not order.arrReply Is Nothing Then
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Command 4 with pattern, length and repeat, while byte 4 stays 0. It waits only when asked
    ''' and then returns the reply, or Nothing on failure.
    ''' </summary>
    Public Function PC104_PowerLEDblink(ByVal patternNo As Byte, ByVal length As Byte,
                               ByVal repeat As Byte, Optional ByVal waitForResponse As Boolean = False, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H4
        arrOrder(1) = patternNo
        arrOrder(2) = length
        arrOrder(3) = repeat

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = TRANSMISSION_ROUTE.CS0_CrossPC104
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Command 0 with the status number, to any route. When waiting it returns the reply (Nothing
    ''' on failure); otherwise it returns Nothing at once.
    ''' </summary>
    Public Function GSS_Status(ByVal destination As TRANSMISSION_ROUTE, Optional ByVal statusNo As Byte = 0, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H0
        arrOrder(1) = statusNo
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' settingValue goes low byte first: 300 gives 44 in byte 3 and 1 in byte 4. The value must lie
    ''' in 0 to 65535, because any other value makes the Byte conversion of byte 4 overflow. Success
    ''' is a first reply byte of 1. Without waiting, True comes back as soon as the order is queued.
    ''' </summary>
    Public Function GSS_SetMode(ByVal destination As TRANSMISSION_ROUTE, ByVal mode As DryerMode, ByVal settingNo As Byte, ByVal settingValue As Integer, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H1
        arrOrder(1) = mode
        arrOrder(2) = settingNo
        arrOrder(3) = settingValue And 255
        arrOrder(4) = settingValue >> 8
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                ' Exceptions from DoEvents are swallowed so the wait cannot end before the order
                ' is served.
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = 1 Then
                    Return True
                End If
            End If
        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Command 1 with the fixed bytes 1 and 4 and the pump value in byte 3; settingValveValue does
    ''' not enter the frame. Success is a first reply byte of 1, as in GSS_SetMode.
    ''' </summary>
    Public Function GSS_SetPump2(ByVal destination As TRANSMISSION_ROUTE, ByVal settingPump2Value As Byte, ByVal settingValveValue As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H1
        arrOrder(1) = &H1
        arrOrder(2) = &H4
        arrOrder(3) = settingPump2Value
        arrOrder(4) = 0

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = 1 Then
                    Return True
                End If
            End If

        Else
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Command 3 with zero parameters; success means the first reply byte is 3, the command byte
    ''' itself.
    ''' </summary>
    Public Function GSS_Restart(ByVal destination As TRANSMISSION_ROUTE, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H3

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = 3 Then
                    Return True
                End If
            End If

        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The address goes low byte first into bytes 2 and 3, so it must stay in 0 to 65535; 268, for
    ''' example, gives 12 and 1. Byte 4 stays 0. This wait polls every 10 ms rather than 5.
    ''' </summary>
    Public Function GSS_ReadMemory(ByVal destination As TRANSMISSION_ROUTE, ByVal address As Integer, ByVal memory As DryerMemoType, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H5
        arrOrder(1) = memory
        arrOrder(2) = address And &HFF
        arrOrder(3) = address >> 8

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(10)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same layout as GSS_ReadMemory with the value in byte 4; success needs a first reply byte of
    ''' 6, the command byte.
    ''' </summary>
    Public Function GSS_WriteMemory(ByVal destination As TRANSMISSION_ROUTE, ByVal address As Integer, ByVal memory As DryerMemoType, ByVal value As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H6
        arrOrder(1) = memory
        arrOrder(2) = address And &HFF
        arrOrder(3) = address >> 8
        arrOrder(4) = value

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = 6 Then
                    Return True
                End If
            End If

        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Command 7 with subcommand 0, and no callback can be attached. Returns the reply, or Nothing
    ''' on failure or when not waiting.
    ''' </summary>
    Public Function GSS_ZeroPdiff(ByVal destination As TRANSMISSION_ROUTE, Optional ByVal waitForResponse As Boolean = True) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H7
        arrOrder(1) = &H0
        arrOrder(2) = &H0
        arrOrder(3) = &H0
        arrOrder(4) = &H0

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                Return (order.arrReply)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Command &amp;HA with subcommand 6 and the fixed value 34863 split low byte first: 34863 Mod
    ''' 256 is 47 and 34863 \ 256 is 136. No callback can be attached.
    ''' </summary>
    Public Function GSS_KalibO2Parox(ByVal destination As TRANSMISSION_ROUTE, Optional ByVal waitForResponse As Boolean = True) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        Dim kalibValue As Double = 34863
        arrOrder(0) = &HA
        arrOrder(1) = &H6
        arrOrder(2) = kalibValue Mod 256
        arrOrder(3) = kalibValue \ 256
        arrOrder(4) = 0

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                Return order.arrReply
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Command 7 with subcommand 6, the same command byte as GSS_ZeroPdiff. Any reply counts as
    ''' success; its content is not examined.
    ''' </summary>
    Public Function GSS_ZeroO2Parox(ByVal destination As TRANSMISSION_ROUTE, Optional ByVal waitForResponse As Boolean = True) As Boolean
        Dim arrOrder(4) As Byte
        Dim order As New Order

        arrOrder(0) = &H7
        arrOrder(1) = &H6
        arrOrder(2) = &H0
        arrOrder(3) = &H0
        arrOrder(4) = &H0

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends the same command byte as GSS_Restart, but returns the raw reply and by default does
    ''' not wait.
    ''' </summary>
    Public Function GSS_RestartPVdrv(ByVal destination As TRANSMISSION_ROUTE, Optional ByVal waitForResponse As Boolean = False) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H3
        arrOrder(1) = &H0
        arrOrder(2) = &H0
        arrOrder(3) = &H0
        arrOrder(4) = &H0

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = destination
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                Return order.arrReply
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Queues a frame the caller built, unchanged, with an answer length of 5. The array reference
    ''' is stored, not a copy, so the caller must leave the array alone until the order has been
    ''' sent.
    ''' </summary>
    Public Function ReSendOrder(ByVal destination As TRANSMISSION_ROUTE, ByVal order() As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim localOrder As New Order
        SyncLock bufOrders.SyncRoot
            localOrder.arrOrder = order
            localOrder.answerLength = 5
            localOrder.route = destination
            localOrder.doAfterReception = dlgAnswer
            bufOrders.Enqueue(localOrder)
        End SyncLock

        If waitForResponse Then
            Do While Not localOrder.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            Return localOrder.arrReply
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Seven-byte frame and seven-byte answer on CS2_CT_ANO, with byte 6 left 0; success is a first
    ''' reply byte of 1.
    ''' </summary>
    Public Function AnaOuts_Settings(ByVal settingNo As Byte, ByVal setting_1 As Byte, ByVal setting_2 As Byte,
                                      ByVal setting_3 As Byte, ByVal setting_4 As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(6) As Byte
        Dim order As New Order
        arrOrder(0) = &H2
        arrOrder(1) = settingNo
        arrOrder(2) = setting_1
        arrOrder(3) = setting_2
        arrOrder(4) = setting_3
        arrOrder(5) = setting_4

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 7
            order.route = TRANSMISSION_ROUTE.CS2_CT_ANO
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = 1 Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Command 9 followed by six zero bytes; returns the 7-byte reply.
    ''' </summary>
    Public Function AnaOuts_Status(Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(6) As Byte
        Dim order As New Order
        arrOrder(0) = &H9

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 7
            order.route = TRANSMISSION_ROUTE.CS2_CT_ANO
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                Try
                    DoEvents()
                Catch ex As Exception

                End Try
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Negative values are sent as 0, and byte 2 stays 0. The unit is added on top of the high byte
    ''' in byte 4: 500 in Promile gives 244 in byte 3 and 1 + &amp;HC0 = &amp;HC1 in byte 4. The sum
    ''' must fit a byte, so the value may reach 16383 with Promile, 32767 with digs and 8191 with
    ''' FAULT; beyond that the Byte addition overflows. uA_mV keeps only the low 16 bits. Any reply
    ''' counts as success.
    ''' </summary>
    Public Function AnaOuts_SetAnaout(ByVal canal As Byte, ByVal value As Integer, Optional ByVal type As Constans.ANAOUTS_VALUE_UNIT = ANAOUTS_VALUE_UNIT.Promile,
                                       Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(6) As Byte
        Dim order As New Order
        If value < 0 Then value = 0
        arrOrder(0) = &HA
        arrOrder(1) = canal
        arrOrder(3) = value And 255
        arrOrder(4) = (value >> 8) And 255
        Select Case type
            Case ANAOUTS_VALUE_UNIT.Promile
                arrOrder(4) += &HC0
            Case ANAOUTS_VALUE_UNIT.uA_mV
                arrOrder(4) += &H0
            Case ANAOUTS_VALUE_UNIT.digs
                arrOrder(4) += &H80
            Case ANAOUTS_VALUE_UNIT.FAULT
                arrOrder(4) += &HE0
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 7
            order.route = TRANSMISSION_ROUTE.CS2_CT_ANO
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                Return True
            End If

        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Byte 1 is 5 for a hard restart and 0 otherwise. The one-byte answer means success when it is
    ''' &amp;HE5, and this method always waits.
    ''' </summary>
    Public Function Restart_CPU(Optional ByVal hardRestart As Boolean = False) As Boolean
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H0
        arrOrder(1) = IIf(hardRestart, 5, 0)


        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 1
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = Nothing
            bufOrders.Enqueue(order)
        End SyncLock

        Do While Not order.orderServed
            Thread.Sleep(5)
            DoEvents()
        Loop
        If Not order.arrReply Is Nothing Then
            If order.arrReply(0) = &HE5 Then Return True
        End If
        Return False
    End Function

#Region "Operacje na pamieci CPU"
    ''' <summary>
    ''' Two-byte frame, command 1 with the channel, answered by 10 bytes.
    ''' </summary>
    Public Function CPU_IR_GetResult(ByVal canal As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(1) As Byte
        Dim order As New Order
        arrOrder(0) = &H1
        arrOrder(1) = canal

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 10
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads blocksNo blocks of 16 bytes, so the answer length is blocksNo × 16 (2 blocks mean 32
    ''' bytes). The 512-byte receive buffer limits blocksNo to 32.
    ''' </summary>
    Public Function CPU_IR_ReadMem(ByVal memType As CPU_MemType, ByVal blocksNo As Byte, ByVal addr_Lo As Byte, ByVal addr_Hi As Byte,
                                    Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H3
        arrOrder(1) = memType
        arrOrder(2) = blocksNo
        arrOrder(3) = addr_Lo
        arrOrder(4) = addr_Hi

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = blocksNo * 16
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return order.arrReply
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the raw one-byte reply without checking it.
    ''' </summary>
    Public Function CPU_SaveByte(ByVal memoryTye As CPU_MemType, ByVal addr_Lo As Byte, ByVal addr_Hi As Byte,
                                 ByVal data As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H4
        arrOrder(1) = memoryTye
        arrOrder(2) = addr_Lo
        arrOrder(3) = addr_Hi
        arrOrder(4) = data
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 1
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return order.arrReply
        End If
        Return Nothing
    End Function

    ''' <summary>Zapisuje 16 bajtów bez spradzania ramu i adresu</summary>
    Public Function CPU_Save16B(ByVal memoryTye As CPU_MemType, ByVal addr_Lo As Byte, ByVal addr_Hi As Byte,
                                        ByVal data() As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        ' The frame is always 20 bytes: command 4, memory type, address low and high, then 16 data
        ' bytes. Shorter data leaves zero padding, longer data is cut to its first 16 bytes, and
        ' Nothing raises an exception at Length. Success is a reply of &HE5.
        Dim bytes_To_Save As Integer = 16
        Dim arrOrder(19) As Byte 'max 16
        Dim order As New Order
        arrOrder(0) = &H4 'nr. rozkazu
        arrOrder(1) = memoryTye
        arrOrder(2) = addr_Lo
        arrOrder(3) = addr_Hi

        'kopiuj dane
        If data.Length < 16 Then
            bytes_To_Save = data.Length
        End If
        Array.Copy(data, 0, arrOrder, 4, bytes_To_Save)

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 1
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = &HE5 Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Zeroes the multi sensor first and then, for the FULL codes while a CPU module is registered,
    ''' orders zeroing on the CPU. When the CPU part runs, its answer replaces the sensor result as
    ''' the return value.
    ''' </summary>
    Public Function makeZeroing(Optional ByVal type As ZeroingCodes = ZeroingCodes.FULL_O2, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        Dim result As Boolean = False
        Dim order As New Order
        ' Always runs first and blocks; its result is returned only when the CPU part is skipped.
        result = SensM_ZeroSensors(type)
        If GlobalVariables.Modules(0) Is Nothing Then
        Else
            ' The CPU order goes out only for the three FULL codes, and only while Modules(0)
            ' holds an entry; ServeCPU_IR clears that entry after repeated failures.
            If type = ZeroingCodes.FULL Or type = ZeroingCodes.FULL_O2 Or type = ZeroingCodes.FULL_O2_PDIFF Then
                arrOrder(0) = &H6
                arrOrder(1) = type
                ' Not on the Byte code gives its complement as a check byte: FULL_O2 is &H41, so
                ' byte 2 is &HBE.
                arrOrder(2) = Not type
                SyncLock bufOrders.SyncRoot
                    order.arrOrder = arrOrder
                    order.answerLength = 1
                    order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
                    order.doAfterReception = dlgAnswer
                    bufOrders.Enqueue(order)
                End SyncLock
                If waitForResponse Then
                    Do While Not order.orderServed
                        Thread.Sleep(5)
                        DoEvents()
                    Loop
                    If Not order.arrReply Is Nothing Then
                        If order.arrReply(0) = &HE5 Then
                            ' On an &HE5 reply the matching flags are ORed into arrCRCToUpdate for
                            ' adrSMulti, so flags build up and are never cleared here.
                            Select Case type
                                Case ZeroingCodes.FULL_O2
                                    arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.FULL_ZEROING
                                Case ZeroingCodes.FULL_O2_PDIFF
                                    arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.FULL_ZEROING Or FlashExclude.PDIF_ZEROING
                                Case ZeroingCodes.Pdif
                                    arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.PDIF_ZEROING
                                Case ZeroingCodes.PFlow
                            End Select
                            Return True
                        End If
                    End If
                    Return False
                End If
                Return True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Command 7 with a one-byte answer; &amp;HE5 means success.
    ''' </summary>
    Public Function CPU_UnlockMem(Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(4) As Byte
        Dim order As New Order
        arrOrder(0) = &H7

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 1
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = &HE5 Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Queues the shared mainCPUSettingsOrder array itself, not a copy, so CPU_IR_SetSettings edits
    ''' made before ServeOrders sends it still go out. The 320-byte answer goes to ServeCPU_IR
    ''' unless OnlySettings is set. Nothing waits here, and TestMode skips the whole call.
    ''' </summary>
    Public Sub IR_Settings(Optional ByVal OnlySettings As Boolean = False)
        If TestMode Then
            Exit Sub
        End If
        Dim order As New Order

        order.arrOrder = mainCPUSettingsOrder

        order.answerLength = 320
        order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
        If OnlySettings Then
            order.doAfterReception = Nothing
        Else
            order.doAfterReception = AddressOf ServeCPU_IR
        End If

        SyncLock bufOrders.SyncRoot
            bufOrders.Enqueue(order)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Callback for the IR_Settings answer, run on a pool thread. Failures (state Nothing) raise
    ''' intCpuErrors up to 5. Only the next failure clears results and Modules(0) and sets CPUError,
    ''' so the sixth failure in a row is the first to do so, and every later one repeats it. A
    ''' success copies the settings, registers the CPU and resets the count.
    ''' </summary>
    Private Sub ServeCPU_IR(ByVal state As Object)
        If state Is Nothing Then
            If intCpuErrors < 5 Then
                intCpuErrors += 1
            Else
                results = Nothing
                Modules(0) = Nothing
                SetError(Error_.CPUError)
            End If
        Else
            ' Copies mainCPUSettings.Length bytes from the reply, so that array must not be longer
            ' than the 320-byte answer.
            Array.Copy(state, 0, mainCPUSettings, 0, mainCPUSettings.Length)
            results = state
            ClearError(Error_.CPUError)

            Dim slot As Integer = 0
            ' AddModule is called for slot 0 with Module_Type.CPU on every successful answer.
            AddModule(slot, Nothing, -1, Module_Type.CPU)
            intCpuErrors = 0
        End If

    End Sub

    ''' <summary>
    ''' Passes a caller frame through to the CPU unchanged and expects a 320-byte answer.
    ''' </summary>
    Public Function CPU_IR_PC104order(ByVal data() As Byte,
                                      Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        'zapisywanie/odczyt wyników do wysłania do klienta PC104
        Dim order As New Order
        SyncLock bufOrders.SyncRoot
            order.arrOrder = data
            order.answerLength = 320
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Command 9 with a 7-byte answer, the same frame as AnaOuts_Status but routed to the CPU.
    ''' </summary>
    Public Function CPU_IR_Status(Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(6) As Byte
        Dim order As New Order
        arrOrder(0) = &H9

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 7
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Command &amp;HB with channel and mode; &amp;HE5 means success, and True comes back at once
    ''' when not waiting.
    ''' </summary>
    Public Function CPU_IR_ZeroCanal(ByVal canal As Byte, ByVal mode As Byte,
                                     Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(6) As Byte
        Dim order As New Order
        arrOrder(0) = &HB
        arrOrder(1) = canal
        arrOrder(2) = mode

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 1
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = &HE5 Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Command &amp;HC with channel, parameter and a value given as separate low and high bytes;
    ''' &amp;HE5 means success.
    ''' </summary>
    Public Function CPU_IR_CalibCanal(ByVal canal As Byte, ByVal param As Byte, ByVal value_Lo As Byte, ByVal value_Hi As Byte,
                                      Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(6) As Byte
        Dim order As New Order
        arrOrder(0) = &HC
        arrOrder(1) = canal
        arrOrder(2) = param
        arrOrder(3) = value_Lo
        arrOrder(4) = value_Hi

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 1
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = &HE5 Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Bytes 1 to 6 take seconds, minutes, hours, day, month and year in that order; &amp;HE5 means
    ''' success.
    ''' </summary>
    Public Function CPU_IR_SetClock(ByVal ss As Byte, ByVal min As Byte, ByVal hh As Byte, ByVal dd As Byte, ByVal MM As Byte, ByVal yy As Byte,
                                    Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder(6) As Byte
        Dim order As New Order
        arrOrder(0) = &HD
        arrOrder(1) = ss
        arrOrder(2) = min
        arrOrder(3) = hh
        arrOrder(4) = dd
        arrOrder(5) = MM
        arrOrder(6) = yy
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 1
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) = &HE5 Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Command &amp;HF with four bytes; the 5-byte reply is returned as is.
    ''' </summary>
    Public Function CPU_IR_CipaPipa(ByVal cipa_0 As Byte, ByVal cipa_1 As Byte, ByVal cipa_2 As Byte, ByVal cipa_3 As Byte,
                                     Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder(6) As Byte
        Dim order As New Order
        arrOrder(0) = &HF
        arrOrder(1) = cipa_0
        arrOrder(2) = cipa_1
        arrOrder(3) = cipa_2
        arrOrder(4) = cipa_3

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.answerLength = 5
            order.route = TRANSMISSION_ROUTE.CS3_IR_CPU
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            Return (order.arrReply)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Edits the shared mainCPUSettingsOrder in place, and the next IR_Settings sends it. Any
    ''' negative driver argument leaves its byte alone, while O2_value and CO2_value are skipped
    ''' only for exactly -1. Driver values must fit a byte.
    ''' </summary>
    Public Sub CPU_IR_SetSettings(Optional ByVal Drv_OnOff As Integer = -1, Optional ByVal Drv1_Heater As Integer = -1,
                              Optional ByVal Drv2_Pump As Integer = -1, Optional ByVal Drv3_Fan1_G As Integer = -1,
                              Optional ByVal Drv4_Fan2_D As Integer = -1, Optional ByVal Drv5_Peltier As Integer = -1,
                              Optional ByVal Drv6_ As Integer = -1, Optional ByVal DRV7_ As Integer = -1, Optional ByVal DRV8_ As Integer = -1,
                              Optional ByVal O2_value As Integer = -1, Optional ByVal CO2_value As Integer = -1)
        mainCPUSettingsOrder(0) = &H8
        If Drv_OnOff > -1 Then mainCPUSettingsOrder(1) = Drv_OnOff
        If Drv1_Heater > -1 Then mainCPUSettingsOrder(2) = Drv1_Heater
        If Drv2_Pump > -1 Then mainCPUSettingsOrder(3) = Drv2_Pump
        If Drv3_Fan1_G > -1 Then mainCPUSettingsOrder(4) = Drv3_Fan1_G
        If Drv4_Fan2_D > -1 Then mainCPUSettingsOrder(5) = Drv4_Fan2_D
        If Drv5_Peltier > -1 Then mainCPUSettingsOrder(6) = Drv5_Peltier
        If Drv6_ > -1 Then mainCPUSettingsOrder(7) = Drv6_
        If DRV7_ > -1 Then mainCPUSettingsOrder(8) = DRV7_
        If DRV8_ > -1 Then mainCPUSettingsOrder(9) = DRV8_
        If O2_value <> -1 Then
            ' O2 is stored with an offset of 32768, low byte first: 0 gives 0 and 128, and -100
            ' gives 32668, that is 156 and 127. The value -1 itself cannot be sent, since it means
            ' no change.
            O2_value += 32768
            mainCPUSettingsOrder(14) = O2_value And 255
            mainCPUSettingsOrder(15) = (O2_value >> 8) And 255
        End If
        If CO2_value <> -1 Then
            ' Same offset encoding as O2, into bytes 16 and 17.
            CO2_value += 32768
            mainCPUSettingsOrder(16) = CO2_value And 255
            mainCPUSettingsOrder(17) = (CO2_value >> 8) And 255
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Runs the steps a zeroing type calls for on the multi sensor adrSMulti through pCom, each
    ''' step waiting for its answer. Later steps overwrite result, so for FULL_O2_PDIFF the return
    ''' value reflects only the last pair, the zeroings of channels 6 and 7. In RS232 transparent
    ''' mode, Exit Function returns the Boolean default False.
    ''' </summary>
    Public Function SensM_ZeroSensors(ByVal type As ZeroingCodes) As Boolean
        If bolRS232Transparent Then
            Exit Function
        End If
        Dim result As Boolean = False
        If type = ZeroingCodes.PFlow Then
            result = pCom.sensorZeroing(adrSMulti, 8, 0, True)
        End If
        If (type = ZeroingCodes.Pdif Or type = ZeroingCodes.FULL_O2_PDIFF) Then
            result = pCom.sensorZeroing(adrSMulti, 3, 0, True)
        End If
        If type = ZeroingCodes.FULL_O2 Or type = ZeroingCodes.FULL_O2_PDIFF Then
            ' The second calibration runs only if the first succeeds; onePointCalib encodes 2095
            ' as 47 and 136.
            If pCom.onePointCalib(adrSMulti, 5, 2095, True) Then
                result = pCom.onePointCalib(adrSMulti, 10, 2095, True)
            Else : result = False
            End If
        End If
        If type = ZeroingCodes.FULL Or type = ZeroingCodes.FULL_O2 Or type = ZeroingCodes.FULL_O2_PDIFF Then
            ' Channel 7 is zeroed only after channel 6 succeeded; a failure on 6 makes the result
            ' False.
            If pCom.sensorZeroing(adrSMulti, 6, 0, True) Then
                result = pCom.sensorZeroing(adrSMulti, 7, 0, True)
            Else : result = False
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Sensor 10 is reached directly over CS4_Vacat_1 with a 7-byte frame that starts with the
    ''' subcommand. Every other sensor goes over CS3_IR_CPU with a 9-byte frame of &amp;HA, sensor
    ''' number and subcommand. The answer lengths match the frame lengths. The sensor methods below
    ''' share this scheme and count any first reply byte other than &amp;H3A as success; this one
    ''' returns False when not waiting.
    ''' </summary>
    Public Function Restart_Sens(ByVal sensorNo As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then
            route = TRANSMISSION_ROUTE.CS4_Vacat_1
        End If
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H0
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H0
                order.answerLength = 7
            Case Else : Return False
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

#Region "Operacje na pamieci sensorow (wirtualnej EEPROM i RAM)"
    ''' <summary>Odczyt 16bit wartości z Surowe (uDIG) canal sensora</summary>
    Public Function GetResult_uVDig(ByVal sensorNo As Byte, ByVal canal As Byte,
                                    Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        ' Subcommand 1 with the channel, using the sensor-10 routing scheme of Restart_Sens.
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H1
                arrOrder(3) = canal
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H1
                arrOrder(1) = canal
                order.answerLength = 7
            Case Else : Return Nothing
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    ' A 7-byte CS4 reply is widened to the 9-byte CS3 shape by putting &HA and the
                    ' sensor number in front, so callers read the same offsets for either route.
                    ' Worked: reply r0 to r6 becomes &HA, 10, r0 to r6.
                    If order.answerLength = 7 Then
                        Dim arrTemp(8) As Byte
                        arrTemp(0) = &HA : arrTemp(1) = sensorNo
                        Array.Copy(order.arrReply, 0, arrTemp, 2, 7)
                        Return arrTemp
                    End If
                    Return (order.arrReply)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>Odczyt 16bit wartości w jednostkach z Surowe (uDIG) canal sensora</summary>
    Public Function GetResult_Unit(ByVal sensorNo As Byte, ByVal canal As Byte,
                                  Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        ' Subcommand 2 with the channel; replies are widened as in GetResult_uVDig.
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H2
                arrOrder(3) = canal
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H2
                arrOrder(1) = canal
                order.answerLength = 7
            Case Else : Return Nothing
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If order.answerLength = 7 Then
                        Dim arrTemp(8) As Byte
                        arrTemp(0) = &HA : arrTemp(1) = sensorNo
                        Array.Copy(order.arrReply, 0, arrTemp, 2, 7)
                        Return arrTemp
                    End If
                    Return (order.arrReply)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>Odczyt 16bit wartości uDIG/jednostki sensora</summary>
    Public Function GetResult_Mixed(ByVal sensorNo As Byte, ByVal canal As Byte,
                                  Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        ' Subcommand 3 with the channel; replies are widened as in GetResult_uVDig.
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H3
                arrOrder(3) = canal
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H3
                arrOrder(1) = canal
                order.answerLength = 7
            Case Else : Return Nothing
        End Select


        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If order.answerLength = 7 Then
                        Dim arrTemp(8) As Byte
                        arrTemp(0) = &HA : arrTemp(1) = sensorNo
                        Array.Copy(order.arrReply, 0, arrTemp, 2, 7)
                        Return arrTemp
                    End If
                    Return (order.arrReply)
                Else
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Subcommand 4 with four data bytes; replies are widened as in GetResult_uVDig.
    ''' </summary>
    Public Function Set_CIPA(ByVal sensorNo As Byte, ByVal CIPA_0 As Byte, ByVal CIPA_1 As Byte, ByVal CIPA_2 As Byte, ByVal CIPA_3 As Byte,
                             Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H4
                arrOrder(3) = CIPA_0
                arrOrder(4) = CIPA_1
                arrOrder(5) = CIPA_2
                arrOrder(6) = CIPA_3
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H4
                arrOrder(1) = CIPA_0
                arrOrder(2) = CIPA_1
                arrOrder(3) = CIPA_2
                arrOrder(4) = CIPA_3
                order.answerLength = 7
            Case Else : Return Nothing
        End Select


        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If order.answerLength = 7 Then
                        Dim arrTemp(8) As Byte
                        arrTemp(0) = &HA : arrTemp(1) = sensorNo
                        Array.Copy(order.arrReply, 0, arrTemp, 2, 7)
                        Return arrTemp
                    End If
                    Return (order.arrReply)
                Else

                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Subcommand 5. The value goes as low byte, then 128 plus the high part, which equals the
    ''' offset-32768 form for -32768 to 32767: 0 gives 0 and 128, 300 gives 44 and 129, and -1 gives
    ''' 255 and 127. Larger magnitudes overflow the byte. On success it ORs a flag into
    ''' arrCRCToUpdate.
    ''' </summary>
    Public Function sensorZeroing(ByVal sensorNo As Byte, ByVal canal As Byte, ByVal value As Integer,
                                  Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H5
                arrOrder(3) = canal
                arrOrder(4) = value And 255
                arrOrder(5) = 128 + (value >> 8)
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H5
                arrOrder(1) = canal
                arrOrder(2) = value And 255
                arrOrder(3) = 128 + (value >> 8)
                order.answerLength = 7
            Case Else : Return False
        End Select


        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    ' For the multi sensor the flag depends on the channel; flags only build up.
                    If sensorNo = adrSMulti Then
                        Select Case canal
                            Case 3
                                arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.PDIF_ZEROING
                            Case 8
                                arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.GAS_FLOW_CALIBRATION
                            Case 5, 10
                                'O2 do wprowadzania zmian przez PC104
                                arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.O2_ZEROING
                            Case Else
                                'powinno byc RTD: 4, 6, 7, 9 -TOX0, TOX1 i termistory, name
                                arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.FULL_ZEROING
                        End Select
                    Else
                        ' Any other sensor gets FULL_ZEROING whatever the channel.
                        arrCRCToUpdate(sensorNo) = arrCRCToUpdate(sensorNo) Or FlashExclude.FULL_ZEROING
                    End If
                    Return True
                Else
                End If
            End If
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same frame and value encoding as sensorZeroing, with subcommand 6. On success, only channels
    ''' 3, 6 and 7 of the multi sensor set flags, while any other sensor gets O2_ZEROING.
    ''' </summary>
    Public Function onePointCalib(ByVal sensorNo As Byte, ByVal canal As Byte, ByVal value As Integer, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H6
                arrOrder(3) = canal
                arrOrder(4) = value And 255
                arrOrder(5) = 128 + (value >> 8)
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H6
                arrOrder(1) = canal
                arrOrder(2) = value And 255
                arrOrder(3) = 128 + (value >> 8)
                order.answerLength = 7
            Case Else : Return False
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If sensorNo = adrSMulti Then
                        Select Case canal
                            Case 3
                                arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.PDIF_CALIBRATION
                            Case 6
                                'TOX0
                                arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.TOX0_CALIB
                            Case 7
                                'TOX1
                                arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.TOX1_CALIB
                            Case 4, 5
                                'nie jest raportowane
                        End Select
                    Else
                        '-LEL z nowego CT
                        arrCRCToUpdate(sensorNo) = arrCRCToUpdate(sensorNo) Or FlashExclude.O2_ZEROING
                    End If
                    Return True
                Else
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Subcommand 7 with sensorZeroing's value encoding; it sets no flags.
    ''' </summary>
    Public Function TwoPointCalib_1(ByVal sensorNo As Byte, ByVal canal As Byte, ByVal value As Integer, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H7
                arrOrder(3) = canal
                arrOrder(4) = value And 255
                arrOrder(5) = 128 + (value >> 8)
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H7
                arrOrder(1) = canal
                arrOrder(2) = value And 255
                arrOrder(3) = 128 + (value >> 8)
                order.answerLength = 7
            Case Else : Return False
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Subcommand 8 with sensorZeroing's value encoding; it sets no flags.
    ''' </summary>
    Public Function TwoPointCalib_2(ByVal sensorNo As Byte, ByVal canal As Byte, ByVal value As Integer, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H8
                arrOrder(3) = canal
                arrOrder(4) = value And 255
                arrOrder(5) = 128 + (value >> 8)
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H8
                arrOrder(1) = canal
                arrOrder(2) = value And 255
                arrOrder(3) = 128 + (value >> 8)
                order.answerLength = 7
            Case Else : Return False
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Subcommand 9; replies are widened to the 9-byte shape as in GetResult_uVDig.
    ''' </summary>
    Public Function GetStatus(ByVal sensorNo As Byte,
                              Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H9
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H9
                order.answerLength = 7
            Case Else : Return Nothing
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock

        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If order.answerLength = 7 Then
                        Dim arrTemp(8) As Byte
                        arrTemp(0) = &HA : arrTemp(1) = sensorNo
                        Array.Copy(order.arrReply, 0, arrTemp, 2, 7)
                        Return arrTemp
                    End If
                    Return (order.arrReply)
                Else
                End If
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Subcommand &amp;HE with a 16-bit address, low byte first. Its own reply only gates a second
    ''' request.
    ''' </summary>
    Public Function Read4BFromSerEE(ByVal sensorNo As Byte, ByVal address As Integer, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array ''
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &HE
                arrOrder(3) = address And &HFF
                arrOrder(4) = address >> 8
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &HE
                arrOrder(1) = address And &HFF
                arrOrder(2) = address >> 8
                order.answerLength = 7
            Case Else : Return Nothing

        End Select
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    ' The returned data comes from a second exchange, a ReadMemory_EE over
                    ' CS3_IR_CPU with the SerialEE selector, whichever route the first request
                    ' used.
                    Return (ReadMemory_EE(sensorNo, address, Sensor_MemType.SerialEE, TRANSMISSION_ROUTE.CS3_IR_CPU, waitForResponse, dlgAnswer))
                End If
            End If
            Return Nothing
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Writes with subcommand &amp;HF, then reads the address back through ReadMemory_EE. Returns
    ''' True only when bytes 5 to 8 of the read-back equal the four data bytes; without waiting it
    ''' returns False.
    ''' </summary>
    Public Function Save4BToSerialEE(ByVal sensorNo As Byte, ByVal address As Integer, ByVal DTA1 As Byte, ByVal DTA2 As Byte, ByVal DTA3 As Byte, ByVal DTA4 As Byte,
                              Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &HF
                arrOrder(3) = address And &HFF
                arrOrder(4) = address >> 8
                arrOrder(5) = DTA1
                arrOrder(6) = DTA2
                arrOrder(7) = DTA3
                arrOrder(8) = DTA4
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &HF
                arrOrder(1) = address And &HFF
                arrOrder(2) = address >> 8
                arrOrder(3) = DTA1
                arrOrder(4) = DTA2
                arrOrder(5) = DTA3
                arrOrder(6) = DTA4
                order.answerLength = 7
            Case Else : Return False

        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Dim bytes() As Byte = ReadMemory_EE(sensorNo, address, Sensor_MemType.SerialEE, TRANSMISSION_ROUTE.CS3_IR_CPU, waitForResponse, dlgAnswer)
                    If Not bytes Is Nothing Then
                        ' Offsets 5 to 8 assume the 9-byte CS3 shape of the read-back.
                        If bytes(5) = DTA1 And bytes(6) = DTA2 And bytes(7) = DTA3 And bytes(8) = DTA4 Then
                            Return True
                        End If
                    End If
                    Return False
                End If
            End If
            Return False
        End If
        Return False
    End Function

    ''' <summary>Zapisuje na podana stronę wirtualnego EEPROM 1 bajt </summary>
    Public Function Save1BToEE(ByVal sensorNo As Byte, ByVal page As Integer, ByVal shift As Byte, ByVal data As Byte, Optional ByVal route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU,
                              Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        ' The caller picks the route rather than the sensor number: CS3_IR_CPU gets the 9-byte
        ' frame, any other route the 7-byte one. Page goes low byte first.
        Dim arrOrder() As Byte
        Dim order As New Order
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H10
                arrOrder(3) = page And &HFF
                arrOrder(4) = page >> 8
                arrOrder(5) = shift
                arrOrder(6) = data ' str.1
                order.answerLength = 9
            Case Else
                ReDim arrOrder(6)
                arrOrder(0) = &H10
                arrOrder(1) = page And &HFF
                arrOrder(2) = page >> 8
                arrOrder(3) = shift
                arrOrder(4) = data ' str.1
                order.answerLength = 7
        End Select
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Return True
                End If
            End If

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Subcommand &amp;H11; the page goes low byte first and must fit 16 bits, so page 268 becomes
    ''' 12 and 1. Unlike the GetResult methods, a 7-byte reply is returned as is, not widened.
    ''' </summary>
    Public Function ReadMemory_EE(ByVal sensorNo As Integer, ByVal page As Integer, ByVal memType As Sensor_MemType,
                                  Optional ByVal route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU,
                                  Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array  ''
        Dim arrOrder() As Byte
        Dim order As New Order
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H11
                arrOrder(3) = page And &HFF
                arrOrder(4) = page >> 8
                arrOrder(5) = memType
                order.answerLength = 9
            Case Else
                ReDim arrOrder(6)
                arrOrder(0) = &H11
                arrOrder(1) = page And &HFF
                arrOrder(2) = page >> 8
                arrOrder(3) = memType
                order.answerLength = 7
        End Select
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Return (order.arrReply)
                End If
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Same request as the overload above, with the page already split into two bytes.
    ''' </summary>
    Public Function ReadMemory_EE(ByVal sensorNo As Byte, ByVal page_L As Byte, ByVal page_H As Byte, ByVal memType As Sensor_MemType,
                                  Optional ByVal route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU,
                                  Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array  ''
        Dim arrOrder() As Byte
        Dim order As New Order
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H11
                arrOrder(3) = page_L
                arrOrder(4) = page_H
                arrOrder(5) = memType
                order.answerLength = 9
            Case Else
                ReDim arrOrder(6)
                arrOrder(0) = &H11
                arrOrder(1) = page_L
                arrOrder(2) = page_H
                arrOrder(3) = memType
                order.answerLength = 7
        End Select
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Return (order.arrReply)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>Zapisuje na podana stronę wirtualnego EEPROM 2 bajty</summary>
    Public Function Save2BToEE(ByVal sensorNo As Integer, ByVal page As Integer, ByVal shift As Byte, ByVal data_1 As Byte, ByVal data_2 As Byte,
                              Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        ' Verifies the echo: the data bytes must come back at offsets 4 and 5 of a 7-byte reply or
        ' 6 and 7 of a 9-byte one. The shift of two is the &HA and sensor-number prefix.
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H12 ', str.1
                arrOrder(3) = page And &HFF
                arrOrder(4) = page >> 8
                arrOrder(5) = shift
                arrOrder(6) = data_1 ' str.1
                arrOrder(7) = data_2 ' str.1
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H12 ', str.1
                arrOrder(1) = page And &HFF
                arrOrder(2) = page >> 8
                arrOrder(3) = shift
                arrOrder(4) = data_1 ' str.1
                arrOrder(5) = data_2 ' str.1
                order.answerLength = 7
            Case Else : Return False
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If order.answerLength = 7 Then
                        If order.arrReply(4) = data_1 And order.arrReply(5) = data_2 Then
                            Return True
                        End If
                    ElseIf order.answerLength = 9 Then
                        If order.arrReply(6) = data_1 And order.arrReply(7) = data_2 Then
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same request as the Integer-page overload, but it returns the reply widened to 9 bytes
    ''' instead of checking the echo.
    ''' </summary>
    Public Function Save2BToEE(ByVal sensorNo As Byte, ByVal page_L As Byte, ByVal page_H As Byte, ByVal shift As Byte, ByVal data_1 As Byte, ByVal data_2 As Byte,
                                    Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Array
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H12 ', str.1
                arrOrder(3) = page_L
                arrOrder(4) = page_H
                arrOrder(5) = shift
                arrOrder(6) = data_1 ' str.1
                arrOrder(7) = data_2 ' str.1
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H12 ', str.1
                arrOrder(1) = page_L
                arrOrder(2) = page_H
                arrOrder(3) = shift
                arrOrder(4) = data_1 ' str.1
                arrOrder(5) = data_2 ' str.1
                order.answerLength = 7
            Case Else : Return Nothing
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If order.answerLength = 7 Then
                        Dim arrAnswer(8) As Byte
                        arrAnswer(0) = &HA : arrAnswer(1) = sensorNo
                        Array.Copy(order.arrReply, 0, arrAnswer, 2, 7)
                        Return arrAnswer
                    End If
                    Return (order.arrReply)
                End If
            End If
            Return Nothing
        End If
        Return Nothing
    End Function

    ''' <summary>Zapisuje na podana stronę wirtualnego EEPROM 4 bajty</summary>
    Public Function SavePageEE(ByVal sensorNo As Byte, ByVal page As Integer, ByVal data_1 As Byte, ByVal data_2 As Byte, ByVal data_3 As Byte, ByVal data_4 As Byte,
                               Optional ByVal route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU,
                              Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        ' Subcommand &H13 with four data bytes, routed as in Save1BToEE. Success needs the data
        ' echoed at offsets 3 to 6 of a 7-byte reply or 5 to 8 of a 9-byte one.
        Dim arrOrder() As Byte
        Dim order As New Order
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = 10
                arrOrder(1) = sensorNo
                arrOrder(2) = &H13 ', str.1
                arrOrder(3) = page And &HFF
                arrOrder(4) = page >> 8
                arrOrder(5) = data_1
                arrOrder(6) = data_2
                arrOrder(7) = data_3
                arrOrder(8) = data_4
                order.answerLength = 9
            Case Else
                ReDim arrOrder(6)
                arrOrder(0) = &H13 ', str.1
                arrOrder(1) = page And &HFF
                arrOrder(2) = page >> 8
                arrOrder(3) = data_1
                arrOrder(4) = data_2
                arrOrder(5) = data_3
                arrOrder(6) = data_4
                order.answerLength = 7
        End Select

        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    If order.answerLength = 7 Then
                        If order.arrReply(3) = data_1 And order.arrReply(4) = data_2 And order.arrReply(5) = data_3 And order.arrReply(6) = data_4 Then
                            Return True
                        End If
                    ElseIf order.answerLength = 9 Then
                        If order.arrReply(5) = data_1 And order.arrReply(6) = data_2 And order.arrReply(7) = data_3 And order.arrReply(8) = data_4 Then
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        Else
        End If
        Return True
    End Function

    Public Function Save4BToEE(ByVal sensorNo As Byte, ByVal page As Integer, ByVal data() As Byte, Optional ByVal route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU,
                               Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean

        ' Rejects Nothing or any length other than 4 before anything is queued.
        If data Is Nothing OrElse data.Length <> 4 Then
            Return False
        End If
        Return SavePageEE(sensorNo, page, data(0), data(1), data(2), data(3), route, waitForResponse, dlgAnswer)
    End Function

    ''' <summary>
    ''' Subcommand &amp;H14 with the channel; any first reply byte other than &amp;H3A counts as
    ''' success.
    ''' </summary>
    Public Function RemoveZero(ByVal sensorNo As Byte, ByVal canal As Byte, Optional ByVal waitForResponse As Boolean = True, Optional ByVal dlgAnswer As WaitCallback = Nothing) As Boolean
        Dim arrOrder() As Byte
        Dim order As New Order
        Dim route As TRANSMISSION_ROUTE = TRANSMISSION_ROUTE.CS3_IR_CPU
        If sensorNo = 10 Then route = TRANSMISSION_ROUTE.CS4_Vacat_1
        Select Case route
            Case TRANSMISSION_ROUTE.CS3_IR_CPU
                ReDim arrOrder(8)
                arrOrder(0) = &HA
                arrOrder(1) = sensorNo
                arrOrder(2) = &H14
                arrOrder(3) = canal
                order.answerLength = 9
            Case TRANSMISSION_ROUTE.CS4_Vacat_1
                ReDim arrOrder(6)
                arrOrder(0) = &H14
                arrOrder(1) = canal
                order.answerLength = 7
            Case Else : Return False
        End Select
        SyncLock bufOrders.SyncRoot
            order.arrOrder = arrOrder
            order.route = route
            order.doAfterReception = dlgAnswer
            bufOrders.Enqueue(order)
        End SyncLock
        If waitForResponse Then
            Do While Not order.orderServed
                Thread.Sleep(5)
                DoEvents()
            Loop
            If Not order.arrReply Is Nothing Then
                If order.arrReply(0) <> &H3A Then
                    Return True
                End If
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Block 14's address holds the module in the bits above the low four and the channel in the
    ''' low four: &amp;H3A gives module 3 and channel 10. It then zeroes with value 0 and waits.
    ''' </summary>
    Public Function ZerujPdiff() As Boolean
        Dim arrOrder(9) As Byte
        Dim canal, modul As Byte
        If pMeasureBlocks(14) Is Nothing Then Return False
        modul = pMeasureBlocks(14).address >> 4
        canal = pMeasureBlocks(14).address And &HF
        Return sensorZeroing(modul, canal, 0)
    End Function

    ''' <summary>
    ''' With flgPdifFromPVDrv set, O2 is zeroed on the PVH route through GSS_ZeroO2Parox. Otherwise
    ''' block 0's address is split as in ZerujPdiff and zeroed with value 0.
    ''' </summary>
    Public Function ZerujO2() As Boolean
        Dim canal, modul As Byte
        If flgPdifFromPVDrv Then 'PVDrv
            Dim result As Boolean = GlobalVariables.pCom.GSS_ZeroO2Parox(TRANSMISSION_ROUTE.CS7_GS_PVH) 'parox
            If result Then
                Return True
            Else : Return False
            End If
        Else
            If pMeasureBlocks(0) Is Nothing Then Return False
            modul = pMeasureBlocks(0).address >> 4
            canal = pMeasureBlocks(0).address And &HF
        End If
        If sensorZeroing(modul, canal, 0) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Writes the new type into page &amp;H100 at offset 1 of block 30's sensor, then restarts that
    ''' sensor and flags THERMOCOUPLE_CHANGE. The restart's result does not affect the return value.
    ''' </summary>
    Public Function changeThermopareType(ByVal newType As Byte)
        Dim sensorNo As Byte
        If pMeasureBlocks(30) Is Nothing Then Return False
        sensorNo = (pMeasureBlocks(30).address >> 4)
        If Save1BToEE(sensorNo, &H100, 1, newType) Then
            Restart_Sens(sensorNo)
            arrCRCToUpdate(sensorNo) = arrCRCToUpdate(sensorNo) Or FlashExclude.THERMOCOUPLE_CHANGE
            Return True
        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Has the thread-pool callback shape. Refreshes each non-empty module in turn and abandons the
    ''' rest once RS232 transparent mode is seen, which is checked before every module.
    ''' </summary>
    Friend Sub updateSensorsData_th(ByVal state As Object)
        For Each m As ModulInfo In Modules
            If bolRS232Transparent Then
                Exit Sub
            End If
            If m Is Nothing Then
                Continue For
            End If
            updateSensorData(m)
        Next
    End Sub

    ''' <summary>
    ''' Reads calibration data of one module over many waiting EEPROM requests and stores it in that
    ''' module's measure block or in shared values. IR sensors give pressure calibration, optional
    ''' CO2 compensation tables, measuring range and calibration gas name. The multi sensor gives O2
    ''' pull-up, gas flow data and TOX compensations. Each failed read leaves its default in place.
    ''' </summary>
    Friend Sub updateSensorData(ByVal m As ModulInfo)
        Dim bytes() As Byte
        Dim tempValue As Integer = 1
        Dim tempValue2 As Integer = 1
        Dim intQuality As Integer
        Dim bolMemoTempSerial As Boolean
        Dim sensorNo As Integer
        sensorNo = m.Slot
        Dim block As Integer
        block = m.BlockNo
        Dim intSerEEversion As Integer
        Dim firstWaitMs As Integer
        Dim tempGAscount, tempGAsPress As Integer
        Select Case m.SensorType
            Case Sensor_Type.IR
                firstWaitMs = 10000
                bolMemoTempSerial = True
                ' Page 62 holds a 16-bit value, low byte first, with an offset of 32768: bytes 3 =
                ' 16 and 4 = 167 give 42768, minus 32768 is 10000, which passes the 5000 to 12000
                ' check.
                bytes = CType(ReadMemory_EE(sensorNo, (62), Sensor_MemType.EEPROM), Byte())
                If Not bytes Is Nothing Then
                    firstWaitMs = (((CInt(bytes(4)) << 8) Or (bytes(3))) - 32768) 'Wartość mierzona w licznikach MK a odwrócona (zwykle wartość ujemna)
                    ' Out-of-range values fall back to 10000, as does a failed read.
                    If firstWaitMs < 5000 Or firstWaitMs > 12000 Then 'ochrona przed wartością nie zainicjowaną-losową
                        firstWaitMs = 10000
                    End If
                    ' When byte 5 is &HFF, byte 6 is replaced before it is stored: &HAA unless the
                    ' module firmware starts with "2.", otherwise 0.
                    If bytes(5) = &HFF And Not GlobalVariables.Modules(sensorNo).Firmware.StartsWith("2.") Then
                        bytes(6) = &HAA
                    ElseIf bytes(5) = &HFF Then
                        bytes(6) = 0
                    End If
                    'To jest wykorzystywane przy zapisywaniu do bazy danych
                    If pMeasureBlocks(block) IsNot Nothing Then
                        pMeasureBlocks(block).CalibPress = firstWaitMs
                        pMeasureBlocks(block).PressCompensType = bytes(6)
                    End If
                End If
                ' Without a measure block for this module, nothing more is read for an IR sensor.
                If pMeasureBlocks(block) Is Nothing Then Exit Select
                If pMeasureBlocks(block).PressCompensType = &H5A Then ' it's CO2 comp press
                    pMeasureBlocks(block).intMaxCalibPts_CO2comp = 1
                    pMeasureBlocks(block).intMaxCalibGases_CO2comp = 1
                    Dim intGasCount As Integer = 0
                    ' Rows 1 to 5 hold up to five gases and row 0 the point values; columns 2 to 6
                    ' hold the five points, and column 1 is set to 0.
                    ReDim pMeasureBlocks(block).arrPressSignals(5, 6)
                    pMeasureBlocks(block).arrPressSignals(0, 1) = 0
                    For i As Integer = 0 To 4
                        ' Pages &HA0 to &HA4: each entry whose byte 6 is 0 is counted and fills
                        ' row 0.
                        bytes = CType(ReadMemory_EE(sensorNo, &HA0 + i, Sensor_MemType.EEPROM), Byte())
                        If Not bytes Is Nothing Then
                            If bytes(6) = 0 Then
                                intGasCount += 1
                                pMeasureBlocks(block).arrPressSignals(0, i + 2) = (((CInt(bytes(4)) << 8) Or (bytes(3))) - 32768)
                            End If
                        End If
                    Next
                    pMeasureBlocks(block).intMaxCalibGases_CO2comp = intGasCount
                    intGasCount = 0
                    For i As Integer = 0 To 4
                        ' Pages &HA5 to &HA9 give the gases. A valid one takes the next free row,
                        ' so rows stay packed while page numbers follow i. Its five points come
                        ' from pages &HAA + 5i to &HAE + 5i; for i = 1 that is &HAF to &HB3.
                        bytes = CType(ReadMemory_EE(sensorNo, &HA5 + i, Sensor_MemType.EEPROM), Byte())
                        If Not bytes Is Nothing Then
                            If bytes(6) = 0 Then
                                intGasCount += 1
                                pMeasureBlocks(block).arrPressSignals(intGasCount, 0) = (((CInt(bytes(4)) << 8) Or (bytes(3))) - 32768)
                                pMeasureBlocks(block).arrPressSignals(intGasCount, 1) = 0
                                For j As Integer = 0 To 4
                                    bytes = CType(ReadMemory_EE(sensorNo, &HAA + (5 * i) + j, Sensor_MemType.EEPROM), Byte())
                                    If bytes IsNot Nothing Then
                                        pMeasureBlocks(block).arrPressSignals(intGasCount, j + 2) = (((CInt(bytes(4)) << 8) Or (bytes(3))) - 32768)
                                    End If
                                Next
                            End If
                        End If
                    Next
                    pMeasureBlocks(block).intMaxCalibPts_CO2comp = intGasCount
                    ' With fewer than two gases or fewer than two points, the type is changed to
                    ' &H55.
                    If pMeasureBlocks(block).intMaxCalibPts_CO2comp < 2 Or pMeasureBlocks(block).intMaxCalibGases_CO2comp < 2 Then
                        pMeasureBlocks(block).PressCompensType = &H55
                    End If
                End If 'CO2 compensation pressure
                ' checkSerialEE picks the source: below version 1 the EEPROM pages, otherwise the
                ' serial EEPROM through Read4BFromSerEE.
                intSerEEversion = checkSerialEE(sensorNo)
                If intSerEEversion < 1 Then
                    bytes = CType(GlobalVariables.pCom.ReadMemory_EE(sensorNo, &H100, Sensor_MemType.EEPROM), Byte())
                Else
                    bytes = CType(GlobalVariables.pCom.Read4BFromSerEE(sensorNo, &HE), Byte())
                End If
                If bytes IsNot Nothing Then
                    intQuality = bytes(6)
                End If
                If intSerEEversion < 1 Then
                    bytes = CType(GlobalVariables.pCom.ReadMemory_EE(sensorNo, &HE, Sensor_MemType.EEPROM), Byte())
                    If bytes IsNot Nothing Then
                        ' Little-endian 16-bit values; both stay 1 when a read fails.
                        tempValue = (bytes(3) + (bytes(4) * 256))
                    End If
                    bytes = CType(GlobalVariables.pCom.ReadMemory_EE(sensorNo, &HF, Sensor_MemType.EEPROM), Byte())
                    If bytes IsNot Nothing Then
                        tempValue2 = (bytes(3) + (bytes(4) * 256))
                    End If
                Else
                    bytes = CType(GlobalVariables.pCom.Read4BFromSerEE(sensorNo, 2), Byte())
                    If bytes IsNot Nothing Then
                        tempValue = (bytes(5) + (bytes(6) * 256))
                        tempValue2 = (bytes(7) + (bytes(8) * 256))
                    End If
                End If ' if SerialEEversion<1
                ' Worked: tempValue 100 and tempValue2 50 give Int(25000 / 50) = 500; with both
                ' reads failed it is 250.
                pMeasureBlocks(block).MeasureRange = Int((250 * tempValue) / tempValue2)
                bytes = CType(ReadMemory_EE(sensorNo, 268, Sensor_MemType.EEPROM), Byte())
                If bytes IsNot Nothing Then
                    ' getBlockName gets byte 4 of page 268 plus 255.
                    pMeasureBlocks(block).CalibGasName = getBlockName(bytes(4) + 255)
                End If
                Exit Select
            Case Sensor_Type.Multi
                If block = 0 Then
                    If pMeasureBlocks(0).SensorCode = SENSOR_CODE.O2_PMAG Then
                        bytes = CType(GlobalVariables.pCom.ReadMemory_EE(adrSMulti, (417), Sensor_MemType.EEPROM), Byte())
                        If bytes IsNot Nothing Then
                            ' Page 417, bytes 5 and 6 with the 32768 offset; a value of 2200 or
                            ' less sets bolPullUpO2Result True. Other sensor codes in block 0 set
                            ' it True without a read.
                            Dim valPullUP As Integer = (bytes(5) + (bytes(6) * 256)) - 32768 'temperaturowa korekcja modułu O2 = Rpullup
                            If valPullUP <= 2200 Then
                                bolPullUpO2Result = True
                            Else : bolPullUpO2Result = False
                            End If
                        End If
                    Else : bolPullUpO2Result = True
                    End If
                End If
                bytes = CType(GlobalVariables.pCom.ReadMemory_EE(adrSMulti, (388), Sensor_MemType.EEPROM), Byte())
                If bytes IsNot Nothing Then
                    ' Both bytes at 255 fall back to 900; a failed read leaves the pressure 0.
                    If bytes(4) = 255 And bytes(3) = 255 Then
                        tempGAsPress = 900
                    Else : tempGAsPress = (CInt(bytes(4)) << 8) Or (bytes(3))
                    End If
                End If
                bytes = CType(GlobalVariables.pCom.ReadMemory_EE(adrSMulti, (391), Sensor_MemType.EEPROM), Byte())
                If bytes IsNot Nothing Then
                    ' Bytes 3 to 5 form a 24-bit value with an offset of 8388608: bytes 0, 0, 128
                    ' give 8388608 minus 8388608, which is 0. All three at 255 fall back to 390; a
                    ' failed read leaves 0.
                    If bytes(5) = 255 And bytes(4) = 255 And bytes(3) = 255 Then
                        tempGAscount = 390
                    Else : tempGAscount = ((CInt(bytes(5)) << 16) Or (CInt(bytes(4)) << 8) Or (bytes(3))) - 8388608
                    End If
                End If
                ' UpdateFlowFactor gets both values even when the reads failed and they are 0.
                UpdateFlowFactor(tempGAsPress, tempGAscount)
                ' Pages 18, 19 and 20 each hold two little-endian words, for TOX1 and TOX2, giving
                ' the SO2, NO and CO compensations; a failed read zeroes both words of that page.
                bytes = CType(GlobalVariables.pCom.ReadMemory_EE(adrSMulti, 18, Sensor_MemType.EEPROM), Byte())
                If bytes IsNot Nothing Then
                    smTOX1_SO2Comp = bytes(3) + (bytes(4) * 256)
                    smTOX2_SO2Comp = bytes(5) + (bytes(6) * 256)
                Else : smTOX1_SO2Comp = 0
                    smTOX2_SO2Comp = 0
                End If
                bytes = CType(GlobalVariables.pCom.ReadMemory_EE(adrSMulti, 19, Sensor_MemType.EEPROM), Byte())
                If bytes IsNot Nothing Then
                    smTOX1_NOComp = bytes(3) + (bytes(4) * 256)
                    smTOX2_NOComp = bytes(5) + (bytes(6) * 256)
                Else : smTOX1_NOComp = 0
                    smTOX2_NOComp = 0
                End If
                bytes = CType(GlobalVariables.pCom.ReadMemory_EE(adrSMulti, 20, Sensor_MemType.EEPROM), Byte())
                If bytes IsNot Nothing Then
                    smTOX1_COComp = bytes(3) + (bytes(4) * 256)
                    smTOX2_COComp = bytes(5) + (bytes(6) * 256)
                Else : smTOX1_COComp = 0
                    smTOX2_COComp = 0
                End If
        End Select

    End Sub
End Class
