' Defines the argument types that carry Excel application, workbook, window and sheet events, plus
' a tracer that subscribes one shared handler to each of 23 events on ExcelEvents. The argument
' classes form a small hierarchy: sheet args hold the sheet as Object, window args hold workbook
' and window, and workbook args hold the workbook. Sheet delete, rename, copy and cross-workbook
' args extend ExtendedWorkbookEventArgs with names. Members are set once in constructors and
' read-only, except the two Cancel flags. Attach may be called repeatedly because it detaches
' first, and Detach removes exactly what Attach added.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Galtario.API
Imports Galtario.Data

Namespace Galtario.ExcelEvents

'''<summary>
'''  For debugging purposes this class provides tracers to the various events of ExcelEvents.
'''  To debug Excel events, call ExcelEventTracer.Attach and later ExcelEventTracer.Detach.
'''</summary>
Friend NotInheritable Class ExcelEventTracer
    ''' <summary>
    ''' The private constructor prevents instances; every member is shared.
    ''' </summary>
    Private Sub New()
        'only shared members
    End Sub

    ''' <summary>
    ''' Detaching first means a repeated Attach leaves one subscription per event, because
    ''' RemoveHandler for a handler that is not attached has no effect on ordinary events.
    ''' </summary>
    Friend Shared Sub Attach()
        Detach()
        AddHandler ExcelEvents.WindowActivate, AddressOf ExcelEvent_WindowActivate
        AddHandler ExcelEvents.WindowDeactivate, AddressOf ExcelEvent_WindowDeactivate
        AddHandler ExcelEvents.WindowResize, AddressOf ExcelEvent_WindowResize
        AddHandler ExcelEvents.WorkbookOpen, AddressOf ExcelEvent_WorkbookOpen
        AddHandler ExcelEvents.WorkbookNew, AddressOf ExcelEvent_WorkbookNew
        AddHandler ExcelEvents.WorkbookBeforeSave, AddressOf ExcelEvent_WorkbookBeforeSave
        AddHandler ExcelEvents.WorkbookAfterSave, AddressOf ExcelEvent_WorkbookAfterSave
        AddHandler ExcelEvents.WorkbookBeforeClose, AddressOf ExcelEvent_WorkbookBeforeClose
        AddHandler ExcelEvents.WorkbookClose, AddressOf ExcelEvent_WorkbookClose
        AddHandler ExcelEvents.WorkbookActivate, AddressOf ExcelEvent_WorkbookActivate
        AddHandler ExcelEvents.WorkbookDeactivate, AddressOf ExcelEvent_WorkbookDeactivate
        AddHandler ExcelEvents.WorkbookRename, AddressOf ExcelEvent_WorkbookRename
        AddHandler ExcelEvents.WorkbookNewSheet, AddressOf ExcelEvent_WorkbookNewSheet
        AddHandler ExcelEvents.SheetActivate, AddressOf ExcelEvent_SheetActivate
        AddHandler ExcelEvents.SheetDeactivate, AddressOf ExcelEvent_SheetDeactivate
        AddHandler ExcelEvents.SheetChange, AddressOf ExcelEvent_SheetChange
        AddHandler ExcelEvents.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
        AddHandler ExcelEvents.SheetPivotTableUpdate, AddressOf ExcelEvent_SheetPivotTableUpdate
        AddHandler ExcelEvents.SheetDelete, AddressOf ExcelEvent_SheetDelete
        AddHandler ExcelEvents.SheetRename, AddressOf ExcelEvent_SheetRename
        AddHandler ExcelEvents.SheetCopy, AddressOf ExcelEvent_SheetCopy
        AddHandler ExcelEvents.SheetCrossCopy, AddressOf ExcelEvent_SheetCrossCopy
        AddHandler ExcelEvents.SheetCrossMove, AddressOf ExcelEvent_SheetCrossMove
    End Sub

    ''' <summary>
    ''' Removes the same 23 handlers Attach adds; the handlers are shared methods, so each AddressOf
    ''' yields a delegate equal to the one added, and removal matches it.
    ''' </summary>
    Friend Shared Sub Detach()
        RemoveHandler ExcelEvents.WindowActivate, AddressOf ExcelEvent_WindowActivate
        RemoveHandler ExcelEvents.WindowDeactivate, AddressOf ExcelEvent_WindowDeactivate
        RemoveHandler ExcelEvents.WindowResize, AddressOf ExcelEvent_WindowResize
        RemoveHandler ExcelEvents.WorkbookOpen, AddressOf ExcelEvent_WorkbookOpen
        RemoveHandler ExcelEvents.WorkbookNew, AddressOf ExcelEvent_WorkbookNew
        RemoveHandler ExcelEvents.WorkbookBeforeSave, AddressOf ExcelEvent_WorkbookBeforeSave
        RemoveHandler ExcelEvents.WorkbookAfterSave, AddressOf ExcelEvent_WorkbookAfterSave
        RemoveHandler ExcelEvents.WorkbookBeforeClose, AddressOf ExcelEvent_WorkbookBeforeClose
        RemoveHandler ExcelEvents.WorkbookClose, AddressOf ExcelEvent_WorkbookClose
        RemoveHandler ExcelEvents.WorkbookActivate, AddressOf ExcelEvent_WorkbookActivate
        RemoveHandler ExcelEvents.WorkbookDeactivate, AddressOf ExcelEvent_WorkbookDeactivate
        RemoveHandler ExcelEvents.WorkbookRename, AddressOf ExcelEvent_WorkbookRename
        RemoveHandler ExcelEvents.WorkbookNewSheet, AddressOf ExcelEvent_WorkbookNewSheet
        RemoveHandler ExcelEvents.SheetActivate, AddressOf ExcelEvent_SheetActivate
        RemoveHandler ExcelEvents.SheetDeactivate, AddressOf ExcelEvent_SheetDeactivate
        RemoveHandler ExcelEvents.SheetChange, AddressOf ExcelEvent_SheetChange
        RemoveHandler ExcelEvents.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
        RemoveHandler ExcelEvents.SheetPivotTableUpdate, AddressOf ExcelEvent_SheetPivotTableUpdate
        RemoveHandler ExcelEvents.SheetDelete, AddressOf ExcelEvent_SheetDelete
        RemoveHandler ExcelEvents.SheetRename, AddressOf ExcelEvent_SheetRename
        RemoveHandler ExcelEvents.SheetCopy, AddressOf ExcelEvent_SheetCopy
        RemoveHandler ExcelEvents.SheetCrossCopy, AddressOf ExcelEvent_SheetCrossCopy
        RemoveHandler ExcelEvents.SheetCrossMove, AddressOf ExcelEvent_SheetCrossMove
    End Sub

    ''' <summary>
    ''' Each handler below receives the typed argument object for its event. None of them reads or
    ''' changes it, so an attached tracer leaves the Cancel flags as the raiser set them.
    ''' </summary>
    Private Shared Sub ExcelEvent_SheetActivate(ByVal sender As Object, ByVal e As SheetActivateEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_SheetDeactivate(ByVal sender As Object, ByVal e As SheetDeactivateEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_SheetChange(ByVal sender As Object, ByVal e As SheetChangeEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_SheetSelectionChange(ByVal sender As Object, ByVal e As SheetSelectionChangeEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_SheetPivotTableUpdate(ByVal sender As Object, ByVal e As SheetPivotTableUpdateEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WindowActivate(ByVal sender As Object, ByVal e As WindowActivateEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WindowDeactivate(ByVal sender As Object, ByVal e As WindowDeactivateEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WindowResize(ByVal sender As Object, ByVal e As WindowResizeEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookActivate(ByVal sender As Object, ByVal e As WorkbookActivateEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookDeactivate(ByVal sender As Object, ByVal e As WorkbookDeactivateEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookOpen(ByVal sender As Object, ByVal e As WorkbookOpenEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookBeforeSave(ByVal sender As Object, ByVal e As WorkbookBeforeSaveEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookAfterSave(ByVal sender As Object, ByVal e As WorkbookAfterSaveEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookBeforeClose(ByVal sender As Object, ByVal e As WorkbookBeforeCloseEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookNewSheet(ByVal sender As Object, ByVal e As WorkbookNewSheetEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookNew(ByVal sender As Object, ByVal e As WorkbookNewEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookClose(ByVal sender As Object, ByVal e As WorkbookCloseEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookRename(ByVal sender As Object, ByVal e As WorkbookRenameEventArgs)
    End Sub

    ''' <summary>
    ''' DeletedSheetNames returns a fresh clone, and a For loop evaluates its upper bound once, so
    ''' one copy is made per event; an empty array runs no iterations.
    ''' </summary>
    Private Shared Sub ExcelEvent_SheetDelete(ByVal sender As Object, ByVal e As SheetDeleteEventArgs)
        For i As Integer = 0 To e.DeletedSheetNames.Length - 1
        Next
    End Sub

    Private Shared Sub ExcelEvent_SheetRename(sender As Object, e As SheetRenameEventArgs)
    End Sub

    Private Shared Sub ExcelEvent_SheetCopy(sender As Object, e As SheetCopyEventArgs)
        For i As Integer = 0 To e.NewSheetNames.Length - 1
        Next
    End Sub

    Private Shared Sub ExcelEvent_SheetCrossCopy(sender As Object, e As SheetCrossCopyEventArgs)
        For i As Integer = 0 To e.NewSheetNames.Length - 1
        Next
    End Sub

    ''' <summary>
    ''' Source and new names are walked in separate loops because the two arrays are stored
    ''' independently and nothing here ties their lengths together.
    ''' </summary>
    Private Shared Sub ExcelEvent_SheetCrossMove(sender As Object, e As SheetCrossMoveEventArgs)
        For i As Integer = 0 To e.SourceSheetNames.Length - 1
        Next
        For i As Integer = 0 To e.NewSheetNames.Length - 1
        Next
    End Sub
End Class

' Sheet events

Public Class ExcelEventArgs
    Inherits EventArgs
End Class

''' <summary>
''' Base for events about a single sheet; Sh is typed Object, so callers must cast it, and the
''' SheetChange and SheetSelectionChange args offer a Worksheet cast.
''' </summary>
Public Class SheetEventArgs
    Inherits ExcelEventArgs

    ''' <summary>
    ''' read-only, the Worksheet object involved in the event
    ''' </summary>
    ''' <remarks>Excel.Worksheet</remarks>
    Public ReadOnly Property Sh As Object

    ''' <summary>
    ''' Writes the implicit backing field of the ReadOnly auto-property Sh, the only place it can be
    ''' set; the other constructors in this file set their _Name fields the same way.
    ''' </summary>
    Public Sub New(ByVal sh As Object)
        Me._Sh = sh
    End Sub
End Class

''' <summary>
''' Adds no members; the distinct type gives each sheet event its own handler signature.
''' </summary>
Public Class SheetActivateEventArgs
    Inherits SheetEventArgs

    Public Sub New(ByVal sh As Object)
        MyBase.New(sh)
    End Sub
