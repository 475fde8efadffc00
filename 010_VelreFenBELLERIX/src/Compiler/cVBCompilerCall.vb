Namespace Compiler
''' <summary>
''' Turns the settings held in its fields into one space-separated command line for the VB compiler,
''' and separately builds the text of an assembly-info source file; nothing here starts the
''' compiler.
''' </summary>
Public Class cVBCompilerCall
#Region "Definitions and constants"
    ''' <summary>
    ''' Only Quiet and Verbose change the command line, adding /quiet or /verbose; Normal adds no
    ''' switch.
    ''' </summary>
    Public Enum eCompilerMessages
        Quiet
        Normal
        Verbose
    End Enum

    ''' <summary>
    ''' Member names are written verbatim after /debug:, so renaming a member changes the command
    ''' line.
    ''' </summary>
    Public Enum eDebugLevel
        Off
        Pdbonly
        Full
    End Enum

    ''' <summary>
    ''' The member name goes verbatim after /target:, so EXE yields /target:EXE, and the member also
    ''' picks the output file extension.
    ''' </summary>
    Public Enum eTargetType
        EXE
        WinEXE
        Library
        [Module]
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' CreateCompileCommand appends the standard imports and reference to these lists on every call
    ''' and never clears them, so after two calls each standard entry appears twice in /imports: and
    ''' /reference:.
    ''' </summary>
    Public ImportList As New List(Of String)
    Public ReferenceList As New List(Of String)

    ''' <summary>
    ''' Built for each instance from the SYSTEMROOT environment variable; the WinNTRoot argument of
    ''' CreateCompileCommand has no effect on this path.
    ''' </summary>
    Private MyCompilerLocation As String = Environment.GetEnvironmentVariable("SYSTEMROOT") & "\Microsoft.NET\Framework\v2.0.50727\Vbc.exe"
    Private MyTargetType As eTargetType = eTargetType.Library
    Private MyDebugLevel As eDebugLevel = eDebugLevel.Off
    Private MyDefineDEBUG As Boolean = False
    Private MyDefineTRACE As Boolean = False
    ''' <summary>
    ''' Joined to BaseName with a backslash for /out: and /doc:, so with the empty default the paths
    ''' come out as \BaseName.dll and \BaseName.xml.
    ''' </summary>
    Private MyOutputPath As String = String.Empty
    Private MyKeyfile As String = String.Empty
    Private MyRootNamespace As String = String.Empty
    Private MyBuildDOC As Boolean = True
    Private MyOptimize As Boolean = True
    Private MyRemoveIntChecks As Boolean = True
    Private MyCompilerOutput As eCompilerMessages = eCompilerMessages.Normal

    Public Property CompilerLocation() As String
        Get
            Return MyCompilerLocation
        End Get
        Set(ByVal value As String)
            MyCompilerLocation = value
        End Set
    End Property

    Public Property TargetType() As eTargetType
        Get
            Return MyTargetType
        End Get
        Set(ByVal value As eTargetType)
            MyTargetType = value
        End Set
    End Property

    Public Property DebugLevel() As eDebugLevel
        Get
            Return MyDebugLevel
        End Get
        Set(ByVal value As eDebugLevel)
            MyDebugLevel = value
        End Set
    End Property

    Public Property DefineDEBUG() As Boolean
        Get
            Return MyDefineDEBUG
        End Get
        Set(ByVal value As Boolean)
            MyDefineDEBUG = value
        End Set
    End Property

    Public Property DefineTRACE() As Boolean
        Get
            Return MyDefineTRACE
        End Get
        Set(ByVal value As Boolean)
            MyDefineTRACE = value
        End Set
    End Property

    Public Property OutputPath() As String
        Get
            Return MyOutputPath
        End Get
        Set(ByVal value As String)
            MyOutputPath = value
        End Set
    End Property

    Public Property Keyfile() As String
        Get
            Return MyKeyfile
        End Get
        Set(ByVal value As String)
            MyKeyfile = value
        End Set
    End Property

    Public Property RootNamespace() As String
        Get
            Return MyRootNamespace
        End Get
        Set(ByVal value As String)
            MyRootNamespace = value
        End Set
    End Property

    Public Property BuildDOC() As Boolean
        Get
            Return MyBuildDOC
        End Get
        Set(ByVal value As Boolean)
            MyBuildDOC = value
        End Set
    End Property

    Public Property Optimize() As Boolean
        Get
            Return MyOptimize
        End Get
        Set(ByVal value As Boolean)
            MyOptimize = value
        End Set
    End Property

    Public Property RemoveIntChecks() As Boolean
        Get
            Return MyRemoveIntChecks
        End Get
        Set(ByVal value As Boolean)
            MyRemoveIntChecks = value
        End Set
    End Property

    Public Property CompilerOutput() As eCompilerMessages
        Get
            Return MyCompilerOutput
        End Get
        Set(ByVal value As eCompilerMessages)
            MyCompilerOutput = value
        End Set
    End Property
