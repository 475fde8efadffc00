' Parses text answers from two instrument families, FSx and SMx, into hardware part records,
' instrument enum values, option lists, firmware versions and serial numbers. sHWInfo turns one
' part entry into named fields, and for FSx it fills AdditionalInfo through
' AnswerParser.OrderNumberDataBase, a fixed lookup from order number to display name. Most
' AnswerParser functions split one raw answer on commas and pick fields by position, returning an
' empty or placeholder value when a field is absent. FSx_GetFmrName builds on FSx_DIAG_SERV_HWIN,
' and FSx_GetSerialNumber builds on FSx_GetDeviceOrderAndSerialNumbers.
Imports Microsoft.VisualBasic
Namespace InstCommand
''' <summary>
''' One hardware part as reported by an instrument; fields that the answer does not supply stay as
''' empty strings.
''' </summary>
Public Structure sHWInfo
    Public Name As String
    Public Serial As String
    Public OrderNumber As String
    Public Model As String
    Public HardwareCode As String
    Public Revision As String
    Public SubRevision As String
    Public AdditionalInfo As String

    Sub New(ByVal InstrumentAnswer As String, ByVal InstType As eInstType)
        ' Every field starts empty, so a short answer leaves the missing fields empty rather than
        ' Nothing.
        Name = String.Empty
        Serial = String.Empty
        OrderNumber = String.Empty
        Model = String.Empty
        HardwareCode = String.Empty
        Revision = String.Empty
        SubRevision = String.Empty
        AdditionalInfo = String.Empty

        Dim tmp() As String
        Select Case InstType
            Case eInstType.FSx
                'Example "FRONTEND1|1306.4215.xx |1307015xx |FRONTEND1|R36L0229|1|1|1|1|11.0.0.502|11.0.0.502|9740"
                tmp = InstrumentAnswer.Split("|"c)
                If tmp.GetUpperBound(0) >= 0 Then Name = tmp(0)
                If tmp.GetUpperBound(0) >= 1 Then Serial = tmp(1)
                If tmp.GetUpperBound(0) >= 2 Then OrderNumber = tmp(2)
                If tmp.GetUpperBound(0) >= 3 Then Model = tmp(3)
                If tmp.GetUpperBound(0) >= 4 Then HardwareCode = tmp(4)
                If tmp.GetUpperBound(0) >= 5 Then Revision = tmp(5)
                If tmp.GetUpperBound(0) >= 6 Then SubRevision = tmp(6)

                ' Runs after OrderNumber is set because the lookup keys on it; an unknown number
                ' comes back unchanged, so AdditionalInfo then repeats OrderNumber.
                AdditionalInfo = AnswerParser.OrderNumberDataBase(Me)
            Case eInstType.SMx
                '"CPU instance board PLX;version 03"
                tmp = InstrumentAnswer.Split(New Char() {" "c})
                Name = tmp(0)
        End Select
    End Sub

    Public Overrides Function ToString() As String
        ' Gives "Name - OrderNumber", with " (AdditionalInfo)" added when that is set.
        Dim _Return As String = Name & " - " & OrderNumber
        If Not String.IsNullOrEmpty(AdditionalInfo) Then _Return &= " (" & AdditionalInfo & ")"
        Return _Return
    End Function

    ''' <summary>
    ''' Builds a comma-separated summary of the non-empty fields, using "???" when Name is empty.
    ''' HardwareCode and AdditionalInfo are not included. For example, Name "X" and Serial "1" give
    ''' "X, Serial 1".
    ''' </summary>
    Public Function VerboseInfo() As String
        Dim _Return As New List(Of String)
        Dim JoinCharakter As String = ", "
        If Not String.IsNullOrEmpty(Name) Then
            _Return.Add(Name)
        Else
            _Return.Add("???")
        End If
        If Not String.IsNullOrEmpty(OrderNumber) Then _Return.Add("OrderNumber " & OrderNumber)

        If Not String.IsNullOrEmpty(Serial) Then _Return.Add("Serial " & Serial)

        If Not String.IsNullOrEmpty(Model) Then _Return.Add("Model " & Model)

        If Not String.IsNullOrEmpty(Revision) Then _Return.Add("Revision " & Revision)
        If Not String.IsNullOrEmpty(SubRevision) Then _Return.Add("SubRevision " & SubRevision)

        Return Join(_Return.ToArray, JoinCharakter)
    End Function
End Structure

Public Class AnswerParser
    ''' <summary>
    ''' Checks the markers in order, and the first match wins, so an answer containing both
    ''' "FRONTEND1" and a quoted "FSQ|" gives FSP. The leading quote plus the trailing "|" or "
    ''' DEVICE" stop a short name from matching a longer one, for example "FSV DEVICE" against "FSVR
    ''' DEVICE".
    ''' </summary>
    Public Shared Function FSx_InstTypeFromOPTQuery(ByVal HWInfo As String) As InstControl.eInstrument
        If HWInfo.Contains("FSL DEVICE") Then
            Return InstControl.eInstrument.FSL
        ElseIf HWInfo.Contains("FRONTEND1") Then
            Return InstControl.eInstrument.FSP
        ElseIf HWInfo.Contains(Chr(34) & "FSQ|") Then
            Return InstControl.eInstrument.FSQ
        ElseIf HWInfo.Contains(Chr(34) & "FSG|") Then
            Return InstControl.eInstrument.FSG
        ElseIf HWInfo.Contains(Chr(34) & "FSUP|") Then
            Return InstControl.eInstrument.FSUP
        ElseIf HWInfo.Contains(Chr(34) & "FMU|") Then
            Return InstControl.eInstrument.FMU
        ElseIf HWInfo.Contains(Chr(34) & "FSV DEVICE") Then
            Return InstControl.eInstrument.FSV
        ElseIf HWInfo.Contains(Chr(34) & "FSVR DEVICE") Then
            Return InstControl.eInstrument.FSVR
        ElseIf HWInfo.Contains(Chr(34) & "FSW DEVICE") Then
            Return InstControl.eInstrument.FSW
        ElseIf HWInfo.Contains(Chr(34) & "FSWG DEVICE") Then
            Return InstControl.eInstrument.FSWG
        Else
            Return InstControl.eInstrument.Unknown
        End If
    End Function

    ''' <summary>
    ''' Substring tests in order, and the first match wins. An IDN containing none of the four model
    ''' strings gives Unknown.
    ''' </summary>
    Public Shared Function SMx_InstTypeFromIDNQuery(ByVal IDN As String) As InstControl.eInstrument
        'SMY|SMY|1091.4201.24|100208|4.63|SMY-B11/B15
        If IDN.Contains("SMATE200A") Then
            Return InstControl.eInstrument.SMATE
        ElseIf IDN.Contains("SMU200A") Then
            Return InstControl.eInstrument.SMU
        ElseIf IDN.Contains("SMBV100A") Then
            Return InstControl.eInstrument.SMBV
        ElseIf IDN.Contains("SMJ100A") Then
            Return InstControl.eInstrument.SMJ
        Else
            Return InstControl.eInstrument.Unknown
        End If
    End Function

    ''' <summary>
    ''' The model is taken from the second comma field of the IDN answer.
    ''' </summary>
    Public Shared Function FSx_ModelIDFromIDN(ByVal IDNAnswer As String) As Integer
        Dim IDNParts() As String = VelreFen.BELLERIX.StringOp.Manipulation.SplitFast(IDNAnswer, ",")
        Dim IDNModel As String = IDNParts(1)

        Dim ModelID As String = String.Empty
        ' Longer names come before their prefixes (FSUP before FSU, FSVR before FSV, FSWG before
        ' FSW), so a name is replaced whole rather than leaving a fragment such as "P".
        Dim RSModels() As String = New String() {"FSQ", "FSUP", "FSU", "FSP", "FSG", "FMU", "FSVR", "FSV", "FSL", "FSMR", "FSWG", "FSW", "-", " "}
        Call VelreFen.BELLERIX.StringOp.Manipulation.ReplaceInPlace(IDNModel, RSModels, ModelID)

        'FSU-~ ~ Option without transverter and without optional bandwidth
        'FSU-67~ ~ Option with transverter or another optional bandwidth
        Dim _Return As Integer
        Try
            ' What remains after the replacements should be the numeric model suffix, for example
            ' "FSU-67" gives 67. If anything non-numeric remains, or nothing is left, CInt throws
            ' and the result is -1.
            _Return = CInt(IDNModel)
        Catch ex As Exception
            _Return = -1
        End Try

        Return _Return
    End Function

    ''' <summary>
    ''' Returns the trimmed comma-separated items, without blank items and items that are exactly
    ''' "0", rejoined with "," and no spaces.
    ''' </summary>
    Public Shared Function FSx_OPT_Query(ByVal Answer As String) As String
        'FSQ, "0, K40, K9, K30, B28, 00.10.45.21"
        Dim hwkennung() As String = VelreFen.BELLERIX.StringOp.Manipulation.SplitFast(Answer, ",")
        Dim _Return As New List(Of String)

        For Each s As String In hwkennung
            ' The test is on the trimmed text, so " 0" is dropped as well.
            If s.Trim.Length > 0 AndAlso s.Trim <> "0" Then
                _Return.Add(s.Trim)
            End If
        Next

        Return Join(_Return.ToArray, ",")
    End Function

    ''' <summary>
    ''' Keeps trimmed items containing a "K" anywhere, in either case. For the sample this gives
    ''' "K40,K9,K30".
    ''' </summary>
    Public Shared Function FSx_Get_K_Options(ByVal Answer As String) As String
        'FSQ, "0, K40, K9, K30, B28, 00.10.45.21"
        Dim hwkennung() As String = VelreFen.BELLERIX.StringOp.Manipulation.SplitFast(Answer, ",")
        Dim _Return As New List(Of String)

        For Each s As String In hwkennung
            If s.Trim.Length > 0 And s.ToUpper.Contains("K") Then
                _Return.Add(s.Trim)
            End If
        Next

        Return Join(_Return.ToArray, ",")
    End Function

    ''' <summary>
    ''' Same as FSx_Get_K_Options but for "B", so the sample gives "B28". The test looks for the
    ''' letter anywhere in an item, so any item containing a "B" is kept.
    ''' </summary>
    Public Shared Function FSx_Get_B_Options(ByVal Answer As String) As String
        'FSQ, "0, K40, K9, K30, B28, 00.10.45.21"
        Dim hwkennung() As String = VelreFen.BELLERIX.StringOp.Manipulation.SplitFast(Answer, ",")
        Dim _Return As New List(Of String)

        For Each s As String In hwkennung
            If s.Trim.Length > 0 And s.ToUpper.Contains("B") Then
                _Return.Add(s.Trim)
            End If
        Next

        Return Join(_Return.ToArray, ",")
    End Function

    ''' <summary>
    ''' Removes a known family prefix plus hyphen from each item, so the sample gives
    ''' "B9,B12,B55,K186". Unlike the FSx variants, blank items are kept.
    ''' </summary>
    Public Shared Function SMx_OPT_Query(ByVal Answer As String) As String
        'SMU-B9,SMU-B12,SMU-B55,SMU-K186
        Dim hwkennung() As String = VelreFen.BELLERIX.StringOp.Manipulation.SplitFast(Answer, ",")
        Dim _Return As New List(Of String)
        Dim s2 As String
        For Each s As String In hwkennung
            s2 = s
            ' The replacements run one after another on the same string, so each listed prefix is
            ' removed wherever it occurs in the item.
            For Each p As String In New String() {"SMU", "SMATE", "SMJ", "SMBV", "AMU", "AFQ"}
                s2 = s2.Replace(p & "-", String.Empty)
            Next
            _Return.Add(s2.Trim)
        Next

        Return Join(_Return.ToArray, ",")
    End Function

    ''' <summary>
    ''' Takes a list of quoted part entries separated by "," and turns each entry into an FSx
    ''' sHWInfo.
    ''' </summary>
    Public Shared Function FSx_DIAG_SERV_HWIN(ByVal InstrumentAnswer As String) As sHWInfo()
        Dim _Return As New List(Of sHWInfo)
        ' Removes the outer quotes so that splitting on quote-comma-quote leaves clean entries.
        ' The trailing comma is removed before the trailing quote because answers can end in a
        ' quote followed by a comma.
        If InstrumentAnswer.StartsWith(Chr(34)) Then InstrumentAnswer = InstrumentAnswer.Substring(1)
        If InstrumentAnswer.EndsWith(",") Then InstrumentAnswer = InstrumentAnswer.Substring(0, InstrumentAnswer.Length - 1)
        If InstrumentAnswer.EndsWith(Chr(34)) Then InstrumentAnswer = InstrumentAnswer.Substring(0, InstrumentAnswer.Length - 1)
        For Each s As String In StringOp.Manipulation.SplitFast(InstrumentAnswer, Chr(34) & "," & Chr(34))
            _Return.Add(New sHWInfo(s, eInstType.FSx))
        Next

        Return _Return.ToArray
    End Function

    ''' <summary>
    ''' Returns the AdditionalInfo of the last part whose name contains both "CPU" and "BOARD", in
    ''' any case. If no part matches, the result is empty.
    ''' </summary>
    Public Shared Function FSx_GetFmrName(ByVal InstrumentAnswer As String) As String
        Dim _Return As String = String.Empty

        For Each s As sHWInfo In FSx_DIAG_SERV_HWIN(InstrumentAnswer)
            ' A later match overwrites an earlier one, so the last qualifying part decides.
            If s.Name.ToUpper.Contains("CPU") And s.Name.ToUpper.Contains("BOARD") Then
                _Return = s.AdditionalInfo
            End If
        Next
        Return _Return
    End Function

    ''' <summary>
    ''' Takes the third comma field and returns its last "/" segment, so "a/b/c" gives "c". If the
    ''' field has no "/", including when it is missing, the result is "000000".
    ''' </summary>
    Public Shared Function FSx_GetSerialNumber(ByVal InstrumentAnswer As String) As String
        'Klappergass (1300.0002K04) - Antike Version
        'FSL1616-01-FSL-2000 (1168.8008K04/100013/K04) - OPT Query
        'FSP30/1093.4495K03-102342-ZM (1093.4495K03/100930)
        'FSP30-FSL/1301.5502.30-1105.0008K04-19-3003-ZM@"/100155/30"
        '"FSV-B25FSV LDCSVO",,"FSV-B25/1310.9340.25/821029/8.01.34","7.04.26.631","*"

        'Sonderfall FSVR
        'FSVR1307.9002K09/USG/100634/K09/K91",,101248
        Dim _Return As String = "000000"
        Dim tmp3() As String = FSx_GetDeviceOrderAndSerialNumbers(InstrumentAnswer).Split(New Char() {"/"c})

        If tmp3.GetUpperBound(0) >= 1 Then
            _Return = tmp3(tmp3.GetUpperBound(0))
        End If

        Return _Return
    End Function


    ''' <summary>
    ''' Returns the third comma field as it is, or empty if there are fewer than three fields.
    ''' Quotes are not treated specially, so a comma inside quotes also counts as a separator.
    ''' </summary>
    Public Shared Function FSx_GetDeviceOrderAndSerialNumbers(ByVal InstrumentAnswer As String) As String
        'FSP30-FSL/1301.5502.30-1105.0008K04-19-3003-ZM@"/100155/30"

        Dim _Return As String = String.Empty
        Dim tmp1() As String = InstrumentAnswer.Split(New Char() {","c})

        If tmp1.GetUpperBound(0) >= 2 Then
            _Return = tmp1(2)
        End If

        Return _Return
    End Function


    ''' <summary>
    ''' Returns the fourth comma field, or empty if there is none. The split ignores quoting.
    ''' </summary>
    Public Shared Function FSx_GetFwVersion(ByVal InstrumentAnswer As String) As String
        'FSP30-FSL/1301.5502.30-1105.0008K04-19-3003-ZM@",¸C-A001;V-1.3 ; HWR-L04; BuildDate-Oct 30 2008",1208.8806.01

        Dim _Return As String = String.Empty


        Dim tmp1() As String = InstrumentAnswer.Split(New Char() {","c})
        If tmp1.GetUpperBound(0) >= 3 Then
            _Return = tmp1(3)
        End If


        Return _Return
    End Function


    ''' <summary>
    ''' Returns the fourth comma field, which is "V3.81" for the sample, or empty if there are fewer
    ''' than four fields.
    ''' </summary>
    Public Shared Function SMx_GetFwVersion(ByVal InstrumentAnswer As String) As String
        'Type,Artikel,Revision,FW,Options
        'SMU200A,SMU-B51/1160.4600/100059/,1,V3.81,SMU-B2/1160.3607/100007/,SMU-B3/1160.3407/100005/,SMU-B9,"1104.0007.02",0,SMC-B12/1160.4400/100047/,SMU-B13C/1160.3507/100006/,SMU-B15/1407.4008/100066/,SMU-B18/1407.4508/100086/,SMU-B30/1160.4000/100037/,SMU-B31/1160.5505/100116/,SMU-B53/1160.4418/100048/,SMU-K42/1160.6463/100115/,SMU-K55/1160.5005/100119/,"V23.41",,

        Dim _Return As String = String.Empty


        Dim tmp1() As String = InstrumentAnswer.Split(New Char() {","c})
        If tmp1.GetUpperBound(0) >= 3 Then
            _Return = tmp1(3)
        End If


        Return _Return
    End Function

    ''' <summary>
    ''' Builds one part per dictionary key, and only the key text is parsed. The values are not
    ''' read, and the dictionary is not changed.
    ''' </summary>
    Public Shared Function SMx_DIAG_BGIN_CAT(ByRef InstrumentAnswers As Dictionary(Of String, String)) As sHWInfo()
        Dim _Return As New List(Of sHWInfo)
        For Each s As String In InstrumentAnswers.Keys
            _Return.Add(New sHWInfo(s, eInstType.SMx))
        Next

        Return _Return.ToArray
    End Function

    ''' <summary>
    ''' Looks up an exact order-number string and returns a display name. Because the match is
    ''' exact, padding spaces stop an entry from matching.
    ''' </summary>
    Friend Shared Function OrderNumberDataBase(ByRef Part As sHWInfo) As String
        Select Case Part.OrderNumber
            Case "1307.9002"
                Return "FSV"
            Case "1310.9522"
                Return "FSV-B4"

            Case "1091.2820"
                Return "FMR MIP6/1+"
            Case "1091.2520"
                Return "FMR6/5"
            Case "1091.2750"
                Return "FMR6/2"
            Case "1091.2814"
                Return "FMR6/1+"
            Case "1091.2808"
                Return "FMR6/1+"
            Case "1091.2720"
                Return "FMR6/1"
            Case "0041.2437"
                Return "FMR5+ TEILEKIT"
            Case "1091.2789"
                Return "FMR5 VARIANTE"
            Case "1091.2689"
                Return "FMR5+"
            Case "1091.2289"
                Return "FMR5"
            Case "1091.2908"
                Return "FMR6/5+"
            Case "1091.2920"
                Return "FMR6/5L"
            Case "1091.2914"
                Return "FMR6/5L+"
            Case "1091.2895"
                Return "FMR7/2"
            Case "1091.3104"
                Return "FMR7/3"
            Case "1091.3140"
                Return "FMR7/5"
            Case "1091.3204"
                Return "FMR7/6"
            Case "1091.3304"
                Return "FMR7/6L"
            Case "1206.0600"
                Return "FMR7/7"
            Case "1091.1582"
                Return "FMR9/5"
            Case "1091.1347"
                Return "FMR9/3"
            Case "1206.0181"
                Return "FMR9/5 MIT 2X1 GBIT LAN"
            Case "1091.1599"
                Return "FMR9/6"
            Case "1206.0198"
                Return "FMR9/6 MIT 2X1 GBIT LAN"
            Case "1206.3400"
                Return "FMR11/3"
            Case "1206.3416"
                Return "FMR11/5"
            Case "1206.0146"
                Return "NR IPC 10/2"
            Case "1206.0152"
                Return "NR IPC 10/5"
            Case "1206.0169"
                Return "NR IPC 10/2 MIT AUDIO"
            Case "1206.175"
                Return "NR IPC 10/5 MIT AUDIO"
            Case "1206.0223"
                Return "NR IPC 10/6 MIT AUDIO"
            Case "1206.3200"
                Return "NR IPC 11/2"
            Case "1206.3216"
                Return "NR IPC 11/4"

            ' Unknown order numbers are returned unchanged, so the caller never gets an empty
            ' result unless OrderNumber itself is empty.
            Case Else
                Return Part.OrderNumber
        End Select
    End Function
End Class
End Namespace
