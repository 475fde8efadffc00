' Holds the settings for one frequency response sweep: the two instrument resource strings, the
' sweep mode, the linear range or explicit frequency list, the stimulus level, the analyzer sweep
' time and display update. Each property only reads and writes its backing field, with no checks
' on the value. The DisplayName and Category attributes label and group the properties when they
' are shown in a property grid.
Namespace InstControl
Public Class cSweepControl

    Public Enum eSweepMode
        Linear
        ListBased
    End Enum

    ''' <summary>
    ''' Default VISA resource strings over TCP/IP; cFreRes.Sweep opens these only when its
    ''' instrument is not already open.
    ''' </summary>
    Private MyGeneratorID As String = "TCPIP::generator.example::INSTR"
    Private MyAnalyzerID As String = "TCPIP::analyzer.example::INSTR"

    <System.ComponentModel.DisplayName("Generator ID:")>
    <System.ComponentModel.Category("Used instruments")>
    Public Property GeneratorID() As String
        Get
            Return MyGeneratorID
        End Get
        Set(ByVal value As String)
            MyGeneratorID = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Analyzer ID:")>
    <System.ComponentModel.Category("Used instruments")>
    Public Property AnalyzerID() As String
        Get
            Return MyAnalyzerID
        End Get
        Set(ByVal value As String)
            MyAnalyzerID = value
        End Set
    End Property

    ''' <summary>
    ''' In Linear mode the start, stop and step values are used and FrequencyList is ignored; in
    ''' ListBased mode only FrequencyList counts.
    ''' </summary>
    Private MySweepMode As eSweepMode = eSweepMode.Linear

    <System.ComponentModel.DisplayName("Sweep Mode")>
    <System.ComponentModel.Category("Sweep Mode")>
    Public Property SweepMode() As eSweepMode
        Get
            Return MySweepMode
        End Get
        Set(ByVal value As eSweepMode)
            MySweepMode = value
        End Set
    End Property

    ''' <summary>
    ''' The defaults give a 100 MHz to 1 GHz sweep; a start above the stop is allowed and sweeps
    ''' downward.
    ''' </summary>
    Private MyFrequencyStart As Double = 100000000

    <System.ComponentModel.DisplayName("Start Frequency")>
    <System.ComponentModel.Category("Frequency Sweep")>
    Public Property FrequencyStart() As Double
        Get
            Return MyFrequencyStart
        End Get
        Set(ByVal value As Double)
            MyFrequencyStart = value
        End Set
    End Property

    Private MyFrequencyStop As Double = 1000000000

    <System.ComponentModel.DisplayName("Stop Frequency")>
    <System.ComponentModel.Category("Frequency Sweep")>
    Public Property FrequencyStop() As Double
        Get
            Return MyFrequencyStop
        End Get
        Set(ByVal value As Double)
            MyFrequencyStop = value
        End Set
    End Property

    ''' <summary>
    ''' Read as a magnitude: the sweep negates it when stop lies below start, so a positive value
    ''' keeps both directions working.
    ''' </summary>
    Dim MyFrequencySteps As Double = 10000000

    <System.ComponentModel.DisplayName("Frequency Stepping")>
    <System.ComponentModel.Category("Frequency Sweep")>
    Public Property FrequencySteps() As Double
        Get
            Return MyFrequencySteps
        End Get
        Set(ByVal value As Double)
            MyFrequencySteps = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands back the stored array itself, so changing its elements changes these
    ''' settings; the sweep copies it into its own list before measuring.
    ''' </summary>
    Dim MyFrequencyList As Double() = {}

    <System.ComponentModel.DisplayName("Frequency List")>
    <System.ComponentModel.Category("Frequency List")>
    Public Property FrequencyList() As Double()
        Get
            Return MyFrequencyList
        End Get
        Set(ByVal value As Double())
            MyFrequencyList = value
        End Set
    End Property

    ''' <summary>
    ''' Sent to the generator as its output level and to the analyzer as its level setting, and each
    ''' RMS reading is subtracted from it to give the stored attenuation.
    ''' </summary>
    Private MyLevel As Double = -10

    <System.ComponentModel.DisplayName("Signal Power")>
    <System.ComponentModel.Category("Stimulus")>
    Public Property Level() As Double
        Get
            Return MyLevel
        End Get
        Set(ByVal value As Double)
            MyLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the analyzer as the sweep time of every zero span sweep, so it sets how long each
    ''' frequency point takes.
    ''' </summary>
    Private MySweepTime As Double = 0.1

    <System.ComponentModel.DisplayName("Sweep Time")>
    <System.ComponentModel.Category("Main")>
    Public Property SweepTime() As Double
        Get
            Return MySweepTime
        End Get
        Set(ByVal value As Double)
            MySweepTime = value
        End Set
    End Property

    ''' <summary>
    ''' Sent to both instruments' display update setting right after their preset.
    ''' </summary>
    Private MyDisplayUpdate As Boolean = False

    <System.ComponentModel.DisplayName("Diplay Update")>
    <System.ComponentModel.Category("Misc")>
    Public Property DisplayUpdate() As Boolean
        Get
            Return MyDisplayUpdate
        End Get
        Set(ByVal value As Boolean)
            MyDisplayUpdate = value
        End Set
    End Property

End Class
End Namespace