#End Region

#Region "Methods"
    Private Sub LoadStandardImports()
        ImportList.Add("Microsoft.VisualBasic")
        ImportList.Add("System")
        ImportList.Add("System.Collections")
        ImportList.Add("System.Collections.Generic")
        ImportList.Add("System.Diagnostics")
    End Sub

    ''' <summary>
    ''' Uses the caller's WinNTRoot, not SYSTEMROOT, so the referenced System.dll and the compiler
    ''' path can point at different Windows roots.
    ''' </summary>
    Private Sub LoadStandardReferences(ByVal WinNTRoot As String)
        ReferenceList.Add(WinNTRoot & "\Microsoft.NET\Framework\v2.0.50727\System.dll")
    End Sub

    ''' <summary>
    ''' Builds the switches in a fixed order, then the output file, then the source files, and
    ''' returns them joined by single spaces; SourceCodeFiles and BaseName are passed ByRef but only
    ''' read.
    ''' </summary>
    Public Function CreateCompileCommand(ByVal WinNTRoot As String, ByRef SourceCodeFiles As List(Of String), ByRef BaseName As String) As String
        Dim Compile As New List(Of String)
        Dim DefinedVariables As New Dictionary(Of String, String)
        LoadStandardImports()
        LoadStandardReferences(WinNTRoot)
        DefinedVariables.Add("CONFIG", "Release")
        DefinedVariables.Add("MyType", "Windows")
        DefinedVariables.Add("PLATFORM", "AnyCPU")
        Dim DefinitionAdds As New List(Of String)
        For Each Variable As String In DefinedVariables.Keys
            ' Each value is wrapped in backslash-escaped quotes, so CONFIG becomes
            ' CONFIG=\"Release\" with the backslashes kept, and the /define switch then puts the
            ' whole comma-joined list inside plain quotes.
            DefinitionAdds.Add(Variable & "=\""" & DefinedVariables.Item(Variable) & "\""")
        Next
        ' TRACE and DEBUG are defined as -1, the value VB uses for True, and follow the three
        ' fixed definitions.
        If Me.DefineTRACE Then DefinitionAdds.Add("TRACE=-1")
        If Me.DefineDEBUG Then DefinitionAdds.Add("DEBUG=-1")
        Compile.Add(Me.CompilerLocation)
        Compile.Add("/noconfig")
        Compile.Add("/nologo")
        Select Case CompilerOutput
            Case eCompilerMessages.Quiet
                Compile.Add("/quiet")
            Case eCompilerMessages.Verbose
                Compile.Add("/verbose")
        End Select
        If RootNamespace.Length > 0 Then Compile.Add("/rootnamespace:" & RootNamespace)
        ' Entries are comma-joined without quotes, so a reference path must contain no space to
        ' stay inside this one argument.
        Compile.Add("/imports:" & Join(ImportList.ToArray, ","))
        Compile.Add("/reference:" & Join(ReferenceList.ToArray, ","))
        Compile.Add("/define:""" & Join(DefinitionAdds.ToArray, ",") & """")
        If Not String.IsNullOrEmpty(Keyfile) Then
            Compile.Add("/keyfile:" & Keyfile)
        End If
        ' Off gives /debug- alone; Pdbonly gives /debug+ then /debug:Pdbonly, and Full gives
        ' /debug+ then /debug:Full.
        Compile.Add("/debug" & CStr(IIf(DebugLevel = eDebugLevel.Off, "-", "+")))
        If DebugLevel <> eDebugLevel.Off Then
            Compile.Add("/debug:" & System.Enum.GetName(GetType(eDebugLevel), Me.DebugLevel))
        End If
        Compile.Add("/optimize" & CStr(IIf(Optimize, "+", "-")))
        Compile.Add("/removeintchecks" & CStr(IIf(RemoveIntChecks, "+", "-")))
        Compile.Add("/optionexplicit+")
        ' Option Explicit and Option Strict are always switched on; no property controls them.
        Compile.Add("/optionstrict+")
        Compile.Add("/target:" & System.Enum.GetName(GetType(eTargetType), Me.TargetType))
        ' The XML doc file shares the output folder and BaseName, so OutputPath bin and BaseName
        ' Lib give /doc:bin\Lib.xml.
        If BuildDOC Then
            Compile.Add("/doc+")
            Compile.Add("/doc:" & OutputPath & "\" & BaseName & ".xml")
        Else
            Compile.Add("/doc-")
        End If
        ' Library keeps .dll, EXE and WinEXE give .exe and Module gives .netmodule, so Module with
        ' BaseName Lib and OutputPath bin yields /out:bin\Lib.netmodule.
        Dim Extension As String = ".dll"
        Select Case Me.TargetType
            Case eTargetType.EXE, eTargetType.WinEXE
                Extension = ".exe"
            Case eTargetType.Module
                Extension = ".netmodule"
        End Select
        Compile.Add("/out:" & OutputPath & "\" & BaseName & Extension)
        Dim Files As New List(Of String)
        ' Source files keep their list order and are joined with spaces without quotes, so each
        ' path must be free of spaces; an empty list leaves a trailing space at the end of the
        ' command.
        For Each File As String In SourceCodeFiles
            Files.Add(File)
        Next
        Compile.Add(Join(Files.ToArray, " "))
        Return Join(Compile.ToArray, " ")
    End Function

    ''' <summary>
    ''' Returns VB source text of assembly-level attributes, one per line joined with
    ''' Environment.NewLine; Basename serves as both title and product, and the one version string
    ''' feeds both AssemblyVersion and AssemblyFileVersion.
    ''' </summary>
    Public Shared Function CreateAssemblyInfo(ByVal Basename As String, ByVal GUID As System.Guid, ByVal COMVisible As Boolean, ByVal Version As Version) As String
        Dim AssemblyInfo As New List(Of String)
        With AssemblyInfo
            .Clear()
            .Add("Imports System")
            .Add("Imports System.Reflection")
            .Add("Imports System.Runtime.InteropServices")
            .Add("")
            .Add("<Assembly: AssemblyTitle(" & TextString(Basename) & ")> ")
            .Add("<Assembly: AssemblyDescription(" & TextString("") & ")> ")
            .Add("<Assembly: AssemblyCompany(" & TextString("Bellefen & Prisator") & ")> ")
            .Add("<Assembly: AssemblyProduct(" & TextString(Basename) & ")> ")
            .Add("<Assembly: AssemblyCopyright(" & TextString("Copyright © Bellefen & Prisator " & Format(Now.Year, "0000")) & ")> ")
            .Add("<Assembly: AssemblyTrademark(" & TextString("") & ")> ")
            ' ComVisible takes a bare True or False literal, not a quoted string like the other
            ' attributes.
            .Add("<Assembly: ComVisible(" & CStr(IIf(COMVisible, "True", "False")) & ")>")
            .Add("<Assembly: Guid(" & TextString(GUID.ToString) & ")> ")
            ' Version.ToString prints only the components the Version was built with, so a Version
            ' of 1.2 yields "1.2".
            .Add("<Assembly: AssemblyVersion(" & TextString(Version.ToString) & ")> ")
            .Add("<Assembly: AssemblyFileVersion(" & TextString(Version.ToString) & ")> ")
        End With
        Return Join(AssemblyInfo.ToArray, Environment.NewLine)
    End Function

    ''' <summary>
    ''' Surrounds Text with quote characters without escaping quotes inside it, so Text must contain
    ''' none to remain a valid VB string literal.
    ''' </summary>
    Private Shared Function TextString(ByVal Text As String) As String
        Return """" & Text & """"
    End Function

#End Region

End Class
End Namespace
