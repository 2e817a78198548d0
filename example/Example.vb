Imports RootPro.RootProCAD

' The start: plays the CAD host's part and runs one of the add-in's macro commands.
' Example.exe <macro command name> <number of shapes>
Module Example
  Sub Main(args As String())
    Dim document As New Document
    Dim zero As New Layer("0")
    document.LayerTable.CurrentLayer = New Layer("1")
    For i = 1 To CInt(args(1))
      document.SelectionManager.SelectedShapes.Add(New SelectedShape(document.CurrentDrawing.AddShape(zero)))
    Next

    Dim commands As New RootPro.RootProCAD.Application.CommandManager
    Dim addIn As New RCAddInShapeCopyOntoTheLayerVB.RootProCADApplication
    addIn.Load(document, commands)
    Console.WriteLine("Macro commands: " & String.Join(", ", commands.MacroCommandNames))

    commands.RunMacroCommand(args(0))
    For Each shape In document.CurrentDrawing.Shapes
      Console.WriteLine("Shape on layer " & shape.Layer.Name)
    Next
    Console.WriteLine("Undo units closed: " & document.UndoManager.ClosedUndoUnitCount)

    addIn.Unload()
    Console.WriteLine("Macro commands left: " & commands.MacroCommandNames.Count)
  End Sub
End Module
