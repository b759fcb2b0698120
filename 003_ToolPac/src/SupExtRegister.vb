''' <summary>
''' Licence-server stand-in, the plug-in's one licence piece. There is no licence server here, so it always
''' refuses: no serial number is taken, no activation succeeds, and Validate never passes. It holds no key
''' and no switch.
''' </summary>
Public Class SupExtRegister

    Public Property SerialNumber As String = ""
    Public Property UserName As String = ""
    Public Property Email As String = ""

    Public ReadOnly Property IsValid As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsTrial As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsExpired As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>Reads the product details the licence server would be asked about (none here).</summary>
    Public Sub InitToolpacProductInfo()
    End Sub

    ''' <summary>Reads the stored registration (none here).</summary>
    Public Sub Init()
    End Sub

    ''' <summary>Asks the licence server whether the plug-in may run: refused.</summary>
    Public Function Validate(ByVal AboutDialog As AppAbout) As Boolean
        Return False
    End Function

    ''' <summary>Whether the serial number is one of this product's: no number is accepted.</summary>
    Public Function IsToolpac() As Boolean
        Return False
    End Function

    Public Function Activate() As Boolean
        Return False
    End Function

    Public Function Deactivate() As Boolean
        Return False
    End Function

    Public Function Status() As String
        Return "Not licensed: no licence server is available."
    End Function

End Class
