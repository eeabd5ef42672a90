Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports ABComTCPNete
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ControlTests
    ' The control as a host form holds it: on a shown Form.
    Friend Shared Function Hosted() As ABComTCPe
        Dim host As New Form
        Dim ctl As New ABComTCPe
        host.Controls.Add(ctl)
        host.Show()
        Application.DoEvents()
        Return ctl
    End Function

    <Fact>
    Public Sub ControlLoads()
        Dim ctl As ABComTCPe = Hosted()
        Assert.False(ctl.Visible)
        Assert.False(ctl.DataCommBusy)
    End Sub

    <Fact>
    Public Sub Conversions()
        Dim ctl As ABComTCPe = Hosted()
        Dim d1, d2 As Integer
        ctl.DecToLongFloat(2.5, d1, d2)
        Assert.Equal({&H4020, 0}, {d1, d2})
        Assert.Equal(2.5!, ctl.LongFloatToDec(d1, d2))
        ctl.DecToLongFloat(-0.1, d1, d2)
        Assert.Equal({&HBDCC, &HCCCC}, {d1, d2})
        Assert.Equal(-0.099999994!, ctl.LongFloatToDec(d1, d2))
        ctl.DecToLongFloat(20000000, d1, d2)
        Assert.Equal({&H4B98, &H9680}, {d1, d2})
        ctl.DecToLongFloat(-3.0E+9, d1, d2)
        Assert.Equal({&HCF32, &HD05E}, {d1, d2})
        ctl.DecToLongFloat(0, d1, d2)
        Assert.Equal({0, 0}, {d1, d2})
        Assert.Equal(0!, ctl.LongFloatToDec(d1, d2))

        Dim unsigned As Double
        Assert.Equal(-2, ctl.ByteToLong(New Byte() {255, 255, 255, 254}, unsigned))
        Assert.Equal(4294967294.0, unsigned)
        Dim bytes(4) As Byte
        ctl.LongToByte(&H12345678, bytes, 1)
        Assert.Equal(New Byte() {0, &H56, &H78, &H12, &H34}, bytes)

        Dim signed As Integer
        Dim lng As Integer
        ctl.LongToSIgnedInt(65534, signed)
        Assert.Equal(-2, signed)
        ctl.SignedIntToLong(-2, lng)
        Assert.Equal(65534, lng)
        Assert.Equal(-1L, ctl.UnsignedToLong(4294967295.0))
        Dim dsigned As Long
        ctl.DLongToSIgnedInt(4294967294L, dsigned)
        Assert.Equal(-2L, dsigned)
        Assert.Equal("FC", ctl.MakeLRC(":0103"))
    End Sub

    <Fact>
    Public Sub SerialSettings()
        Dim ctl As ABComTCPe = Hosted()
        Dim portChanges As Integer
        Dim settingsChanges As Integer
        Dim plcTypeChanges As Integer
        Dim portOpenChanges As Integer
        AddHandler ctl.CommPortChange, Sub() portChanges += 1
        AddHandler ctl.SettingsChange, Sub() settingsChanges += 1
        AddHandler ctl.PLCTypeChange, Sub() plcTypeChanges += 1
        AddHandler ctl.PortOpenChange, Sub() portOpenChanges += 1
        ctl.PLCType = ABComTCPe.EnPLCType.EnSLC500
        Assert.Equal(1, plcTypeChanges)
        ctl.CommPort = "COM99"
        ctl.CommBaudRate = 19200
        ctl.CommParity = IO.Ports.Parity.Odd
        ctl.CommDataBits = 7
        ctl.CommStopBits = IO.Ports.StopBits.Two
        Assert.Equal("COM99", ctl.CommPort)
        Assert.Equal(19200, ctl.CommBaudRate)
        Assert.Equal(IO.Ports.Parity.Odd, ctl.CommParity)
        Assert.Equal(7, ctl.CommDataBits)
        Assert.Equal(IO.Ports.StopBits.Two, ctl.CommStopBits)
        Assert.Equal(1, portChanges)
        Assert.Equal(4, settingsChanges)

        ctl.PortOpen = False
        Assert.Equal(1, portOpenChanges)
        Assert.ThrowsAny(Of Exception)(Sub() ctl.PortOpen = True)
        Assert.False(ctl.PortOpen)
        Assert.Equal(1, portOpenChanges)
    End Sub

    <Fact>
    Public Sub SelectedEditorPicksRate()
        Dim ctl As ABComTCPe = Hosted()
        Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(ctl)("CommBaudRate")
        Dim editor As Object = prop.GetEditor(GetType(Drawing.Design.UITypeEditor))
        Assert.IsType(Of SelectedEditor)(editor)
        Dim picker As New DropDownPicker With {.Descriptor = prop, .Pick = 19200}
        Assert.Equal(19200, editor.EditValue(picker, picker, 9600))
    End Sub
End Class

' The designer's side of a drop-down edit: picks Pick from the list the editor shows.
Friend Class DropDownPicker
    Implements ITypeDescriptorContext, IWindowsFormsEditorService
    Public Descriptor As PropertyDescriptor
    Public Pick As Object

    Public Sub DropDownControl(ByVal control As Control) Implements IWindowsFormsEditorService.DropDownControl
        CType(control, ListBox).SelectedItem = Pick
    End Sub
    Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
    End Sub
    Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
        Return DialogResult.None
    End Function
    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        Return Me
    End Function
    Public ReadOnly Property Container As IContainer Implements ITypeDescriptorContext.Container
    Public ReadOnly Property Instance As Object Implements ITypeDescriptorContext.Instance
    Public ReadOnly Property PropertyDescriptor As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
        Get
            Return Descriptor
        End Get
    End Property
    Public Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
        Return True
    End Function
    Public Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
    End Sub
End Class
