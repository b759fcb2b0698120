' The tab control of the plug-in's dialogs (AppSettings, AcdDwgDetails).
Public Class TabControlX
    Inherits TabControl
End Class
