' A plain stand-in for the CAD host's add-in API, not the host: the members that the add-in calls,
' and the few with which a start or a test plays the host's part (Load, Unload, AddShape, Shapes,
' MacroCommandNames, RunMacroCommand, ClosedUndoUnitCount).
Namespace RootPro.RootProCAD

  Public MustInherit Class ApplicationEntryPoint

    Private _hostCommandManager As Application.CommandManager

    Protected ReadOnly Property ActiveDocument As Document

    ' Nothing until the base FinishInitialization joins the add-in to the host, and after the base OnShutdown.
    Protected ReadOnly Property CommandManager As Application.CommandManager

    Protected MustOverride ReadOnly Property PrimaryCookie As String

    Protected Overridable Sub FinishInitialization()
      _CommandManager = _hostCommandManager
    End Sub

    Protected Overridable Sub OnShutdown()
      _CommandManager = Nothing
    End Sub

    ' Host side: loads the add-in into a host whose active document and command manager these are.
    Public Sub Load(activeDocument As Document, commandManager As Application.CommandManager)
      _ActiveDocument = activeDocument
      _hostCommandManager = commandManager
      FinishInitialization()
    End Sub

    Public Sub Unload()
      OnShutdown()
    End Sub
  End Class

  Public Class Document
    Public ReadOnly Property CurrentDrawing As New Drawing
    Public ReadOnly Property SelectionManager As New SelectionManager
    Public ReadOnly Property LayerTable As New LayerTable
    Public ReadOnly Property UndoManager As New UndoManager
  End Class

  Public Class Drawing
    Public ReadOnly Property Shapes As New List(Of Shape)

    Public Function AddShape(layer As Layer) As Shape
      Dim shape As New Shape(Me) With {.Layer = layer}
      Shapes.Add(shape)
      Return shape
    End Function
  End Class

  Public Class Shape
    Private ReadOnly _drawing As Drawing

    Friend Sub New(drawing As Drawing)
      _drawing = drawing
    End Sub

    Public Property Layer As Layer

    Public Function Copy() As Shape
      Return _drawing.AddShape(Layer)
    End Function
  End Class

  Public Class Layer
    Public Sub New(name As String)
      Me.Name = name
    End Sub

    Public ReadOnly Property Name As String
  End Class

  Public Class LayerTable
    Public Property CurrentLayer As Layer
  End Class

  Public Class SelectionManager
    Public ReadOnly Property SelectedShapes As New SelectedShapeCollection
  End Class

  Public Class SelectedShapeCollection
    Inherits ObjectModel.Collection(Of SelectedShape)
  End Class

  Public Class SelectedShape
    Public Sub New(shape As Shape)
      Me.Shape = shape
    End Sub

    Public ReadOnly Property Shape As Shape
  End Class

  Public Class UndoManager
    Private _open As Boolean

    Public ReadOnly Property ClosedUndoUnitCount As Integer

    Public Sub BeginUndoUnit()
      _open = True
    End Sub

    Public Sub EndUndoUnit()
      If _open Then _ClosedUndoUnitCount += 1
      _open = False
    End Sub
  End Class
End Namespace

Namespace RootPro.RootProCAD.Application

  Public Class CommandManager
    Private ReadOnly _macroCommands As New Dictionary(Of String, Action)

    Public Sub AddMacroCommand(name As String, command As Action)
      _macroCommands.Add(name, command)
    End Sub

    ' AddressOf makes a new delegate at every call, so the command is found by equality.
    Public Sub RemoveMacroCommand(command As Action)
      For Each name In MacroCommandNames.ToList()
        If _macroCommands(name).Equals(command) Then _macroCommands.Remove(name)
      Next
    End Sub

    Public ReadOnly Property MacroCommandNames As ICollection(Of String)
      Get
        Return _macroCommands.Keys
      End Get
    End Property

    Public Sub RunMacroCommand(name As String)
      _macroCommands(name)()
    End Sub
  End Class
End Namespace