End Class

Public Class SheetDeactivateEventArgs
    Inherits SheetEventArgs

    Public Sub New(ByVal sh As Object)
        MyBase.New(sh)
    End Sub
End Class

Public Class SheetSelectionChangeEventArgs
    Inherits SheetEventArgs

    ''' <summary>
    ''' read-only, the new range target of this selection change
    ''' </summary>
    Public ReadOnly Property Target As Excel.Range

    Public Sub New(ByVal sh As Object, ByVal target As Excel.Range)
        MyBase.New(sh)
        Me._Target = target
    End Sub

    ''' <summary>
    ''' convenience property
    ''' </summary>
    Public ReadOnly Property Worksheet As Excel.Worksheet
        Get
            ' CType throws InvalidCastException when Sh is not a Worksheet, so read Sh directly if
            ' the sheet may be of another kind.
            Return CType(Me.Sh, Excel.Worksheet)
        End Get
    End Property
End Class

Public Class SheetChangeEventArgs
    Inherits SheetEventArgs

    ''' <summary>
    ''' read-only, the changed range target
    ''' </summary>
    Public ReadOnly Property Target As Excel.Range

    Public Sub New(ByVal sh As Object, ByVal target As Excel.Range)
        MyBase.New(sh)
        Me._Target = target
    End Sub

    ''' <summary>
    ''' convenience property
    ''' </summary>
    Public ReadOnly Property Worksheet As Excel.Worksheet
        Get
            ' Same cast as in SheetSelectionChangeEventArgs, with the same failure when Sh is not
            ' a Worksheet.
            Return CType(Me.Sh, Excel.Worksheet)
        End Get
    End Property
