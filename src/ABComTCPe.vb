Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Drawing.ToolboxBitmap(GetType(ABComTCPe), "ABCommNetEthernetslcsm.bmp")> _
Partial Public Class ABComTCPe
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The serial port and the three timers were created with this container. Disposing it
            ' disposes them too, which closes the port and stops the timers.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base control is disposed even if disposing a component
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MSComm2 = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'MSComm2
        '
        Me.MSComm2.DtrEnable = True
        Me.MSComm2.Parity = System.IO.Ports.Parity.Even
        Me.MSComm2.RtsEnable = True
        '
        'Timer1
        '
        '
        'Timer2
        '
        '
        'Timer3
        '
        '
        'ABComTCPe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.ABComNetEthernetBgslc
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Name = "ABComTCPe"
        Me.Size = New System.Drawing.Size(233, 102)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MSComm2 As System.IO.Ports.SerialPort
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer

#Region "consts"
    '-------------------------for Public use Linear Types ------
    Public Event RS485ModeChange As RS485ModeChangeEventHandler
    Public Event ComHandshakingChange As ComHandshakingChangeEventHandler
    Public Event SettingsChange As SettingsChangeEventHandler
    Public Event EnabledChange As EnabledChangeEventHandler
    Public Event RTSEnableChange As RTSEnableChangeEventHandler
    Public Event DTREnableChange As DTREnableChangeEventHandler
    Public Event CommPortChange As CommPortChangeEventHandler
    Public Event ModBusModeChange As ModBusModeChangeEventHandler
    Public Event AddressChange As AddressChangeEventHandler
    Public Event PLCTypeChange As PLCTypeChangeEventHandler
    Public Event PortOpenChange As PortOpenChangeEventHandler
    Public Event NumOfReadRetriesChange As NumOfReadRetriesChangeEventHandler
    Public Event NumOfWriteRetriesChange As NumOfWriteRetriesChangeEventHandler
    '-----------------------------------------------------

    Dim LastLclTNS As Integer
    Public WordOrder As WordOrderStruct

    Private vNumOfReadRetries As Short

    Private vNumOfWriteRetries As Short


    Private xactionID As Integer
    Private packetNum As Integer

    ''' <summary>
    ''' VB gives the upper bound, so this array has 9 bytes, indexes 0 to 8.
    ''' </summary>
    Private SessionHandleBytes(8) As Byte
    Private sessionHandle As Integer
    ''' <summary>
    ''' Holds 5 bytes, indexes 0 to 4.
    ''' </summary>
    Private ConnectionID(4) As Byte

    Friend m_CommWaitTimeout As Integer = 500
    Dim m_ScanReadEnable As Boolean
    Dim m_ScanWriteEnable As Boolean
    Dim m_TriggerSendRecMessageEvent As Boolean = False

    '-----------------------------------------------------

    Dim m_IPaddress As String = "0.0.0.0"

    Dim m_TCPport As Integer = 2222

    Dim m_PLC_CPU_SlotLocation As Short = 0

    Dim m_ModBusMode As EnModBusMode = EnModBusMode.Rtu

    Dim m_RS485Mode As EnRS485Mode = EnRS485Mode.OFF

    Dim m_PLCType As EnPLCType = EnPLCType.EnControlLogix

    Dim m_Address As Integer = 0

    Dim m_node As Integer = 0

    Dim m_NumOfReadRetries As Short = 0

    Dim m_NumOfWriteRetries As Short = 0

    Dim m_PortOpen As Boolean = False


    Dim m_Settings As String

    Dim m_CommPort As String = "COM1"

    Dim m_Appearance As Short

    Dim m_BackColor As Integer

    Dim m_ForeColor As Integer

    Dim m_Enabled As Boolean

    Dim m_Font As System.Drawing.Font

    Dim m_BackStyle As Short

    Dim m_BorderStyle As Short

    ''' <summary>
    ''' Holds 11 elements, indexes 0 to 10.
    ''' </summary>
    Dim g(10) As ABDriver.Tags      'array of class ptr to plc tag objects

    ''' <summary>
    ''' Holds 501 entries, indexes 0 to 500.
    ''' </summary>
    Dim CModData(500) As Object         'MODBUS DATA TABLE

    Dim ModData() As Integer            'temp intermediary buffer
    Dim PubPLCType As Short             'local (to this dll) for public PLC type
    Dim FloatReadWrite As Boolean = False 'true if read/write data is float REAL


    Dim FuncName As String
    Dim MainProgramName As String

    Dim reply As String                 'incoming data array
    Dim Rdone As Short                  'read completion flag
    Dim Wdone As Short                  'write completion flag
    Dim Wnext As Short                  'next write element
    Dim RWdoneTimer As Date
    Dim WriteWaitTimer As Date
    ' for control of continuous READS
    Dim Rpending As Short               'read request activated (pending); 
    ' becomes pending = 1 as soon as it begins
    Dim Rnext As Short                  'next read element

    Dim gl As Short                     'time to next read check

    Dim debug1 As Object                'used for debugging
    Dim Pub_ioType As Short
    Dim Offset As Integer
    Dim MOD_FUNC As Short
    Dim ModExAddMode As Boolean
    Dim ModFuncEx As Short
    Dim ModAdr As Short
    Dim ModAdd As Short
    ''' <summary>
    ''' Holds 101 entries, indexes 0 to 100.
    ''' </summary>
    Dim resp(100) As Integer
    Dim NumOfPtsToRead As Short
    Dim PLCAdd As Short
    ''' <summary>
    ''' BuffAddress and BuffValue both hold 51 entries, indexes 0 to 50.
    ''' </summary>
    Dim BuffAddress(50) As Object
    Dim BuffValue(50) As Integer
    Dim BuffIncr As Short
    Dim BuffPtr As Short
    Dim GES As Object
    Dim Current_Part_Num As Object
    Dim Fault As Short
    Dim ClrFlt As Short
    Dim FAULT_PART As Short
    Dim failure_reason As Object
    Dim NumOfWrites As Integer
    Dim NumOfWResps As Integer
    Dim NumOfRResps As Integer
    Dim NumOfReads As Integer
    Dim loop_knt As Short
    Dim RWdoneCnts As Short
    Dim ModbusPlus As Short
    Dim PLC_Type As Short               'moved from comm form

    Dim RWTimer As Date
    Dim RespTimer As Date
    Dim RespDiffTime As Double

    Dim RWTimerT As Date
    Dim RespTimerT As Date
    Dim RespDiffTimeT As Double

    Dim dumtsts As Short
    Dim dumtstr As Short
    Dim StopScan As Boolean
    Dim LogEnabled As Short
    Dim ModCommComplete As Boolean


    Dim ReadLockOut As Boolean
    Dim RespModErr As Short

    Dim gsctmr As Single

    Dim ReadScanLast As Boolean
    Dim ReadLastDevice As Short
    Dim ReadLastAddress As Object
    Dim ReadDeviceError As Object

    Dim ModemConnectedStatus As Boolean
    Dim ModemCarrierDetectStatus As Boolean
    Dim ModemData(20) As Object
    Dim ModemInitMode As Boolean

    Dim StartTme As Double

