Namespace My.Resources

    ''' <summary>
    ''' The program's own strings, read from Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        Friend Property Culture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property LicenseExpiredMessage As String
            Get
                Return ResourceManager.GetString("LicenseExpiredMessage", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_ProgramName As String
            Get
                Return ResourceManager.GetString("Main_ProgramName", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_UnknownArgumentCount01 As String
            Get
                Return ResourceManager.GetString("Main_UnknownArgumentCount01", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_UnknownArgumentCount02 As String
            Get
                Return ResourceManager.GetString("Main_UnknownArgumentCount02", Culture)
            End Get
        End Property

        Friend ReadOnly Property LeaseAccStandardIFRS16 As String
            Get
                Return ResourceManager.GetString("LeaseAccStandardIFRS16", Culture)
            End Get
        End Property

    End Module
End Namespace
