' Writes progress and status lines for a console program to the console and, when a log file name
' is set, appends the same lines to that file. Every line-writing method builds its text and
' funnels it through GenOutput, which adds an optional time stamp before writing to both targets.
' Progress, ProgressFinish and the prompt in Terminate write to the console alone. The marker
' properties set by the constructor control the text of separators, action ends, progress signs
' and the closing mark. Terminate belongs at the end, because it writes that mark and then waits
' for a key press.
Option Strict Off
Option Explicit On
Imports System.IO

Namespace Debugging
Public Class cConsoleUtil
    'Application logging
    '==================================================================
    'Log file name
    '*********************************************
    Private IntLogFile As String
    '*********************************************
    Public Property LogFile() As String
        Get
            Return IntLogFile
        End Get
        Set(ByVal Value As String)
            ' Empty or Nothing disables file output; File.AppendAllText opens and closes the file
            ' for each line, so no handle stays open.
            IntLogFile = Value
        End Set
    End Property
    '*********************************************

    'Time stamping on
    Private IntTimeStamping As Boolean
    '*********************************************
    Public Property TimeStamping() As Boolean
        Get
            Return IntTimeStamping
        End Get
        Set(ByVal Value As Boolean)
            ' GenOutput reads this for each line, so switching it affects only the lines that
            ' follow.
            IntTimeStamping = Value
        End Set
    End Property
    '*********************************************

    'End mark
    Private IntEndMark As String
    '*********************************************
    Public Property EndMark() As String
        Get
            Return IntEndMark
        End Get
        Set(ByVal Value As String)
            IntEndMark = Value
        End Set
    End Property
    '*********************************************

    'Process sign for single step
    Private IntProcessSign As String
    '*********************************************
    Public Property ProcessSign() As String
        Get
            Return IntProcessSign
        End Get
        Set(ByVal Value As String)
            IntProcessSign = Value
        End Set
    End Property
    '*********************************************

    'What shall be written to the end of an action step
    Private IntActionEndMark As String
    '*********************************************
    Public Property ActionEndMark() As String
        Get
            Return IntActionEndMark
        End Get
        Set(ByVal Value As String)
            IntActionEndMark = Value
        End Set
    End Property
    '*********************************************

    'What separator to be used?
    Private IntSeparatorMark As Char
    '*********************************************
    Public Property SeparatorMark() As Char
        Get
            Return IntSeparatorMark
        End Get
        Set(ByVal Value As Char)
            IntSeparatorMark = Value
        End Set
    End Property
    '*********************************************


    '==================================================================
    'Constructors
    '*********************************************
    Public Sub New()
        ' Both shorter constructors pass no time stamps to the full constructor, and this one also
        ' passes an empty log file name, so output goes to the console only.
        Me.New(String.Empty, False)
    End Sub
    '*********************************************
    Public Sub New(ByVal LogFileName As String)
        Me.New(LogFileName, False)
    End Sub
    '*********************************************
    Public Sub New(ByVal LogFileName As String, ByVal TimeStamping As Boolean)
        Me.LogFile = LogFileName
        Me.TimeStamping = TimeStamping
        ' Default markers; each can be changed afterwards through its property.
        Me.EndMark = "===END==="
        Me.ProcessSign = "."
        Me.ActionEndMark = "DONE."
        Me.SeparatorMark = "-"c
    End Sub
    '*********************************************
    '==================================================================
    'Methods
    'Terminate logging
    '*********************************************
    Public Sub Terminate()
        'Write end
        If Not String.IsNullOrEmpty(Me.LogFile) And Not String.IsNullOrEmpty(Me.EndMark) Then
            ' The end mark is appended without a line break or time stamp and is not shown on the
            ' console, since it bypasses GenOutput.
            File.AppendAllText(Me.LogFile, Me.EndMark)
        End If

        'Show at Console?
        System.Console.WriteLine("Press any key to continue . . .")
        ' Blocks until a key is pressed, so Terminate suits interactive runs at the end of the
        ' program.
        Console.ReadKey()
    End Sub
    '*********************************************
    Public Sub Progress()
        ' Written without a line break, so repeated calls build a row of signs on one line; the
        ' log file does not receive them.
        System.Console.Write(Me.ProcessSign)
    End Sub
    '*********************************************
    Public Sub ProgressFinish()
        ' Ends the row of progress signs so that the next output starts on a fresh line.
        System.Console.WriteLine(String.Empty)
    End Sub
    '*********************************************
    Public Sub AddSeparator()
        ' One character less than the buffer width keeps the line from wrapping into an extra
        ' empty line. A width of 80 writes 79 marks; without a terminal (width 0) 80 is taken.
        Dim Val As String = New String(Me.SeparatorMark, If(System.Console.BufferWidth > 0, System.Console.BufferWidth, 80) - 1)
        GenOutput(Val)
    End Sub
    '*********************************************
    Public Sub StartAction(ByVal Text As String)
        ' Meant to be paired with TerminateAction, which writes ActionEndMark on its own line
        ' after the action's output.
        GenOutput(Text & "...")
    End Sub
    '*********************************************
    Public Sub TerminateAction()
        Me.TerminateAction(False)
    End Sub
    '*********************************************
    Public Sub TerminateAction(ByVal Separate As Boolean)
        GenOutput(Me.ActionEndMark)
        ' With Separate set, a separator line follows the end mark in both targets.
        If Separate Then AddSeparator()
    End Sub
    '*********************************************
    Public Sub WriteLine(ByVal Text As String)
        GenOutput(Text)
    End Sub
    '*********************************************
    Public Sub WriteInfo(ByVal Text As String)
        GenOutput("  " & Text)
    End Sub
    '*********************************************
    Public Sub WriteError(ByVal Text As String)
        ' Wraps the text in markers so that errors stand out; for example, 'disk full' becomes
        ' '!!!<disk full>!!!' on the console and in the log.
        GenOutput("!!!<" & Text & ">!!!")
    End Sub
    '*********************************************
    Private Sub GenOutput(ByVal Text As String)
        'Generate time stamping if requested
        If Me.TimeStamping Then
            ' The 's' format gives a sortable year-first date and time, and a colon follows it
            ' before the text; the stamped text goes to both targets.
            Text = Microsoft.VisualBasic.Format(Microsoft.VisualBasic.Now(), "s") & ":" & Text
        End If

        'Show at console
        System.Console.WriteLine(Text)

        'Generate file
        If Not String.IsNullOrEmpty(Me.LogFile) Then File.AppendAllText(Me.LogFile, Text & Environment.NewLine)
    End Sub
    '*********************************************

End Class
End Namespace
