''' <summary>
''' Drop-down editor for the serial port properties: lists the values the edited property takes
''' and returns the one picked.
''' </summary>
Public Class SelectedEditor
    Inherits System.Drawing.Design.UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService
        Dim lst As New System.Windows.Forms.ListBox
        Dim Rates() As Integer = {300, 600, 1200, 2400, 4800, 9600, 14400, 19200, 38400, 57600, 115200}
        Dim Rate As Integer

        edSvc = provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService))
        Select Case context.PropertyDescriptor.Name
            Case "CommPort"
                lst.Items.AddRange(System.IO.Ports.SerialPort.GetPortNames())
            Case "CommDataBits"
                lst.Items.AddRange(New Object() {5, 6, 7, 8})
            Case "CommSettings"
                For Each Rate In Rates
                    lst.Items.Add(Rate & ",e,8,1")
                Next
            Case Else
                For Each Rate In Rates
                    lst.Items.Add(Rate)
                Next
        End Select
        lst.SelectedItem = value
        AddHandler lst.Click, Sub() edSvc.CloseDropDown()
        edSvc.DropDownControl(lst)
        If lst.SelectedItem IsNot Nothing Then
            value = lst.SelectedItem
        End If
        Return value
    End Function
End Class
