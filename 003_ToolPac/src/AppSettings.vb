' Declares the controls and private state of the AppSettings form; as a partial class, its other
' parts share every field declared here.
Imports System.Windows.Forms.VisualStyles
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class AppSettings
    Inherits System.Windows.Forms.Form

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets any method of the class attach to these panels' events through a Handles
    ''' clause, and Friend makes them reachable from the whole assembly.
    ''' </summary>
    Friend WithEvents ReaLyo As TableLayoutPanel
    Friend WithEvents SnkLyo As TableLayoutPanel
    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents SwtLyo As TableLayoutPanel
    Friend WithEvents CntLyo As TableLayoutPanel
    Friend WithEvents DatLyo As TableLayoutPanel
    Friend WithEvents OthLyo As TableLayoutPanel
    Friend WithEvents VarLyo As TableLayoutPanel
    Friend WithEvents LayLyo As TableLayoutPanel
    Friend WithEvents CmdLyo As TableLayoutPanel
    Friend WithEvents CmdOne As ToolStripSeparator
    Friend WithEvents IsoLyo As TableLayoutPanel
    Friend WithEvents LitLyo As TableLayoutPanel
    Friend WithEvents DrwLyo As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents GenPan As TableLayoutPanel
    Friend WithEvents StaLyo As TableLayoutPanel
    Friend WithEvents IntLyo As TableLayoutPanel
    ''' <summary>
    ''' The combo column offers each cell a choice from its item list, while the text column takes
    ''' free text.
    ''' </summary>
    Friend WithEvents _Variable As DataGridViewComboBoxColumn
    Friend WithEvents _Value As DataGridViewTextBoxColumn
    Friend WithEvents Label18 As Label
    ''' <summary>
    ''' A NumericUpDown keeps its Value between its Minimum and Maximum.
    ''' </summary>
    Friend WithEvents HtmImg As NumericUpDown

    ''' <summary>
    ''' Until assigned, the two strings hold Nothing and the two Booleans hold False.
    ''' </summary>
    Private AppPth As String
    Private IsInit As Boolean
    Private VarFil As String
    Private VarChg As Boolean

End Class
