' Pending: the dialogs, palette controls and command helpers that no file holds yet. Each area issue
' writes its pieces in their own files and deletes them here; nothing here counts as done.
Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.EditorInput

Public Class AnnBackMask
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnEditMulti
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnEncrypt
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnFindReplace
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnGenNotes
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnIncrFill
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnKeyNotes
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnNumWords
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnStripCodes
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnStyleMerge
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AnnSurround
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AppIdDelete
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AppIdRename
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AttEvaluation
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AttGridEdit
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AttMultiline
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AttOrder
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class AttPopulate
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkDataExport
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkDataLinkMgr
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkDefManager
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkDetach
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkInsertIncr
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkInsertOnObj
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkLegend
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkMultiWrite
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkPoints
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkRedefine
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkReview
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkSelectAtt
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class BlkSumReport
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DimOverride
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DimReport
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFltDwgStrip
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFltKeyboard
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFltLayerState
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFltNumPad
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFltOsnaps
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFltPickList
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFltRelative
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisFormatScreen
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisOrderByLayer
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class DisVueSetLayout
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class FldEditor
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class FldLabelObj
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class FldQuickCustom
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class GenDwgNotes
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgAttach
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgBindMul
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgBindSng
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
    Public BlkNam As String
    Public InsBlk As Boolean
End Class

Public Class ImgBrowse
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgCaptureIns
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgCatalog
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgCharExtract
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgEditor
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgExifEditor
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgFax
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgJoin
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgPdfImport
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgProcessor
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgSplit
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgVecMul
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ImgVecSng
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class InqColorsUsed
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class InqDetailList
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class InqDotNet
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class InqGridList
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class InqPstComp
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class InqPstList
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LayLibrarian
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LayManager
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LayProperties
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LayReport
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LayStateComp
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LayStateQsave
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LtypeLegend
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LtypeManager
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LtypeScale
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LyoBatchProc
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LyoManager
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LyoSaveFile
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LyoSelect
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LyoUnderlay
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class LyoViewPortLayVis
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ObjDataEdit
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ObjGroupDia
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ObjHyperEdit
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ObjManager
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ObjNudge
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ObjPropGrid
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class ObjUnErase
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PlotFileMgr
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PlotMailMerge
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PntExport
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PolyDirection
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PolyEditElev
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PolyEditor
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PolyGradeRep
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PolyMetsBnds
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class PolyVtxEditDia
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
    Public VtxEas As TextBox
    Public VtxElv As TextBox
    Public VtxNor As TextBox
End Class

Public Class QuickKeys
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class TblCalendar
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class TblConvBlock
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class TblConvText
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class TblCreateNew
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class TblSortRows
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class TblSubSelection
    Inherits UserControl
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class VariableEdit
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class XrefAttach
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class XrefDetach
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class XrefExtract
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class XrefLookup
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class XrefManager
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Class XrefOpen
    Inherits Form
    Public Sub New()
        Throw New NotImplementedException("pending")
    End Sub
End Class

Public Module BlkCmdUtils
    Public Sub DataImport()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub DynToStatic()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Minsert()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Scale()
        Throw New NotImplementedException("pending")
    End Sub
End Module

Public Module HatchCmdUtils
    Public Sub SetCurrent()
        Throw New NotImplementedException("pending")
    End Sub
End Module

Public Module LayCmdUtils
    Public Sub SetCurrent()
        Throw New NotImplementedException("pending")
    End Sub
End Module

Public Module ObjGroupCmd
    Public Sub ObjGrpCmd()
        Throw New NotImplementedException("pending")
    End Sub
End Module

Public Module PathCmdUtils
    Public Sub Segment()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Break()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ConvertType()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Fillet()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Project()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Scale()
        Throw New NotImplementedException("pending")
    End Sub
End Module

Public Module PendingCmdUtils
    Public Sub AltUnits()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub AppIdList()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Area2Point()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub AttrAcquire()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub AttrElevate()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub AttrMove()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub AttrQuick()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub AttrSetCmd()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Audit()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub BreatAtPoint()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub BufferOffset()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ChangePathType()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Close()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ClosestObject()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ClosestTo()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ClosestTwoObjects()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub CollectPoints()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ConvexHull()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub CoordPrecision()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub CountBylayer()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub CountInserts()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub DeleteAll()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Densify()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Difference()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Dist2Point()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub DistCalculator()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub DistOnObject()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub DistPrecision()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub DrawingReport()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub DynVisToStd()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Elevations()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub EraseObjects()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ExplodeToFaces()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ExportTo(A1 As Object)
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ExtrudePath()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub FlagOverride()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Follow()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Grade()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ImportFrom(A1 As Object)
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Insert()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub InsertImage()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub InsertMulti()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub InsertSingle()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub JoinTwo()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub JoinTwoDims()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub LayerByAttr()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub LayerCompare()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub LeaderToMleader()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Linear()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub LinearToLeader()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub MakeAnonymous()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub MakePattern()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Mark()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub MoveObjects()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub NestedList()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Origin()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Output()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub PdfPages()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub PntStaOffset()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub PointFile()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ProfileProps()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub PurgeUnused()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub QuarterSnap()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub RectangleList()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub RectConvert()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Redefine()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub RegionToPoly()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ReInsert()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub RemoveArcs()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Replacement()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub RestoreArcs()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub RestoreBounds()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Reverse()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ScaleCopy()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub SelectBy()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub SelectObjects()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub SetClkWise()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ShapeFile()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub SolidToOther(A1 As Object)
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub SpaceToggle()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Stats()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Straighten()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub StripCodes()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub StyleScale()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub SvgExport()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TableProcess(A1 As Object)
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TableRestore(A1 As Object)
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TagEdit()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TextToAttDef()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TextToAttMulti()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TextToLeader()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TextToMtextMulti()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub TextToMtextSingle()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub UpdateAllBlocks()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub UpdateDataSource()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub VectorBlock()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ViewConvert()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ViewSelect()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub Weed()
        Throw New NotImplementedException("pending")
    End Sub
    Public Sub ZoomCommand()
        Throw New NotImplementedException("pending")
    End Sub
End Module
