Namespace My.Resources
    ''' <summary>
    ''' The control's pictures from Resources.resx.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New System.Resources.ResourceManager("ABComTCPNete.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ' A blank placeholder of 233 x 102.
        Friend ReadOnly Property ABComNetEthernetBgslc() As System.Drawing.Bitmap
            Get
                Return ResourceManager.GetObject("ABComNetEthernetBgslc")
            End Get
        End Property
    End Module
End Namespace
