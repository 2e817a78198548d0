' Registers two macro commands with the CAD host when the application starts and removes them when
' it shuts down. Both commands act on the active document's selected shapes and put them on the
' current layer: one copies each shape first, the other reassigns the shape itself. The host's
' initialization and shutdown overrides raise the Startup and Shutdown events, and handlers in
' this class respond to them. Each command wraps its edits in a single undo unit, so one undo
' reverts the whole batch.
Imports RootPro.RootProCAD
Imports RootPro.RootProCAD.Application

<System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Applications.ProgrammingModel.dll", "9.0.0.0"), _
 System.CLSCompliantAttribute(False)> _
Public NotInheritable Class RootProCADApplication
  Inherits RootPro.RootProCAD.ApplicationEntryPoint

  Public Event Startup As System.EventHandler

  Public Event Shutdown As System.EventHandler

  <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
   System.Diagnostics.DebuggerNonUserCodeAttribute()> _
  Private Sub OnStartup()
  End Sub

  <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
   System.Diagnostics.DebuggerNonUserCodeAttribute()> _
  Protected Overrides Sub FinishInitialization()
    ' The base initialization finishes before OnStartup and the Startup handlers run, so command
    ' registration happens only afterwards.
    MyBase.FinishInitialization()
    Me.OnStartup()
    RaiseEvent Startup(Me, System.EventArgs.Empty)
  End Sub

  <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
  Protected Overrides Sub OnShutdown()
    ' Shutdown is raised before the base shutdown runs, so the handlers remove their commands
    ' while the base object is still active.
    RaiseEvent Shutdown(Me, System.EventArgs.Empty)
    MyBase.OnShutdown()
  End Sub

  <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
  Protected Overrides ReadOnly Property PrimaryCookie() As String
    Get
      Return "RootProCADApplication"
    End Get
  End Property

  Private Sub RootProCADApplication_Startup( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Me.Startup
    CommandManager.AddMacroCommand("選択図形をカレントレイヤにコピー", AddressOf MacroCommandCopy)
    CommandManager.AddMacroCommand("選択図形カレントレイヤに移動", AddressOf MacroCommandMove)
  End Sub

  Private Sub RootProCADApplication_Shutdown( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Me.Shutdown
    ' Removal passes delegates to the same instance methods used in registration, and Visual Basic
    ' delegates to the same method and target compare equal.
    CommandManager.RemoveMacroCommand(AddressOf MacroCommandCopy)
    CommandManager.RemoveMacroCommand(AddressOf MacroCommandMove)
  End Sub

  Private Sub MacroCommandCopy()

    Dim _document As Document = ActiveDocument
    Dim _drawing As Drawing = _document.CurrentDrawing
    Dim _selectedShapes As SelectedShapeCollection = _document.SelectionManager.SelectedShapes
    Dim _currentLayer As Layer = _document.LayerTable.CurrentLayer
    Dim _selectedShapeSum As Integer
    Dim _shape, _copyShape As Shape

    _shape = Nothing
    _selectedShapeSum = _selectedShapes.Count

    ' An empty selection returns early, before any undo unit is opened.
    If _selectedShapeSum = 0 Then
      MsgBox("選択されている図形はありません")
      Exit Sub
    Else
      _document.UndoManager.BeginUndoUnit()

      ' With three shapes selected, indices 0 to 2 are visited.
      For i As Integer = 0 To _selectedShapeSum - 1
        _shape = _selectedShapes.Item(i).Shape
        ' Only the copy is moved to the current layer, and the original keeps its layer.
        _copyShape = _shape.Copy
        _copyShape.Layer = _currentLayer
      Next

      MsgBox(_selectedShapeSum & " 個の図形をコピーしました")

      _document.UndoManager.EndUndoUnit()

    End If

  End Sub
  Private Sub MacroCommandMove()

    Dim _document As Document = ActiveDocument
    Dim _drawing As Drawing = _document.CurrentDrawing
    Dim _selectedShapes As SelectedShapeCollection = _document.SelectionManager.SelectedShapes
    Dim _currentLayer As Layer = _document.LayerTable.CurrentLayer
    Dim _shape As Shape
    Dim _selectedShapeSum As Integer

    _shape = Nothing

    _selectedShapeSum = _selectedShapes.Count

    If _selectedShapeSum = 0 Then
      MsgBox("選択されている図形はありません")
      Exit Sub
    Else
      _document.UndoManager.BeginUndoUnit()

      For i As Integer = 0 To _selectedShapeSum - 1
        _shape = _selectedShapes.Item(i).Shape
        ' Only the shape's layer changes here, and its geometry stays as it was.
        _shape.Layer = _currentLayer
      Next

      MsgBox(_selectedShapeSum & " 個の図形を移動しました")
      _document.UndoManager.EndUndoUnit()
    End If

  End Sub
End Class
