' Builds MATLAB command text for one figure holding a grid of sub-plots, without running MATLAB.
' Callers add traces, annotations and axis limits per (row, column) cell. Each call turns its
' input into a command string and stores it in a graph spec, found through the PlotsIdx dictionary
' that maps coordinates to slots in the Plots array. CreateSubPlots must run for a cell before
' anything is stored there, and it widens the Rows and Cols grid to cover that cell.
' CompleteCommand then emits each cell's plots wrapped in hold on/hold off, followed by that
' cell's annotations and axis command.
Imports VelreFen.BELLERIX.StringOp
Imports System.Text

Namespace Matlab
Public Class cMatlabPlotGen

  ''' <summary>
  ''' Describes how one trace is drawn and renders itself as the MATLAB property-value pairs passed
  ''' to plot.
  ''' </summary>
  Public Structure sLineStyle
    Public Name As String
    Public Color As System.Drawing.Color
    Public Enum eLineStyle
      None = 0
      SolidLine = 1
      DashedLine = 2
      DottedLine = 3
      DashDotLine = 4
    End Enum
    Public Enum eMarkerStyle
      None = 0
      PlusSign = 1
      Circle = 2
      Asterik = 3
      Point = 4
      Square = 5
      Diamond = 6
      TriangleUp = 7
      TriangleDown = 8
      TriangleRight = 9
      TriangleLeft = 10
      Pentagram = 11
      Hexagram = 12
    End Enum
    Public Line As eLineStyle
    Public Marker As eMarkerStyle

    ''' <summary>
    ''' Name stays Nothing here, so Command emits an empty DisplayName.
    ''' </summary>
    Public Sub New(ByVal Color As System.Drawing.Color)
      Me.Color = Color
      Line = eLineStyle.SolidLine
      Marker = eMarkerStyle.None
    End Sub

    Public Sub New(ByVal Name As String, ByVal Color As System.Drawing.Color, ByVal MarkerStyle As eMarkerStyle, ByVal LineStyle As eLineStyle)
      Me.Name = Name
      Me.Color = Color
      Line = LineStyle
      Marker = MarkerStyle
    End Sub

    Public Function Command() As String
      Dim Ret As New StringBuilder
      ' Channels are scaled from the 0..255 range to MATLAB's 0..1 range. Str adds a leading space
      ' to non-negative values, so pure red becomes " 1  0  0" inside the brackets.
      Dim Color As String = Str(Me.Color.R / 255) & " " & Str(Me.Color.G / 255) & " " & Str(Me.Color.B / 255)
      Ret.Append("'Color',[" & Color & "],")
      Ret.Append("'LineStyle','" & LineStyleCommand & "',")
      Ret.Append("'Marker','" & MarkerCommand & "',")
      Ret.Append("'DisplayName','" & Name & "'")
      Return Ret.ToString
    End Function

    ''' <summary>
    ''' Maps the enum to MATLAB's LineStyle codes; any unknown value falls back to "none".
    ''' </summary>
    Private ReadOnly Property LineStyleCommand() As String
      Get
        Select Case Line
          Case eLineStyle.None : Return "none"
          Case eLineStyle.SolidLine : Return "-"
          Case eLineStyle.DashedLine : Return "--"
          Case eLineStyle.DottedLine : Return ":"
          Case eLineStyle.DashDotLine : Return "-."
          Case Else : Return "none"
        End Select
      End Get
    End Property

    Private ReadOnly Property MarkerCommand() As String
      Get
        Select Case Marker
          Case eMarkerStyle.None : Return "none"
          Case eMarkerStyle.PlusSign : Return "+"
          Case eMarkerStyle.Circle : Return "o"
          Case eMarkerStyle.Asterik : Return "*"
          Case eMarkerStyle.Point : Return "."
          Case eMarkerStyle.Square : Return "s"
          Case eMarkerStyle.Diamond : Return "d"
          Case eMarkerStyle.TriangleUp : Return "^"
          Case eMarkerStyle.TriangleDown : Return "v"
          Case eMarkerStyle.TriangleRight : Return ">"
          Case eMarkerStyle.TriangleLeft : Return "<"
          Case eMarkerStyle.Pentagram : Return "p"
          Case eMarkerStyle.Hexagram : Return "h"
          Case Else : Return "none"
        End Select
      End Get
    End Property

  End Structure

  ''' <summary>
  ''' One stored plot command. AppendPlot passes Nothing for LineStyle, so only Plot is used and
  ''' Command returns it unchanged.
  ''' </summary>
  Private Structure sPlotSpec
    Public Plot As String
    Public LineStyle As sLineStyle

    Public Sub New(ByVal Plot As String, ByVal LineStyle As sLineStyle)
      Me.Plot = Plot
      Me.LineStyle = LineStyle
    End Sub

    Public Function Command() As String
      Return Plot
    End Function

  End Structure

  ''' <summary>
  ''' Grid position used as the dictionary key. Because it is a structure, it compares by its Row
  ''' and Col values, so two separately built keys with the same numbers find the same entry.
  ''' </summary>
  Private Structure sCoord2D
    Public Row As Integer
    Public Col As Integer
    Public Sub New(ByVal Row As Integer, ByVal Col As Integer)
      Me.Row = Row
      Me.Col = Col
    End Sub
  End Structure

  ''' <summary>
  ''' Everything collected for one cell: plot commands in call order, plus the latest annotation and
  ''' axis strings. Either string may be Nothing.
  ''' </summary>
  Private Structure sGraphSpec
    Public Plots As List(Of sPlotSpec)
    Public Annotations As String
    Public AxisConfig As String
  End Structure

  ''' <summary>
  ''' Grid size in cells, kept at one more than the largest row and column seen.
  ''' </summary>
  Private Rows As Integer
  Private Cols As Integer
  Private Plots() As sGraphSpec 'Sub plot elements being put in the correct order
  ''' <summary>
  ''' Maps each cell to its slot in Plots. Slot numbers follow the order in which cells were first
  ''' used.
  ''' </summary>
  Private PlotsIdx As New System.Collections.Generic.Dictionary(Of sCoord2D, Integer)

  ''' <summary>
  ''' Concatenates all cells into one command string. With a single slot no subplot call is made,
  ''' and cell (0,0) draws onto the whole figure.
  ''' </summary>
  Public Function CompleteCommand() As String
    Dim Ret As New StringBuilder

    If Me.Plots.Length > 1 Then
      For Each Kvp As KeyValuePair(Of sCoord2D, Integer) In PlotsIdx
        ' Computes a row-major position, made 1-based for subplot. In a 2 by 3 grid, cell (1, 2)
        ' gives 1*3+2 = 5 and emits subplot(2,3,6).
        Dim Index As Integer = ((Kvp.Key.Row) * Cols) + Kvp.Key.Col
        Ret.Append("subplot(" & Me.Rows.ToString.Trim & "," & Me.Cols.ToString.Trim & "," & (Index + 1).ToString.Trim & ");")
        Ret.Append("hold on;")
        ' A cell that received only annotations or axis limits has no plot list, so the loop
        ' iterates an empty list for it.
        For Each PlotSpec As sPlotSpec In If(Plots(Kvp.Value).Plots, New List(Of sPlotSpec))
          Ret.Append(PlotSpec.Command)
        Next
        Ret.Append("hold off;")
        If Not IsNothing(Plots(Kvp.Value).Annotations) Then
          Ret.Append(Plots(Kvp.Value).Annotations)
        End If
        If Not IsNothing(Plots(Kvp.Value).AxisConfig) Then
          Ret.Append(Plots(Kvp.Value).AxisConfig)
        End If
      Next
    Else
      Dim Key As New sCoord2D(0, 0)
      Ret.Append("hold on;")
      For Each PlotSpec As sPlotSpec In If(Plots(PlotsIdx(Key)).Plots, New List(Of sPlotSpec))
        Ret.Append(PlotSpec.Command)
      Next
      Ret.Append("hold off;")

      If Not IsNothing(Plots(PlotsIdx(Key)).Annotations) Then
        Ret.Append(Plots(PlotsIdx(Key)).Annotations)
      End If

      If Not IsNothing(Plots(PlotsIdx(Key)).AxisConfig) Then
        Ret.Append(Plots(PlotsIdx(Key)).AxisConfig)
      End If
    End If

    Return Ret.ToString

  End Function

  ''' <summary>
  ''' Returns only the figure command, which CompleteCommand does not include, so callers put it
  ''' first themselves.
  ''' </summary>
  Public Function CreateFigure(ByVal Name As String) As String
    Dim Ret As String = "figure('Name','" & Name & "','NumberTitle','off');"
    Return Ret
  End Function

  ''' <summary>
  ''' Infinite defaults render as MATLAB's -Inf and Inf, which leaves that limit open. This method
  ''' does not call CreateSubPlots, so the cell must already exist or the dictionary lookup throws
  ''' KeyNotFoundException.
  ''' </summary>
  Public Sub AxisConfig(ByVal Row As Integer, ByVal Col As Integer, Optional ByVal XMin As Double = Double.NegativeInfinity, Optional ByVal XMax As Double = Double.PositiveInfinity, Optional ByVal YMin As Double = Double.NegativeInfinity, Optional ByVal YMax As Double = Double.PositiveInfinity)
    Dim AxisStr As String = "axis(["
    AxisStr &= IIf(Double.IsNegativeInfinity(XMin), "-Inf", Str(XMin)) & ","
    AxisStr &= IIf(Double.IsPositiveInfinity(XMax), "Inf", Str(XMax)) & ","
    AxisStr &= IIf(Double.IsNegativeInfinity(YMin), "-Inf", Str(YMin)) & ","
    AxisStr &= IIf(Double.IsPositiveInfinity(YMax), "Inf", Str(YMax)) & ","
    AxisStr &= "]);"
    Plots(PlotsIdx(New sCoord2D(Row, Col))).AxisConfig = AxisStr
  End Sub

  ''' <summary>
  ''' All four texts must be non-Nothing because their Length is read. Empty texts are left out, and
  ''' the result replaces any earlier annotations for the cell.
  ''' </summary>
  Public Sub Annotations(ByVal Row As Integer, ByVal Col As Integer, ByVal Title As String, ByVal XLabel As String, ByVal YLabel As String, ByVal Annotation As String)
    Dim AnnoStr As String = ""
    If Title.Length > 0 Then AnnoStr &= "title('" & Title & "');"
    If XLabel.Length > 0 Then AnnoStr &= "xlabel('" & XLabel & "');"
    If YLabel.Length > 0 Then AnnoStr &= "ylabel('" & YLabel & "');"
    If Annotation.Length > 0 Then AnnoStr &= "text('" & Annotation & "');"

    Me.CreateSubPlots(Row, Col)

    Plots(PlotsIdx(New sCoord2D(Row, Col))).Annotations = AnnoStr
  End Sub

  Public Sub PlotX(ByVal Row As Integer, ByVal Col As Integer, ByRef Vector As Single(), ByVal LineStyle As sLineStyle)
    Dim Plot As New Text.StringBuilder
    Plot.Append("plot (")
    Plot.Append("[" & VectorToMatlabArg(Vector) & "],")
    Plot.Append(LineStyle.Command & ");")
    Me.CreateSubPlots(Row, Col)
    Me.AppendPlot(Row, Col, Plot.ToString)
  End Sub

  Public Sub PlotX(ByVal Row As Integer, ByVal Col As Integer, ByRef Vector As Double(), ByVal LineStyle As sLineStyle)
    Dim Plot As New Text.StringBuilder
    Plot.Append("plot (")
    Plot.Append("[" & VectorToMatlabArg(Vector) & "],")
    Plot.Append(LineStyle.Command & ");")
    Me.CreateSubPlots(Row, Col)
    Me.AppendPlot(Row, Col, Plot.ToString)
  End Sub

  ''' <summary>
  ''' Builds an explicit x range Start:Stepping:end, where end = Start + Stepping*(n-1). For
  ''' example, Start 0, Stepping 0.5 and 5 samples give 0:0.5:2, matching the y count.
  ''' </summary>
  Public Sub PlotX(ByVal Row As Integer, ByVal Col As Integer, ByRef Vector As Double(), ByVal Start As Double, ByVal Stepping As Double, ByVal LineStyle As sLineStyle)
    Dim Plot As New Text.StringBuilder
    Plot.Append("plot ([" & ValToString.SCPINum(Start) & ":")
    Plot.Append(ValToString.SCPINum(Stepping) & ":")
    Plot.Append(ValToString.SCPINum(Start + (Stepping * (Vector.Length - 1))) & "],")
    Plot.Append("[" & VectorToMatlabArg(Vector) & "],")
    Plot.Append(LineStyle.Command & ");")
    Me.CreateSubPlots(Row, Col)
    Me.AppendPlot(Row, Col, Plot.ToString)
  End Sub

  ''' <summary>
  ''' XTrace and YTrace should hold equally many values so that MATLAB can pair them.
  ''' </summary>
  Public Sub PlotXvsY(ByVal Row As Integer, ByVal Col As Integer, ByRef XTrace As Double(), ByRef YTrace As Double(), ByVal LineStyle As sLineStyle)
    Dim Plot As New Text.StringBuilder
    Plot.Append("plot (")
    Plot.Append("[" & VectorToMatlabArg(XTrace) & "],")
    Plot.Append("[" & VectorToMatlabArg(YTrace) & "],")
    Plot.Append(LineStyle.Command & ");")
    Me.CreateSubPlots(Row, Col)
    Me.AppendPlot(Row, Col, Plot.ToString)
  End Sub

  Public Sub PlotXvsY(ByVal Row As Integer, ByVal Col As Integer, ByRef XTrace As Single(), ByRef YTrace As Single(), ByVal LineStyle As sLineStyle)
    Dim Plot As New Text.StringBuilder
    Plot.Append("plot (")
    Plot.Append("[" & VectorToMatlabArg(XTrace) & "],")
    Plot.Append("[" & VectorToMatlabArg(YTrace) & "],")
    Plot.Append(LineStyle.Command & ");")
    Me.CreateSubPlots(Row, Col)
    Me.AppendPlot(Row, Col, Plot.ToString)
  End Sub

  ''' <summary>
  ''' Joins the values with spaces, then rewrites any "n. def.", "-unendlich" and "unendlich" tokens
  ''' in the joined text into MATLAB's NaN, -Inf and Inf.
  ''' </summary>
  Private Function VectorToMatlabArg(ByRef Vector As Single()) As String
    Return ValToString.Join(Vector, " ").Replace("n. def.", "NaN").Replace("-unendlich", "-Inf").Replace("unendlich", "Inf")
  End Function

  Private Function VectorToMatlabArg(ByRef Vector As Double()) As String
    Return ValToString.Join(Vector, " ").Replace("n. def.", "NaN").Replace("-unendlich", "-Inf").Replace("unendlich", "Inf")
  End Function

  ''' <summary>
  ''' For a new cell, grows Plots by one and maps the key to that last index; an existing cell keeps
  ''' its slot. Rows and Cols only grow: first use of (1, 2) on a fresh instance gives two slots and
  ''' a 2 by 3 grid.
  ''' </summary>
  Private Sub CreateSubPlots(ByVal Rows As Integer, ByVal Columns As Integer)
    Dim SpecKey As New sCoord2D(Rows, Columns)
    If Not PlotsIdx.ContainsKey(SpecKey) Then
      ReDim Preserve Plots(Plots.GetUpperBound(0) + 1)
      PlotsIdx.Add(New sCoord2D(Rows, Columns), Plots.GetUpperBound(0))
    End If
    If Rows + 1 > Me.Rows Then Me.Rows = Rows + 1
    If Columns + 1 > Me.Cols Then Me.Cols = Columns + 1
  End Sub

  ''' <summary>
  ''' Expects CreateSubPlots to have already run for the cell; the cell's plot list is created on
  ''' first use.
  ''' </summary>
  Private Sub AppendPlot(ByVal Row As Integer, ByVal Col As Integer, ByVal Command As String)
    Dim SpecKey As New sCoord2D(Row, Col)

    ' Plots(...) is an array element, so its fields are assigned in place rather than on a copy of
    ' the structure.
    If IsNothing(Plots(PlotsIdx(SpecKey)).Plots) Then
      Plots(PlotsIdx(SpecKey)).Plots = New List(Of sPlotSpec)
    End If
    Plots(PlotsIdx(SpecKey)).Plots.Add(New sPlotSpec(Command, Nothing))
  End Sub

  ''' <summary>
  ''' Starts with cell (0,0) at slot 0 and a 1 by 1 grid, so CompleteCommand and AxisConfig work on
  ''' that cell before any plot is added.
  ''' </summary>
  Public Sub New()
    Me.Rows = 1
    Me.Cols = 1
    ReDim Plots(0)
    PlotsIdx.Add(New sCoord2D(0, 0), 0)
  End Sub

End Class
End Namespace
