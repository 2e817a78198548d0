Imports System.Windows.Forms
Imports RootPro.RootProCAD
Imports Xunit

' Drives the add-in as the host does: loads it, then runs its macro commands by their registered names.
Public Class AddInTests
  Private Const CopyCommand As String = "選択図形をカレントレイヤにコピー"
  Private Const MoveCommand As String = "選択図形カレントレイヤに移動"

  Private ReadOnly _document As New Document
  Private ReadOnly _commands As New RootPro.RootProCAD.Application.CommandManager
  Private ReadOnly _addIn As New RCAddInShapeCopyOntoTheLayerVB.RootProCADApplication
  ' The undo units closed when each dialog was shown.
  Private ReadOnly _dialogs As New List(Of Integer)

  ''' <summary>
  ''' xUnit builds a new instance for each test, so every test starts with an empty drawing and no
  ''' closed undo units.
  ''' </summary>
  Public Sub New()
    _document.LayerTable.CurrentLayer = New Layer("1")
    _addIn.Load(_document, _commands)
  End Sub

  ' Selects that many new shapes on layer "0", runs the command and closes each dialog that it opens.
  Private Sub Run(command As String, selected As Integer)
    Dim zero As New Layer("0")
    For i = 1 To selected
      _document.SelectionManager.SelectedShapes.Add(New SelectedShape(_document.CurrentDrawing.AddShape(zero)))
    Next
    ' Windows Forms timer ticks come through the message loop, so they can close a form only while
    ' a dialog's own loop runs inside RunMacroCommand.
    Using timer As New Timer With {.Interval = 300}
      AddHandler timer.Tick,
        Sub()
          For Each form In Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            ' A recorded 0 means the dialog was shown before any undo unit was closed.
            _dialogs.Add(_document.UndoManager.ClosedUndoUnitCount)
            form.Close()
          Next
        End Sub
      timer.Start()
      _commands.RunMacroCommand(command)
    End Using
  End Sub

  Private Function LayerNames() As String()
    Return _document.CurrentDrawing.Shapes.Select(Function(shape) shape.Layer.Name).ToArray()
  End Function

  <Fact>
  Public Sub LoadingRegistersBothCommands()
    Assert.Equal({CopyCommand, MoveCommand}, _commands.MacroCommandNames)
  End Sub

  <Fact>
  Public Sub CopyPutsCopiesOnTheCurrentLayerInOneUndoUnit()
    Run(CopyCommand, 2)
    ' With 2 selected, both originals stay on "0", and the two copies appended after them end on
    ' the current layer "1".
    Assert.Equal({"0", "0", "1", "1"}, LayerNames())
    Assert.Equal(1, _document.UndoManager.ClosedUndoUnitCount)
    Assert.Equal({0}, _dialogs)
  End Sub

  <Fact>
  Public Sub MovePutsTheShapesOnTheCurrentLayerInOneUndoUnit()
    Run(MoveCommand, 2)
    Assert.Equal({"1", "1"}, LayerNames())
    Assert.Equal(1, _document.UndoManager.ClosedUndoUnitCount)
    Assert.Equal({0}, _dialogs)
  End Sub

  <Fact>
  Public Sub NothingSelectedShowsADialogAndChangesNothing()
    Run(CopyCommand, 0)
    Run(MoveCommand, 0)
    Assert.Empty(LayerNames())
    Assert.Equal(0, _document.UndoManager.ClosedUndoUnitCount)
    Assert.Equal({0, 0}, _dialogs)
  End Sub

  <Fact>
  Public Sub UnloadingRemovesBothCommands()
    _addIn.Unload()
    Assert.Empty(_commands.MacroCommandNames)
  End Sub
End Class
