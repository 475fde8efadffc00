' Builds SCPI service-function strings for the analyzer and reads its self-test ADC channels into
' running statistics. Function numbers come from Description attributes on eServiceFunction, found
' by reflection and quoted, with a %%1%% placeholder filled by a caller parameter. ReadADCValues
' builds one query per eSelftestADCChannels value and sends them as a single joined string through
' cVIF.ReadString. It then splits the reply on semicolons and adds each parsed number to the
' matching statistic. The averaging overload repeats this on a freshly initialized structure,
' while the by-reference overload expects Init to have run already.
Imports System.ComponentModel
Imports VelreFen.BELLERIX.InstControl

Namespace InstCommand
  Public Class FSx_ServiceFunctions

#Region "Definitions"
    Public Enum eServiceFunction
      <Description("0.5.1.0")> RestartFSW
      ''' <summary>
      ''' BuildFunction replaces the %%1%% token with its parameter, which here is the ADC channel
      ''' number.
      ''' </summary>
      <Description("2.0.22.0.SIRIUS_FRONTEND.SELFTEST%%1%%.ADC")> ReadFSWSelftestADC
    End Enum

    Private Shared Function Quote(ByVal Text As String) As String
      Return Chr(34) & Text & Chr(34)
    End Function

    ''' <summary>
    ''' Reads the member's Description attribute by reflection. If there is no attribute, or no
    ''' field of that name, it returns the member name itself.
    ''' </summary>
    Private Shared Function GetFunctionNumber(ByVal value As [Enum]) As String
      Dim EnumName As System.Reflection.FieldInfo = value.GetType().GetField(value.ToString())
      If Not IsNothing(EnumName) Then
        Dim Attributes() As DescriptionAttribute = EnumName.GetCustomAttributes(GetType(DescriptionAttribute), False)
        If Attributes.Length > 0 Then Return Attributes(0).Description
      End If
      ' and fall back
      Return value.ToString
    End Function

    ''' <summary>
    ''' Passes an empty parameter, so any %%1%% token is simply removed from the function number.
    ''' </summary>
    Public Shared Function BuildFunction(ByVal ServiceFunction As eServiceFunction) As String
      Return FSx_ServiceFunctions.BuildFunction(ServiceFunction, String.Empty)
    End Function

    Public Shared Function DATAINDetector_set(ByVal IsActive As Boolean, ByVal MeasTimeInMS As Integer) As String
      If Not IsActive Then
        Return "DIAG:SERV:SFUN " & Quote("2.0.21.13.0")
      End If
      ' Enabling sends two service functions in one string. For example, MeasTimeInMS 100 gives
      ' the second one the number "2.0.21.13.3.100".
      Return "DIAG:SERV:SFUN " & Quote("2.0.21.13.1") & ";:DIAG:SERV:SFUN " & Quote("2.0.21.13.3." & MeasTimeInMS.ToString.Trim)
    End Function

    Public Shared Function DATAINDetector_start() As String
      Return "DIAG:SERV:SFUN " & Quote("2.0.21.13.2")
    End Function

    Public Shared Function DATAINDetector_query() As String
      Return "DIAG:SERV:SFUN? " & Quote("2.0.21.13.5")
    End Function

    Public Shared Function BuildFunction(ByVal ServiceFunction As eServiceFunction, ByVal Parameter1 As String) As String

      ' Always built as a query, so each service function sent through it yields a reply.
      Dim RetVal As String = "DIAG:SERV:SFUN?"

      ' append the actual function
      RetVal = RetVal & " " & Quote(GetFunctionNumber(ServiceFunction))

      ' replace placeholders however
      RetVal = RetVal.Replace("%%1%%", Parameter1)

      Return RetVal
    End Function
#End Region

#Region "ADC Readout"
    ''' <summary>
    ''' The fields stay unset until Init runs. The averaging ReadADCValues calls Init before
    ''' accumulating any values.
    ''' </summary>
    Public Structure sSelftestADCValues
      Public RF As Math.Statistics.cSingleValueStatistics
      Public RF_Peak As Math.Statistics.cSingleValueStatistics
      Public IF1 As Math.Statistics.cSingleValueStatistics
      Public IF2 As Math.Statistics.cSingleValueStatistics
      Public IF2_Peak As Math.Statistics.cSingleValueStatistics
      Public IF3 As Math.Statistics.cSingleValueStatistics
      Public IF3_Peak As Math.Statistics.cSingleValueStatistics
      Public LO1 As Math.Statistics.cSingleValueStatistics
      Public LO2 As Math.Statistics.cSingleValueStatistics
      Public LO1_current As Math.Statistics.cSingleValueStatistics

      Public Sub Init()
        RF = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        RF_Peak = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        IF1 = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        IF2 = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        IF2_Peak = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        IF3 = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        IF3_Peak = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        LO1 = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        LO2 = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
        LO1_current = New Math.Statistics.cSingleValueStatistics(Math.Statistics.eValueType.Linear)
      End Sub
    End Structure

    Public Enum eSelftestADCChannels
      LEVEL_RF = 4
      PEAK_LEVEL_RF = 5
      PEAK_LEVEL_IF2 = 6
      LEVEL_IF2 = 7
      LEVEL_LO2 = 8
      LO1_I = 9
      LEVEL_LO1 = 10
      LEVEL_IF1 = 12
      PEAK_LEVEL_IF3 = 13
      LEVEL_IF3 = 14
    End Enum

    Public Shared Function ReadADCValues(ByRef VIF As cVIF, ByVal AVGCount As Integer) As sSelftestADCValues
      Dim RetVal As New sSelftestADCValues
      RetVal.Init()

      ' An AVGCount of zero or less skips the loop and returns statistics with no values added.
      For i As Integer = 1 To AVGCount
        ReadADCValues(VIF, RetVal)
      Next

      Return RetVal
    End Function

    Public Shared Sub ReadADCValues(ByRef VIF As cVIF, ByRef RetVal As sSelftestADCValues)
      'LO2, RF, LeistungVor<3dB>Verstär-Conv-Gain, IF1, IF2, IF3
      '/Schaltplan/Layout

      Dim ReadBack() As String
      ' build the string for read-back
      Dim Cmds As New List(Of String)
      ' Declared as Integer, so each enum value becomes its number. ToString then yields "4"
      ' rather than "LEVEL_RF", and the query ends in "SELFTEST4.ADC".
      Dim ToAdd As Integer
      Dim IndexMap As New Dictionary(Of eSelftestADCChannels, Integer)
      Dim Index As Integer = 0
      ' Index records each channel's position in the joined command string, which is also its
      ' position in the split reply. For the ten values 4 to 14 it runs 0 to 9; for example,
      ' LEVEL_IF1 (12) maps to 7.
      For Each ToAdd In System.Enum.GetValues(GetType(eSelftestADCChannels))
        Cmds.Add(BuildFunction(eServiceFunction.ReadFSWSelftestADC, ToAdd.ToString.Trim))
        IndexMap.Add(ToAdd, Index)
        Index += 1
      Next

      ' Read out the values from the multiple ADC channels. 
      ReadBack = Split(VIF.ReadString(Join(Cmds.ToArray, ";:")), ";")

      'During Machine Compilation the OutputLevel of the FSW
      'has to be set to -3dBm. As consequence we obtain the Gain of the FSW  as following
      'Gain = OutputLevel + MeasuredValue

      'Current measurent, only LO1_I if Score>0 it means that TX is on.
      With RetVal
        ' Val turns each reply fragment into a Double and gives 0 for text without a leading
        ' number. A reply with fewer than ten fragments makes the array index throw.
        .LO1_current.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.LO1_I))))

        .IF1.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.LEVEL_IF1))))
        .IF2.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.LEVEL_IF2))))
        .IF2_Peak.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.PEAK_LEVEL_IF2))))
        .IF3.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.LEVEL_IF3))))
        .IF3_Peak.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.PEAK_LEVEL_IF3))))

        .LO1.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.LEVEL_LO1))))
        .LO2.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.LEVEL_LO2))))

        .RF.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.LEVEL_RF))))
        .RF_Peak.AddValue(Val(ReadBack(IndexMap(eSelftestADCChannels.PEAK_LEVEL_RF))))
      End With
    End Sub

#End Region

  End Class
End Namespace