#End Region

    Private Sub ABComTCPe_InitProperties(ByVal Sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles Me.InitProperties
    End Sub

    Private Sub ABComTCPe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' WordOrder is a public field. These values are only set here, so callers reading it
        ' before Load get the type's default values.
        WordOrder.ioWord = enIODataType.ioWord
        WordOrder.ioFloatLowByteFirst = enIODataType.ioFloatLowByteFirst
        WordOrder.ioFloatHighByteFirst = enIODataType.ioFloatHighByteFirst
        WordOrder.ioDFloatLowByteFirst = enIODataType.ioDFloatLowByteFirst
        WordOrder.ioDFloatHighByteFirst = enIODataType.ioDFloatHighByteFirst
        WordOrder.ioString = enIODataType.ioString

        ' The enum value is narrowed to Short.
        PubPLCType = m_PLCType          'set local variable
        ' PLCAdd is Short, so an Address outside -32768..32767 makes Load throw an overflow error.
        PLCAdd = m_Address

        Rdone = -1

        ModBusModePub = m_ModBusMode
        dpath = ""
        SystemPath = SystemDirectory()
        CheckKeycodes()

        DemoTime = Now
        UserControl_Initialize()

        ' Both timeouts are fixed here at 500 ms. Changing CommWaitTimeout does not change them.
        MSComm2.ReadTimeout = 500
        MSComm2.WriteTimeout = 500
        ' At run time the control is never shown. In the designer the timers stay off so they do
        ' not tick while the form is being edited.
        If Not DesignMode Then
            Me.Visible = False

        Else
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False


        End If

        ' Resets the completion flags so that DataCommBusy reads False once Load finishes.
        ' Rpending and Wnext are still at their default of 0.
        Rdone = -1
        Wdone = -1
        ClrFlt = 0
        tcpip.Select()

    End Sub

    Private Sub UserControl_Initialize()
        SetupABDriver()
        Timer1.Interval = m_CommWaitTimeout
        Timer2.Interval = m_CommWaitTimeout
        Timer3.Interval = m_CommWaitTimeout
        Timer1.Start()
        Timer2.Start()
        Timer3.Start()
    End Sub

    ' Read watchdog: a transfer outstanding longer than CommWaitTimeout is given up.
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Rdone = 0 And (Now - RWdoneTimer).TotalMilliseconds > m_CommWaitTimeout Then
            Rdone = -1
            Rpending = 0
        End If
    End Sub

    ' Write completion: an ended write goes back to idle.
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If Wnext = -1 And Rdone = -1 Then
            Wnext = 0
            Wdone = -1
            ReadLockOut = False
            ModCommComplete = True
        End If
    End Sub

    ' Completion report
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        If ModCommComplete Then
            ModCommComplete = False
            EventComComplete()
        End If
    End Sub

    Private Function ReadModRegsTCP_rtu(ByRef slave As Short, ByRef Add As Object, ByRef NumOfRegs As Short) As Short

    End Function

#Region "Properties"
    Public Property DataCommBusy() As Boolean
        Get
            ' Idle only when no read is pending, both completion flags are back at -1 and no write
            ' element is queued. Any other combination counts as busy. The getter also stores the
            ' result in ReadLockOut, so even reading this property changes state.
            If Rpending = 0 And Rdone = -1 And Wdone = -1 And Wnext = 0 Then
                ReadLockOut = False
            Else
                ReadLockOut = True
            End If
            DataCommBusy = ReadLockOut
        End Get
        Set(ByVal value As Boolean)
            ' Setting True only sets ReadLockOut. The next read of this property recomputes it
            ' from the flags, so True does not stick. Setting False forces all four flags back to
            ' the idle values the getter checks for.
            ReadLockOut = value
            If value = False Then
                Rpending = 0
                Rdone = -1
                Wdone = -1
                Wnext = 0
            End If

        End Set
    End Property

    'Properties

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Category("Settings for Comm Port")> _
    <System.ComponentModel.Description("Comm port name ")> _
    <System.ComponentModel.Editor(GetType(SelectedEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CommPort() As String
        Get
            Return m_CommPort
        End Get
        Set(ByVal value As String)
            ' The serial port gets the name first: SerialPort throws if PortName is changed while
            ' the port is open, and then the stored name stays and CommPortChange is not raised.
            MSComm2.PortName = value
            m_CommPort = value
            RaiseEvent CommPortChange()
        End Set
    End Property

    <System.ComponentModel.Category("PLC")> _
    <System.ComponentModel.Description("CPU slot loction in backplane, usually 0 ")> _
    Public Property PLC_CPU_SlotLocation() As Short
        Get
            Return m_PLC_CPU_SlotLocation
        End Get
        Set(ByVal value As Short)
            m_PLC_CPU_SlotLocation = value
        End Set
    End Property

    <System.ComponentModel.Category("PLC")> _
    <System.ComponentModel.Description("PLC type ")> _
    Public Property PLCType() As EnPLCType
        Get
            Return m_PLCType
        End Get
        Set(ByVal value As EnPLCType)
            m_PLCType = value
            ' Keeps PubPLCType equal to m_PLCType after Load. ABComTCPe_Load copies it once at
            ' startup.
            PubPLCType = m_PLCType      'Local PLC type
            RaiseEvent PLCTypeChange()
        End Set
    End Property


    <System.ComponentModel.Category("PLC")> _
    <System.ComponentModel.Description("PLC IP address ")> _
    Public Property IPaddress() As String
        Get
            Return m_IPaddress
        End Get
        Set(ByVal value As String)
            m_IPaddress = value
        End Set
    End Property


    <System.ComponentModel.Category("PLC")> _
    <System.ComponentModel.Description("PLC Port ")> _
    Public Property TCPport() As Integer
        Get
            Return m_TCPport
        End Get
        Set(ByVal value As Integer)
            m_TCPport = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property PortOpen() As Boolean
        Get
            ' Reports the serial port's real state, not the value last assigned, so m_PortOpen and
            ' this getter can disagree.
            Return MSComm2.IsOpen
        End Get
        Set(ByVal value As Boolean)
            m_PortOpen = value
            If m_PortOpen = True Then
                ' SerialPort.Open throws if the port is already open or PortName cannot be opened.
                ' m_PortOpen is already True by then.
                MSComm2.Open()
            Else
                MSComm2.Close()
            End If
            RaiseEvent PortOpenChange()

        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    Public Property CommWaitTimeout() As Integer
        Get
            Return m_CommWaitTimeout
        End Get
        Set(ByVal value As Integer)
            m_CommWaitTimeout = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    Public Property NumOfReadRetries() As Short
        Get
            Return m_NumOfReadRetries
        End Get
        Set(ByVal value As Short)
            m_NumOfReadRetries = value
            RaiseEvent NumOfReadRetriesChange()
            ' Handlers of NumOfReadRetriesChange run before vNumOfReadRetries is updated. During
            ' the event they see the new m_ value but the old v value.
            vNumOfReadRetries = m_NumOfReadRetries
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property NumOfWriteRetries() As Short
        Get
            Return m_NumOfWriteRetries
        End Get
        Set(ByVal value As Short)
            m_NumOfWriteRetries = value
            RaiseEvent NumOfWriteRetriesChange()
            ' Same order as for read retries: vNumOfWriteRetries is set only after
            ' NumOfWriteRetriesChange has been raised.
            vNumOfWriteRetries = m_NumOfWriteRetries
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Category("Settings for Comm Port")> _
    <System.ComponentModel.Description("Comm Baudrate ")> _
    <System.ComponentModel.Editor(GetType(SelectedEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CommBaudRate() As Integer
        Get
            Return MSComm2.BaudRate
        End Get
        Set(ByVal value As Integer)
            MSComm2.BaudRate = value
            ' SettingsChange is raised only after the new value is on the serial port. m_Settings
            ' and CommSettings are not changed by this.
            RaiseEvent SettingsChange()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Category("Settings for Comm Port")> _
        <System.ComponentModel.Description("Comm StopBits ")> _
    Public Property CommStopBits() As System.IO.Ports.StopBits
        Get
            Return MSComm2.StopBits
        End Get
        Set(ByVal value As System.IO.Ports.StopBits)
            MSComm2.StopBits = value
            RaiseEvent SettingsChange()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
       <System.ComponentModel.Category("Settings for Comm Port")> _
       <System.ComponentModel.Description("Comm Parity ")> _
    Public Property CommParity() As System.IO.Ports.Parity
        Get
            Return MSComm2.Parity
        End Get
        Set(ByVal value As System.IO.Ports.Parity)
            MSComm2.Parity = value
            RaiseEvent SettingsChange()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
     <System.ComponentModel.Category("Settings for Comm Port")> _
     <System.ComponentModel.Description("Comm DataBits ")> _
     <System.ComponentModel.Editor(GetType(SelectedEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CommDataBits() As Integer
        Get
            Return MSComm2.DataBits
        End Get
        Set(ByVal value As Integer)
            MSComm2.DataBits = value
            RaiseEvent SettingsChange()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property CommDTREnable() As Boolean
        Get
            Return MSComm2.DtrEnable
        End Get
        Set(ByVal value As Boolean)
            MSComm2.DtrEnable = value
            RaiseEvent DTREnableChange()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Category("Settings for Comm Port")> _
    <System.ComponentModel.Description("Comm port Settings ")> _
    <System.ComponentModel.Editor(GetType(SelectedEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CommSettings() As String
        Get
            Return m_Settings
        End Get
        Set(ByVal value As String)
            ' Only stores the text. The serial port settings are not changed from it.
            m_Settings = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property CommRTSEnable() As Boolean
        Get
            Return MSComm2.RtsEnable
        End Get
        Set(ByVal value As Boolean)
            MSComm2.RtsEnable = value
            RaiseEvent RTSEnableChange()
        End Set
    End Property

    Public Property TriggerSendRecMessageEvent() As Boolean
        Get
            Return m_TriggerSendRecMessageEvent
        End Get
        Set(ByVal value As Boolean)
            m_TriggerSendRecMessageEvent = value
        End Set
    End Property
#End Region

    Public Event CommComplete As CommCompleteEventHandler
    Public Event CommCompleteEx As CommCompleteExEventHandler
    Public Event CommEventModem As CommEventModemEventHandler
    Public Event CommSendBytes As CommSendBytesEventHandler
    Public Event CommRecBytes As CommRecBytesEventHandler


    Public Event DblClick As DblClickEventHandler
    Public Event InitProperties As InitPropertiesEventHandler
    Dim ErrorStr As String
    Dim RespStatus As Short
    Dim RespExpectedRetQuan As Short
    Dim ModBusModePub As Short

End Class
