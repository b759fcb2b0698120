' The CAD host stand-in: the font description a text style carries.
Namespace Autodesk.AutoCAD.GraphicsInterface

    Public Structure FontDescriptor
        Private ReadOnly _face As String
        Private ReadOnly _bold, _italic As Boolean

        Friend Sub New(typeFace As String, bold As Boolean, italic As Boolean)
            _face = typeFace : _bold = bold : _italic = italic
        End Sub

        ''' <summary>
        ''' The character set and pitch-and-family are dropped here, unlike AutoCAD, which keeps
        ''' both as properties.
        ''' </summary>
        Public Sub New(fontTypeface As String, bold As Boolean, italic As Boolean, characterSet As Integer, pitchAndFamily As Integer)
            Me.New(fontTypeface, bold, italic)
        End Sub

        Public ReadOnly Property TypeFace As String
            Get
                Return If(_face, "")
            End Get
        End Property

        Public ReadOnly Property Bold As Boolean
            Get
                Return _bold
            End Get
        End Property

        Public ReadOnly Property Italic As Boolean
            Get
                Return _italic
            End Get
        End Property
    End Structure

End Namespace