End Class

''' <summary>
''' Unlike the other sheet args, Target here is a PivotTable, not a Range.
''' </summary>
Public Class SheetPivotTableUpdateEventArgs
    Inherits SheetEventArgs

    ''' <summary>
    ''' read-only, the updated PivotTable object
    ''' </summary>
    ''' <remarks>Excel.PivotTable</remarks>
    Public ReadOnly Property Target As Excel.PivotTable

    Public Sub New(ByVal sh As Object, ByVal target As Excel.PivotTable)
        MyBase.New(sh)
        Me._Target = target
    End Sub
End Class

' Window events

Public Class WindowEventArgs
    Inherits ExcelEventArgs
    ''' <summary>
    ''' read-only, the workbook that contains the active worksheet
    ''' </summary>
    Public ReadOnly Property Wb As Excel.Workbook

    ''' <summary>
    ''' read-only, the window involved in the event
    ''' </summary>
    Public ReadOnly Property Wn As Excel.Window

    ''' <summary>
    ''' Both values are stored as given; nothing checks that wn belongs to wb.
    ''' </summary>
    Public Sub New(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        Me._Wb = wb
        Me._Wn = wn
    End Sub
End Class

''' <summary>
''' The activate, deactivate and resize window args add nothing to WindowEventArgs and differ only
''' by type.
''' </summary>
Public Class WindowActivateEventArgs
    Inherits WindowEventArgs

    Public Sub New(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        MyBase.New(wb, wn)
    End Sub
End Class

Public Class WindowDeactivateEventArgs
    Inherits WindowEventArgs

    Public Sub New(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        MyBase.New(wb, wn)
    End Sub
End Class

Public Class WindowResizeEventArgs
    Inherits WindowEventArgs

    Public Sub New(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        MyBase.New(wb, wn)
    End Sub
End Class

' Application events
Public Class ActiveWorkbookEventArgs
    Inherits ExcelEventArgs

    ''' <summary>
    ''' read-only, the workbook involved in the event
    ''' </summary>
    Public ReadOnly Property Wb As Excel.Workbook

    ''' <summary>
    ''' Stores the workbook in the backing field of the ReadOnly Wb; derived workbook args pass it
    ''' up through MyBase.New.
    ''' </summary>
    Public Sub New(ByVal wb As Excel.Workbook)
        Me._Wb = wb
    End Sub
End Class

Public Class WorkbookActivateEventArgs
    Inherits ActiveWorkbookEventArgs

    Public Sub New(ByVal wb As Excel.Workbook)
        MyBase.New(wb)
    End Sub
End Class

Public Class WorkbookDeactivateEventArgs
    Inherits ActiveWorkbookEventArgs

    Public Sub New(ByVal wb As Excel.Workbook)
        MyBase.New(wb)
    End Sub
End Class

Public Class WorkbookOpenEventArgs
    Inherits ActiveWorkbookEventArgs

    Public Sub New(ByVal wb As Excel.Workbook)
        MyBase.New(wb)
    End Sub
End Class

Public Class WorkbookBeforeSaveEventArgs
    Inherits ActiveWorkbookEventArgs

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public ReadOnly Property SaveAsUI As Boolean

    ''' <summary>
    ''' read-write
    ''' </summary>
    Public Property Cancel As Boolean

    ''' <summary>
    ''' Cancel starts at the value passed in. Because it is settable, a handler can change it, and
    ''' the new value can be read back from this same instance after handlers run.
    ''' </summary>
    Public Sub New(ByVal wb As Excel.Workbook, ByVal saveAsUI As Boolean, ByVal cancel As Boolean)
        MyBase.New(wb)
        Me._SaveAsUI = saveAsUI
        Me.Cancel = cancel
    End Sub
End Class

Public Class WorkbookAfterSaveEventArgs
    Inherits ActiveWorkbookEventArgs

    ''' <summary>
    ''' read-only, indicates whether the workbook was successfully saved
    ''' </summary>
    Public ReadOnly Property Success As Boolean

    ''' <summary>
    ''' Success is fixed at construction and cannot be changed by handlers, unlike Cancel in the
    ''' before-save args.
    ''' </summary>
    Public Sub New(ByVal wb As Excel.Workbook, ByVal success As Boolean)
        MyBase.New(wb)
        Me._Success = success
    End Sub
End Class

Public Class WorkbookBeforeCloseEventArgs
    Inherits ActiveWorkbookEventArgs

    ''' <summary>
    ''' read-write flag that allows canceling of a close of a workbook
    ''' </summary>
    Public Property Cancel As Boolean

    ''' <summary>
    ''' As with the before-save args, Cancel is seeded from the argument and stays writable by
    ''' handlers.
    ''' </summary>
    Public Sub New(ByVal wb As Excel.Workbook, ByVal cancel As Boolean)
        MyBase.New(wb)
        Me.Cancel = cancel
    End Sub
End Class

''' <summary>
''' Derives from EventArgs directly, not ExcelEventArgs, so a test for ExcelEventArgs will not match
''' it; Wb and Sh are both exposed as Object.
''' </summary>
Public Class WorkbookNewSheetEventArgs
    Inherits EventArgs


    ''' <summary>
    ''' read-only, the Workbook object involved in the event
    ''' </summary>
    ''' <remarks>Excel.Workbook</remarks>
    Public ReadOnly Property Wb As Object

    ''' <summary>
    ''' read-only, the Worksheet object involved in the event
    ''' </summary>
    ''' <remarks>Excel.Worksheet</remarks>
    Public ReadOnly Property Sh As Object

    ''' <summary>
    ''' Wb is assigned from an Excel.Workbook but read back as Object, so callers must cast it
    ''' again.
    ''' </summary>
    Public Sub New(ByVal wb As Excel.Workbook, ByVal sh As Object)
        Me._Wb = wb
        Me._Sh = sh
    End Sub
End Class

Public Class WorkbookNewEventArgs
    Inherits ActiveWorkbookEventArgs

    Public Sub New(ByVal wb As Excel.Workbook)
        MyBase.New(wb)
    End Sub
End Class

''' <summary>
''' Carries only the workbook's name, not a Workbook object, and derives from ExcelEventArgs rather
''' than ActiveWorkbookEventArgs.
''' </summary>
Public Class WorkbookCloseEventArgs
    Inherits ExcelEventArgs

    ''' <summary>
    ''' read-only, name of the workbook that is closing
    ''' </summary>
    Public ReadOnly Property Name As String

    Public Sub New(ByVal name As String)
        Me._Name = name
    End Sub
End Class

Public Class WorkbookRenameEventArgs
    Inherits ActiveWorkbookEventArgs

    ''' <summary>
    ''' read-only, the old name of the workbook before renaming.
    ''' </summary>
    Public ReadOnly Property OldName As String

    Public Sub New(ByVal wb As Excel.Workbook, ByVal oldName As String)
        MyBase.New(wb)
        Me._OldName = oldName
    End Sub
End Class

''' <summary>
''' Base for the sheet delete, rename, copy and cross-workbook args; it exposes the workbook as
''' Workbook rather than Wb, unlike the other workbook args.
''' </summary>
Public Class ExtendedWorkbookEventArgs
    Inherits ExcelEventArgs

    ''' <summary>
    ''' read-only,  the workbook involved in the event
    ''' </summary>
    Public ReadOnly Property Workbook As Excel.Workbook

    Public Sub New(ByVal wb As Excel.Workbook)
        Me._Workbook = wb
    End Sub
End Class

''' <summary>
''' Names are exposed through a function that returns a clone, so callers cannot alter the stored
''' array. The array passed in is kept by reference, not copied, so later changes made to it by the
''' constructor's caller do show through.
''' </summary>
Public Class SheetDeleteEventArgs
    Inherits ExtendedWorkbookEventArgs

    ''' <summary>
    ''' read-only, the string with the names of the deleted sheet(s)
    ''' </summary>
    Public Function DeletedSheetNames() As String()
        ' Clone needs a non-Nothing array; if the constructor received Nothing, this call throws
        ' NullReferenceException. Strings are immutable, so the shallow clone fully separates the
        ' returned names from the stored ones.
        Return CType(_DeletedSheetNames.Clone, String())
    End Function
    Private ReadOnly _DeletedSheetNames As String()

    Public Sub New(ByVal wb As Excel.Workbook, ByVal deletedSheetNames As String())
        MyBase.New(wb)
        Me._DeletedSheetNames = deletedSheetNames
    End Sub
End Class

Public Class SheetRenameEventArgs
    Inherits ExtendedWorkbookEventArgs

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public ReadOnly Property SourceSheetName As String

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public ReadOnly Property NewSheetName As String

    Public Sub New(ByVal wb As Excel.Workbook, ByVal sourceSheetName As String, ByVal newSheetName As String)
        MyBase.New(wb)
        Me._SourceSheetName = sourceSheetName
        Me._NewSheetName = newSheetName
    End Sub
End Class

''' <summary>
''' Holds the new sheet names with the same clone-on-read rule as SheetDeleteEventArgs.
''' </summary>
Public Class SheetCopyEventArgs
    Inherits ExtendedWorkbookEventArgs

    ''' <summary>
    ''' read-only, the string copy with the names of the new sheet(s)
    ''' </summary>
    Public Function NewSheetNames() As String()
        Return CType(_NewSheetNames.Clone, String())
    End Function
    Private ReadOnly _NewSheetNames As String()

    Public Sub New(ByVal wb As Excel.Workbook, ByVal newSheetNames As String())
        MyBase.New(wb)
        Me._NewSheetNames = newSheetNames
    End Sub
End Class

''' <summary>
''' SourceWorkbook wraps a ReadOnly field explicitly and behaves like the auto-properties elsewhere;
''' NewSheetNames follows the clone-on-read rule.
''' </summary>
Public Class SheetCrossCopyEventArgs
    Inherits ExtendedWorkbookEventArgs

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public ReadOnly Property SourceWorkbook As Excel.Workbook
        Get
            Return Me._SourceWorkbook
        End Get
    End Property
    Private ReadOnly _SourceWorkbook As Excel.Workbook

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public Function NewSheetNames() As String()
        Return CType(_NewSheetNames.Clone, String())
    End Function
    Private ReadOnly _NewSheetNames As String()

    Public Sub New(ByVal wb As Excel.Workbook, ByVal sourceWorkbook As Excel.Workbook, ByVal newSheetNames As String())
        MyBase.New(wb)
        Me._SourceWorkbook = sourceWorkbook
        Me._NewSheetNames = newSheetNames
    End Sub
End Class

''' <summary>
''' Unlike SheetCrossCopyEventArgs, the source workbook is identified by name only, and both name
''' arrays use clone-on-read.
''' </summary>
Public Class SheetCrossMoveEventArgs
    Inherits ExtendedWorkbookEventArgs

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public ReadOnly Property SourceWorkbookName As String

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public Function SourceSheetNames() As String()
        Return CType(_SourceSheetNames.Clone, String())
    End Function
    Private ReadOnly _SourceSheetNames As String()

    ''' <summary>
    ''' read-only
    ''' </summary>
    Public Function NewSheetNames() As String()
        Return CType(_NewSheetNames.Clone, String())
    End Function
    Private ReadOnly _NewSheetNames As String()

    ''' <summary>
    ''' Both arrays are kept by reference; passing Nothing for either makes its getter throw when
    ''' called.
    ''' </summary>
    Public Sub New(ByVal wb As Excel.Workbook, ByVal sourceWorkbookName As String, ByVal sourceSheetNames As String(), ByVal newSheetNames As String())
        MyBase.New(wb)
        Me._SourceWorkbookName = sourceWorkbookName
        Me._SourceSheetNames = sourceSheetNames
        Me._NewSheetNames = newSheetNames
    End Sub
End Class

End Namespace
