''' <summary>
''' Default values of the application settings.
''' </summary>
Public Module AppDefault

    ''' <summary>Whether the layer of highlighted objects is displayed (stored setting, off when never set).</summary>
    Public Property LayLitObj As Boolean
        Get
            Return CBool(GenRegistry.RegGetValue("ToolPac", "AppGenSet", "LayLit", False))
        End Get
        Set(ByVal value As Boolean)
            GenRegistry.RegPutValue("ToolPac", "AppGenSet", "LayLit", value)
        End Set
    End Property

End Module
