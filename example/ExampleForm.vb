''' <summary>
''' The README's example: a form holding one ABComTCPe. Arguments: IP address, port, then ADDR=VALUE
''' pairs, each written to the PLC once the form is shown.
''' </summary>
Public Class ExampleForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly Plc As New ABComTCPNete.ABComTCPe
    Private ReadOnly Arguments() As String

    Public Shared Sub Main(ByVal args() As String)
        System.Windows.Forms.Application.Run(New ExampleForm(args))
    End Sub

    Public Sub New(ByVal args() As String)
        Arguments = args
        Controls.Add(Plc)
    End Sub

    Private Sub ExampleForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim pair() As String
        Dim i As Integer
        Plc.IPaddress = Arguments(0)
        Plc.TCPport = Arguments(1)
        Plc.TCPconnect()
        For i = 2 To Arguments.Length - 1
            pair = Arguments(i).Split("="c)
            Console.WriteLine(Arguments(i) & " -> " & Plc.WritePLC(pair(0), Val(pair(1))) & " " & Plc.ReadErrors())
        Next
        Plc.TCPClose()
        Close()
    End Sub
End Class
