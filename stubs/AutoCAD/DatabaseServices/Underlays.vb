' The CAD host stand-in: underlays, a page of an outside file (PDF) shown under the drawing.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ' The file and the item (a PDF page number) an underlay shows.
    Public MustInherit Class UnderlayDefinition
        Inherits DBObject

        Friend _source As String = ""
        Friend _item As String = ""
        Friend _loaded As Boolean

        Public Property SourceFileName As String
            Get
                Return _source
            End Get
            Set(value As String)
                _source = If(value, "")
            End Set
        End Property

        Public Property ItemName As String
            Get
                Return _item
            End Get
            Set(value As String)
                _item = If(value, "")
            End Set
        End Property

        Public ReadOnly Property Loaded As Boolean
            Get
                Return _loaded
            End Get
        End Property

        Public Sub Load(password As String)
            If Not IO.File.Exists(_source) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.FileNotFound, ErrorStatus), "eFileNotFound")
            _loaded = True
        End Sub

        ' The named objects dictionary key of the definitions of that kind: ACAD_PDFDEFINITIONS for PdfDefinition.
        Public Shared Function GetDictionaryKey(type As Type) As String
            Return "ACAD_" & type.Name.Replace("Definition", "").ToUpperInvariant() & "DEFINITIONS"
        End Function
    End Class

    Public Class PdfDefinition
        Inherits UnderlayDefinition
    End Class

    ' An underlay placed in the drawing: its definition, insertion point, scale and rotation.
    Public MustInherit Class UnderlayReference
        Inherits Entity

        Friend _position As Point3d
        Friend _scale As New Scale3d(1, 1, 1)
        Friend _rotation As Double
        Friend _defId As ObjectId

        Public Property DefinitionId As ObjectId
            Get
                Return _defId
            End Get
            Set(value As ObjectId)
                _defId = value
            End Set
        End Property

        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property

        Public Property ScaleFactors As Scale3d
            Get
                Return _scale
            End Get
            Set(value As Scale3d)
                _scale = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return _rotation
            End Get
            Set(value As Double)
                _rotation = value
            End Set
        End Property
    End Class

    Public Class PdfReference
        Inherits UnderlayReference
    End Class

End Namespace
