' Maps each GSM enumeration handled here to display text and lists its members, with three
' functions per enumeration that together implement IEnumServices. For an enumeration E,
' E_ToString picks the label in a Select Case and returns String.Empty for any value it does not
' list. E_AllValues and E_AllStrings each build a new array in the same order, so index i of the
' string array is the label of index i of the value array. The class has no fields and keeps no
' state, so the functions can be called in any order and on any instance. Adding a member needs
' matching edits in all three functions, with both array bounds raised by one.
Option Strict On
'******************************************************************************
'*
'* DESCRIPTION: Enumeration services class to convert enumeration type members
'*              to their corresponding string representation and vice versa.
'*
'* class CEnumServices implements the enumeration service interface IEnumServices. 
'*
'******************************************************************************

Namespace GSMEnum


#Region "Class CEnumServices"
    ''' <summary> 
    ''' Represents enumeration services. Methods which are related to GSM++ / Evaluation 
    ''' specific enumeration types.
    ''' </summary> 
    Public Class CEnumServices
        Implements IEnumServices

#Region "Enumeration Methods"

        ''' <summary>
        ''' Returns "Okay" or "Fatal" for the two listed members. Any other value, such as an
        ''' integer cast to EAnswer that names no member here, falls to Case Else and gives
        ''' String.Empty rather than an exception, so callers can read an empty result as "no
        ''' label".
        ''' </summary>
        Function EAnswer_ToString(ByVal value As EAnswer) As String Implements IEnumServices.EAnswer_ToString
            Select Case value
                Case EAnswer.Okay
                    ' String.Concat with a single literal gives the same text as the literal
                    ' itself, so this branch returns exactly "Okay".
                    Return String.Concat("Okay")
                Case EAnswer.Fatal
                    Return String.Concat("Fatal")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(1) sets the upper bound to 1, giving two slots, 0 and 1. A new array is made
        ''' on every call, so a caller may reorder or overwrite it without changing what later calls
        ''' return.
        ''' </summary>
        Function EAnswer_AllValues() As EAnswer() Implements IEnumServices.EAnswer_AllValues
            Dim results(1) As EAnswer
            results(0) = EAnswer.Okay
            results(1) = EAnswer.Fatal
            Return results
        End Function

        ''' <summary>
        ''' Index 0 is "Okay" and index 1 is "Fatal", matching EAnswer_AllValues. The same words
        ''' appear as literals in EAnswer_ToString, and nothing ties the copies together, so an edit
        ''' to one must be repeated in the other.
        ''' </summary>
        Function EAnswer_AllStrings() As String() Implements IEnumServices.EAnswer_AllStrings
            Dim results(1) As String
            results(0) = "Okay"
            results(1) = "Fatal"
            Return results
        End Function

        ''' <summary>
        ''' Maps CONDUCTED to "Conducted" and RADIATED to "Radiated". The result is title case, so
        ''' it differs from value.ToString(), which would give the upper-case member name. Unlisted
        ''' values give String.Empty.
        ''' </summary>
        Function EAntenna_ToString(ByVal value As EAntenna) As String Implements IEnumServices.EAntenna_ToString
            Select Case value
                Case EAntenna.CONDUCTED
                    Return String.Concat("Conducted")
                Case EAntenna.RADIATED
                    Return String.Concat("Radiated")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' CONDUCTED is at index 0 and RADIATED at index 1. The position comes from these
        ''' assignments, not from the enum's underlying numbers.
        ''' </summary>
        Function EAntenna_AllValues() As EAntenna() Implements IEnumServices.EAntenna_AllValues
            Dim results(1) As EAntenna
            results(0) = EAntenna.CONDUCTED
            results(1) = EAntenna.RADIATED
            Return results
        End Function

        ''' <summary>
        ''' Index 0 "Conducted" and index 1 "Radiated" pair with EAntenna_AllValues, so a list built
        ''' from this array can turn a selected index straight back into the value at the same
        ''' index.
        ''' </summary>
        Function EAntenna_AllStrings() As String() Implements IEnumServices.EAntenna_AllStrings
            Dim results(1) As String
            results(0) = "Conducted"
            results(1) = "Radiated"
            Return results
        End Function

        ''' <summary>
        ''' Returns "Average" or "Maximum". The same words are produced by
        ''' ETraceOperationMode_ToString, and EReferencePowerMode_ToString also returns "Average",
        ''' so the text alone does not show which enumeration it came from.
        ''' </summary>
        Function EAveragingMethod_ToString(ByVal value As EAveragingMethod) As String Implements IEnumServices.EAveragingMethod_ToString
            Select Case value
                Case EAveragingMethod.AVERAGE
                    Return String.Concat("Average")
                Case EAveragingMethod.MAXIMUM
                    Return String.Concat("Maximum")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Two entries, AVERAGE at 0 and MAXIMUM at 1, in the order EAveragingMethod_AllStrings
        ''' follows.
        ''' </summary>
        Function EAveragingMethod_AllValues() As EAveragingMethod() Implements IEnumServices.EAveragingMethod_AllValues
            Dim results(1) As EAveragingMethod
            results(0) = EAveragingMethod.AVERAGE
            results(1) = EAveragingMethod.MAXIMUM
            Return results
        End Function

        ''' <summary>
        ''' "Average" at 0 and "Maximum" at 1. Keep these literals identical to the ones in
        ''' EAveragingMethod_ToString so that both views of the same value give the same text.
        ''' </summary>
        Function EAveragingMethod_AllStrings() As String() Implements IEnumServices.EAveragingMethod_AllStrings
            Dim results(1) As String
            results(0) = "Average"
            results(1) = "Maximum"
            Return results
        End Function

        ''' <summary>
        ''' Maps nine burst types to a descriptive name followed by a short tag in parentheses. For
        ''' example, HIGHERSYMBOLRATE gives "Higher Symbol Rate (HB)" and ALLDATAHSR gives "All Data
        ''' HSR (HData)". Values not listed give String.Empty.
        ''' </summary>
        Function EBurstType_ToString(ByVal value As EBurstType) As String Implements IEnumServices.EBurstType_ToString
            Select Case value
                Case EBurstType.NORMAL
                    Return String.Concat("Normal (NB)")
                Case EBurstType.HIGHERSYMBOLRATE
                    Return String.Concat("Higher Symbol Rate (HB)")
                Case EBurstType.SYNCHRONIZATION
                    Return String.Concat("Synchronization (SB)")
                Case EBurstType.FREQUENCYCORRECTION
                    ' The label shortens "Frequency" to "Freq."; this abbreviated form is the text
                    ' callers receive and is repeated in EBurstType_AllStrings.
                    Return String.Concat("Freq. Correction (FC)")
                Case EBurstType.DUMMY
                    Return String.Concat("Dummy (DB)")
                Case EBurstType.ACCESS
                    Return String.Concat("Access (AB)")
                Case EBurstType.ALLDATANSR
                    Return String.Concat("All Data NSR (NData)")
                Case EBurstType.ALLDATAHSR
                    Return String.Concat("All Data HSR (HData)")
                ' The apostrophe in "Don't" is plain text inside the double-quoted literal. VB
                ' treats an apostrophe as the start of a comment only outside a string.
                Case EBurstType.DONTCARE
                    Return String.Concat("Don't Care (X)")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(8) gives nine slots, indexes 0 to 8, one for each member EBurstType_ToString
        ''' handles. If a member is added without raising the bound to 9, the new assignment throws
        ''' IndexOutOfRangeException.
        ''' </summary>
        Function EBurstType_AllValues() As EBurstType() Implements IEnumServices.EBurstType_AllValues
            Dim results(8) As EBurstType
            results(0) = EBurstType.NORMAL
            results(1) = EBurstType.HIGHERSYMBOLRATE
            results(2) = EBurstType.SYNCHRONIZATION
            results(3) = EBurstType.FREQUENCYCORRECTION
            results(4) = EBurstType.DUMMY
            results(5) = EBurstType.ACCESS
            results(6) = EBurstType.ALLDATANSR
            results(7) = EBurstType.ALLDATAHSR
            results(8) = EBurstType.DONTCARE
            Return results
        End Function

        ''' <summary>
        ''' Nine labels that match EBurstType_AllValues by index. For example, index 3 is
        ''' FREQUENCYCORRECTION and "Freq. Correction (FC)", and index 8 is DONTCARE and "Don't Care
        ''' (X)".
        ''' </summary>
        Function EBurstType_AllStrings() As String() Implements IEnumServices.EBurstType_AllStrings
            Dim results(8) As String
            results(0) = "Normal (NB)"
            results(1) = "Higher Symbol Rate (HB)"
            results(2) = "Synchronization (SB)"
            results(3) = "Freq. Correction (FC)"
            results(4) = "Dummy (DB)"
            results(5) = "Access (AB)"
            results(6) = "All Data NSR (NData)"
            results(7) = "All Data HSR (HData)"
            results(8) = "Don't Care (X)"
            Return results
        End Function

        ''' <summary>
        ''' Uses the member name itself as the display text, "FSV" or "FSP". Any other value gives
        ''' String.Empty.
        ''' </summary>
        Function ECompatibleMode_ToString(ByVal value As ECompatibleMode) As String Implements IEnumServices.ECompatibleMode_ToString
            Select Case value
                Case ECompatibleMode.FSV
                    Return String.Concat("FSV")
                Case ECompatibleMode.FSP
                    Return String.Concat("FSP")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' FSV at index 0 and FSP at index 1, giving a two-element array that lines up with
        ''' ECompatibleMode_AllStrings.
        ''' </summary>
        Function ECompatibleMode_AllValues() As ECompatibleMode() Implements IEnumServices.ECompatibleMode_AllValues
            Dim results(1) As ECompatibleMode
            results(0) = ECompatibleMode.FSV
            results(1) = ECompatibleMode.FSP
            Return results
        End Function

        ''' <summary>
        ''' "FSV" at 0 and "FSP" at 1. Because each label equals its member name, this array has the
        ''' same text as value.ToString() would give for each entry of ECompatibleMode_AllValues.
        ''' </summary>
        Function ECompatibleMode_AllStrings() As String() Implements IEnumServices.ECompatibleMode_AllStrings
            Dim results(1) As String
            results(0) = "FSV"
            results(1) = "FSP"
            Return results
        End Function

        ''' <summary>
        ''' NORMAL gives "Normal" and EXTREME gives "Extreme". Any other value falls through to
        ''' String.Empty.
        ''' </summary>
        Function EConditions_ToString(ByVal value As EConditions) As String Implements IEnumServices.EConditions_ToString
            Select Case value
                Case EConditions.NORMAL
                    Return String.Concat("Normal")
                Case EConditions.EXTREME
                    Return String.Concat("Extreme")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Two entries, NORMAL at 0 and EXTREME at 1. A new array is built each time.
        ''' </summary>
        Function EConditions_AllValues() As EConditions() Implements IEnumServices.EConditions_AllValues
            Dim results(1) As EConditions
            results(0) = EConditions.NORMAL
            results(1) = EConditions.EXTREME
            Return results
        End Function

        ''' <summary>
        ''' "Normal" at 0 and "Extreme" at 1, aligned with EConditions_AllValues so that index 1
        ''' names EXTREME.
        ''' </summary>
        Function EConditions_AllStrings() As String() Implements IEnumServices.EConditions_AllStrings
            Dim results(1) As String
            results(0) = "Normal"
            results(1) = "Extreme"
            Return results
        End Function

        ''' <summary>
        ''' Maps only one member, e0P4, to the text "0.4". The literal always uses a period,
        ''' whatever the current culture's decimal separator, and every other value gives
        ''' String.Empty.
        ''' </summary>
        Function ECutOffFreqOfInterpolationFilter_ToString(ByVal value As ECutOffFreqOfInterpolationFilter) As String Implements IEnumServices.ECutOffFreqOfInterpolationFilter_ToString
            Select Case value
                Case ECutOffFreqOfInterpolationFilter.e0P4
                    Return String.Concat("0.4")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(0) declares upper bound 0. In VB that gives a one-element array, not an
        ''' empty one, and its only entry is e0P4.
        ''' </summary>
        Function ECutOffFreqOfInterpolationFilter_AllValues() As ECutOffFreqOfInterpolationFilter() Implements IEnumServices.ECutOffFreqOfInterpolationFilter_AllValues
            Dim results(0) As ECutOffFreqOfInterpolationFilter
            results(0) = ECutOffFreqOfInterpolationFilter.e0P4
            Return results
        End Function

        ''' <summary>
        ''' One-element array holding "0.4", paired with ECutOffFreqOfInterpolationFilter_AllValues.
        ''' Turning it into a number under a culture that uses a comma separator would not read it
        ''' as four tenths.
        ''' </summary>
        Function ECutOffFreqOfInterpolationFilter_AllStrings() As String() Implements IEnumServices.ECutOffFreqOfInterpolationFilter_AllStrings
            Dim results(0) As String
            results(0) = "0.4"
            Return results
        End Function

        ''' <summary>
        ''' Maps five device types to labels that keep the BTS or MS prefix of the member name and
        ''' add a size word. For example, BTSMICRO gives "BTS Micro" and MSSMALL gives "MS Small".
        ''' </summary>
        Function EDeviceType_ToString(ByVal value As EDeviceType) As String Implements IEnumServices.EDeviceType_ToString
            Select Case value
                Case EDeviceType.BTSNORMAL
                    Return String.Concat("BTS Normal")
                Case EDeviceType.BTSMICRO
                    Return String.Concat("BTS Micro")
                Case EDeviceType.BTSPICO
                    Return String.Concat("BTS Pico")
                Case EDeviceType.MSNORMAL
                    Return String.Concat("MS Normal")
                Case EDeviceType.MSSMALL
                    Return String.Concat("MS Small")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(4) gives five entries. The three BTS members come first, at indexes 0 to 2,
        ''' and the two MS members follow at 3 and 4.
        ''' </summary>
        Function EDeviceType_AllValues() As EDeviceType() Implements IEnumServices.EDeviceType_AllValues
            Dim results(4) As EDeviceType
            results(0) = EDeviceType.BTSNORMAL
            results(1) = EDeviceType.BTSMICRO
            results(2) = EDeviceType.BTSPICO
            results(3) = EDeviceType.MSNORMAL
            results(4) = EDeviceType.MSSMALL
            Return results
        End Function

        ''' <summary>
        ''' Labels in the same order as EDeviceType_AllValues. Index 2 is BTSPICO and "BTS Pico",
        ''' and index 3 is MSNORMAL and "MS Normal".
        ''' </summary>
        Function EDeviceType_AllStrings() As String() Implements IEnumServices.EDeviceType_AllStrings
            Dim results(4) As String
            results(0) = "BTS Normal"
            results(1) = "BTS Micro"
            results(2) = "BTS Pico"
            results(3) = "MS Normal"
            results(4) = "MS Small"
            Return results
        End Function

        ''' <summary>
        ''' Maps four pulse-shape members to labels ending in "Pulse". LINGMSKPULSE is the only one
        ''' whose label spells out a shortened part of its name, as "Linearised GMSK Pulse".
        ''' </summary>
        Function EFilter_ToString(ByVal value As EFilter) As String Implements IEnumServices.EFilter_ToString
            Select Case value
                Case EFilter.GMSKPULSE
                    Return String.Concat("GMSK Pulse")
                Case EFilter.LINGMSKPULSE
                    Return String.Concat("Linearised GMSK Pulse")
                Case EFilter.NARROWPULSE
                    Return String.Concat("Narrow Pulse")
                Case EFilter.WIDEPULSE
                    Return String.Concat("Wide Pulse")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Four entries, indexes 0 to 3, in the order GMSKPULSE, LINGMSKPULSE, NARROWPULSE,
        ''' WIDEPULSE.
        ''' </summary>
        Function EFilter_AllValues() As EFilter() Implements IEnumServices.EFilter_AllValues
            Dim results(3) As EFilter
            results(0) = EFilter.GMSKPULSE
            results(1) = EFilter.LINGMSKPULSE
            results(2) = EFilter.NARROWPULSE
            results(3) = EFilter.WIDEPULSE
            Return results
        End Function

        ''' <summary>
        ''' Aligned with EFilter_AllValues. "Linearised" uses the -ise spelling, so an exact
        ''' comparison with "Linearized" does not match index 1.
        ''' </summary>
        Function EFilter_AllStrings() As String() Implements IEnumServices.EFilter_AllStrings
            Dim results(3) As String
            results(0) = "GMSK Pulse"
            results(1) = "Linearised GMSK Pulse"
            results(2) = "Narrow Pulse"
            results(3) = "Wide Pulse"
            Return results
        End Function

        ''' <summary>
        ''' FRAMED gives "Framed" and UNFRAMED gives "Unframed". Any other value gives String.Empty.
        ''' </summary>
        Function EFrameMode_ToString(ByVal value As EFrameMode) As String Implements IEnumServices.EFrameMode_ToString
            Select Case value
                Case EFrameMode.FRAMED
                    Return String.Concat("Framed")
                Case EFrameMode.UNFRAMED
                    Return String.Concat("Unframed")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' FRAMED at index 0 and UNFRAMED at index 1, returned as a new two-element array.
        ''' </summary>
        Function EFrameMode_AllValues() As EFrameMode() Implements IEnumServices.EFrameMode_AllValues
            Dim results(1) As EFrameMode
            results(0) = EFrameMode.FRAMED
            results(1) = EFrameMode.UNFRAMED
            Return results
        End Function

        ''' <summary>
        ''' "Framed" at 0 and "Unframed" at 1, so each index names the same mode as in
        ''' EFrameMode_AllValues.
        ''' </summary>
        Function EFrameMode_AllStrings() As String() Implements IEnumServices.EFrameMode_AllStrings
            Dim results(1) As String
            results(0) = "Framed"
            results(1) = "Unframed"
            Return results
        End Function

        ''' <summary>
        ''' Maps fourteen bands to a prefix and number, with the T-, P-, E- and R- prefixes written
        ''' with a hyphen. For example, TGSM380 gives "T-GSM 380" and EGSM900 gives "E-GSM 900".
        ''' Four members share the number 900, so the number alone does not identify a band.
        ''' </summary>
        Function EFrequencyBand_ToString(ByVal value As EFrequencyBand) As String Implements IEnumServices.EFrequencyBand_ToString
            Select Case value
                Case EFrequencyBand.TGSM380
                    Return String.Concat("T-GSM 380")
                Case EFrequencyBand.TGSM410
                    Return String.Concat("T-GSM 410")
                Case EFrequencyBand.GSM450
                    Return String.Concat("GSM 450")
                Case EFrequencyBand.GSM480
                    Return String.Concat("GSM 480")
                Case EFrequencyBand.GSM710
                    Return String.Concat("GSM 710")
                Case EFrequencyBand.GSM750
                    Return String.Concat("GSM 750")
                Case EFrequencyBand.TGSM810
                    Return String.Concat("T-GSM 810")
                Case EFrequencyBand.GSM850
                    Return String.Concat("GSM 850")
                Case EFrequencyBand.PGSM900
                    Return String.Concat("P-GSM 900")
                Case EFrequencyBand.EGSM900
                    Return String.Concat("E-GSM 900")
                Case EFrequencyBand.RGSM900
                    Return String.Concat("R-GSM 900")
                Case EFrequencyBand.TGSM900
                    Return String.Concat("T-GSM 900")
                Case EFrequencyBand.DCS1800
                    Return String.Concat("DCS 1800")
                Case EFrequencyBand.PCS1900
                    Return String.Concat("PCS 1900")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(13) gives fourteen entries, indexes 0 to 13, ordered by the number in the
        ''' member name from 380 up to 1900. The four 900 members sit at indexes 8 to 11 in the
        ''' order P, E, R, T.
        ''' </summary>
        Function EFrequencyBand_AllValues() As EFrequencyBand() Implements IEnumServices.EFrequencyBand_AllValues
            Dim results(13) As EFrequencyBand
            results(0) = EFrequencyBand.TGSM380
            results(1) = EFrequencyBand.TGSM410
            results(2) = EFrequencyBand.GSM450
            results(3) = EFrequencyBand.GSM480
            results(4) = EFrequencyBand.GSM710
            results(5) = EFrequencyBand.GSM750
            results(6) = EFrequencyBand.TGSM810
            results(7) = EFrequencyBand.GSM850
            results(8) = EFrequencyBand.PGSM900
            results(9) = EFrequencyBand.EGSM900
            results(10) = EFrequencyBand.RGSM900
            results(11) = EFrequencyBand.TGSM900
            results(12) = EFrequencyBand.DCS1800
            results(13) = EFrequencyBand.PCS1900
            Return results
        End Function

        ''' <summary>
        ''' Fourteen labels aligned with EFrequencyBand_AllValues. For example, index 12 is DCS1800
        ''' and "DCS 1800", and index 13 is PCS1900 and "PCS 1900".
        ''' </summary>
        Function EFrequencyBand_AllStrings() As String() Implements IEnumServices.EFrequencyBand_AllStrings
            Dim results(13) As String
            results(0) = "T-GSM 380"
            results(1) = "T-GSM 410"
            results(2) = "GSM 450"
            results(3) = "GSM 480"
            results(4) = "GSM 710"
            results(5) = "GSM 750"
            results(6) = "T-GSM 810"
            results(7) = "GSM 850"
            results(8) = "P-GSM 900"
            results(9) = "E-GSM 900"
            results(10) = "R-GSM 900"
            results(11) = "T-GSM 900"
            results(12) = "DCS 1800"
            results(13) = "PCS 1900"
            Return results
        End Function

        ''' <summary>
        ''' Maps four impedances to a number, an optional unit prefix and "Ohm". For example, e1KOHM
        ''' gives "1 kOhm" and e1MOHM gives "1 MOhm". The e prefix on the members is needed because
        ''' a VB identifier cannot begin with a digit.
        ''' </summary>
        Function EInputImpedance_ToString(ByVal value As EInputImpedance) As String Implements IEnumServices.EInputImpedance_ToString
            Select Case value
                Case EInputImpedance.e50OHM
                    Return String.Concat("50 Ohm")
                Case EInputImpedance.e75OHM
                    Return String.Concat("75 Ohm")
                Case EInputImpedance.e1KOHM
                    Return String.Concat("1 kOhm")
                Case EInputImpedance.e1MOHM
                    Return String.Concat("1 MOhm")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Four entries in rising impedance order: 50, 75, 1 k and 1 M, at indexes 0 to 3.
        ''' </summary>
        Function EInputImpedance_AllValues() As EInputImpedance() Implements IEnumServices.EInputImpedance_AllValues
            Dim results(3) As EInputImpedance
            results(0) = EInputImpedance.e50OHM
            results(1) = EInputImpedance.e75OHM
            results(2) = EInputImpedance.e1KOHM
            results(3) = EInputImpedance.e1MOHM
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EInputImpedance_AllValues. Index 2 is "1 kOhm" and index 3 is "1
        ''' MOhm"; these two differ in both the letter and the case of the prefix.
        ''' </summary>
        Function EInputImpedance_AllStrings() As String() Implements IEnumServices.EInputImpedance_AllStrings
            Dim results(3) As String
            results(0) = "50 Ohm"
            results(1) = "75 Ohm"
            results(2) = "1 kOhm"
            results(3) = "1 MOhm"
            Return results
        End Function

        ''' <summary>
        ''' IQ gives the formula text "I+j*Q". IONLY and QONLY give labels ending in the note "(low
        ''' IF)". Values not listed give String.Empty.
        ''' </summary>
        Function EIQPath_ToString(ByVal value As EIQPath) As String Implements IEnumServices.EIQPath_ToString
            Select Case value
                Case EIQPath.IQ
                    Return String.Concat("I+j*Q")
                Case EIQPath.IONLY
                    Return String.Concat("I only (low IF)")
                Case EIQPath.QONLY
                    Return String.Concat("Q only (low IF)")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(2) gives three entries: IQ at 0, IONLY at 1 and QONLY at 2.
        ''' </summary>
        Function EIQPath_AllValues() As EIQPath() Implements IEnumServices.EIQPath_AllValues
            Dim results(2) As EIQPath
            results(0) = EIQPath.IQ
            results(1) = EIQPath.IONLY
            results(2) = EIQPath.QONLY
            Return results
        End Function

        ''' <summary>
        ''' Labels in the same order as EIQPath_AllValues. Index 0 holds "I+j*Q", whose plus sign
        ''' and asterisk are literal characters, not operators.
        ''' </summary>
        Function EIQPath_AllStrings() As String() Implements IEnumServices.EIQPath_AllStrings
            Dim results(2) As String
            results(0) = "I+j*Q"
            results(1) = "I only (low IF)"
            results(2) = "Q only (low IF)"
            Return results
        End Function

        ''' <summary>
        ''' Maps sixty members, arranged as fifteen measured quantities times four statistics. Each
        ''' label is the quantity name followed by the statistic in parentheses with no space, for
        ''' example IQOFFSET_AVERAGE gives "IQ Offset(Average)". The member suffix CURRENT, AVERAGE,
        ''' MAXHOLD or STDDEV becomes Current, Average, MaxHold or StdDev.
        ''' </summary>
        Function ELimitCheckType_ToString(ByVal value As ELimitCheckType) As String Implements IEnumServices.ELimitCheckType_ToString
            Select Case value
                Case ELimitCheckType.EVMRMS_CURRENT
                    Return String.Concat("EVM RMS(Current)")
                Case ELimitCheckType.EVMRMS_AVERAGE
                    Return String.Concat("EVM RMS(Average)")
                Case ELimitCheckType.EVMRMS_MAXHOLD
                    Return String.Concat("EVM RMS(MaxHold)")
                Case ELimitCheckType.EVMRMS_STDDEV
                    Return String.Concat("EVM RMS(StdDev)")
                Case ELimitCheckType.EVMPEAK_CURRENT
                    Return String.Concat("EVM Peak(Current)")
                Case ELimitCheckType.EVMPEAK_AVERAGE
                    Return String.Concat("EVM Peak(Average)")
                Case ELimitCheckType.EVMPEAK_MAXHOLD
                    Return String.Concat("EVM Peak(MaxHold)")
                Case ELimitCheckType.EVMPEAK_STDDEV
                    Return String.Concat("EVM Peak(StdDev)")
                Case ELimitCheckType.EVM95_CURRENT
                    Return String.Concat("EVM 95(Current)")
                Case ELimitCheckType.EVM95_AVERAGE
                    Return String.Concat("EVM 95(Average)")
                Case ELimitCheckType.EVM95_MAXHOLD
                    Return String.Concat("EVM 95(MaxHold)")
                Case ELimitCheckType.EVM95_STDDEV
                    Return String.Concat("EVM 95(StdDev)")
                Case ELimitCheckType.PHASEERRORRMS_CURRENT
                    Return String.Concat("Phase Error RMS(Current)")
                Case ELimitCheckType.PHASEERRORRMS_AVERAGE
                    Return String.Concat("Phase Error RMS(Average)")
                Case ELimitCheckType.PHASEERRORRMS_MAXHOLD
                    Return String.Concat("Phase Error RMS(MaxHold)")
                Case ELimitCheckType.PHASEERRORRMS_STDDEV
                    Return String.Concat("Phase Error RMS(StdDev)")
                Case ELimitCheckType.PHASEERRORPEAK_CURRENT
                    Return String.Concat("Phase Error Peak(Current)")
                Case ELimitCheckType.PHASEERRORPEAK_AVERAGE
                    Return String.Concat("Phase Error Peak(Average)")
                Case ELimitCheckType.PHASEERRORPEAK_MAXHOLD
                    Return String.Concat("Phase Error Peak(MaxHold)")
                Case ELimitCheckType.PHASEERRORPEAK_STDDEV
                    Return String.Concat("Phase Error Peak(StdDev)")
                Case ELimitCheckType.PHASEERROR95_CURRENT
                    Return String.Concat("Phase Error 95(Current)")
                Case ELimitCheckType.PHASEERROR95_AVERAGE
                    Return String.Concat("Phase Error 95(Average)")
                Case ELimitCheckType.PHASEERROR95_MAXHOLD
                    Return String.Concat("Phase Error 95(MaxHold)")
                Case ELimitCheckType.PHASEERROR95_STDDEV
                    Return String.Concat("Phase Error 95(StdDev)")
                Case ELimitCheckType.MAGERRORRMS_CURRENT
                    Return String.Concat("Magnitude Error RMS(Current)")
                Case ELimitCheckType.MAGERRORRMS_AVERAGE
                    Return String.Concat("Magnitude Error RMS(Average)")
                Case ELimitCheckType.MAGERRORRMS_MAXHOLD
                    Return String.Concat("Magnitude Error RMS(MaxHold)")
                Case ELimitCheckType.MAGERRORRMS_STDDEV
                    Return String.Concat("Magnitude Error RMS(StdDev)")
                Case ELimitCheckType.MAGERRORPEAK_CURRENT
                    Return String.Concat("Magnitude Error Peak(Current)")
                Case ELimitCheckType.MAGERRORPEAK_AVERAGE
                    Return String.Concat("Magnitude Error Peak(Average)")
                Case ELimitCheckType.MAGERRORPEAK_MAXHOLD
                    Return String.Concat("Magnitude Error Peak(MaxHold)")
                Case ELimitCheckType.MAGERRORPEAK_STDDEV
                    Return String.Concat("Magnitude Error Peak(StdDev)")
                Case ELimitCheckType.MAGERROR95_CURRENT
                    Return String.Concat("Magnitude Error 95(Current)")
                Case ELimitCheckType.MAGERROR95_AVERAGE
                    Return String.Concat("Magnitude Error 95(Average)")
                Case ELimitCheckType.MAGERROR95_MAXHOLD
                    Return String.Concat("Magnitude Error 95(MaxHold)")
                Case ELimitCheckType.MAGERROR95_STDDEV
                    Return String.Concat("Magnitude Error 95(StdDev)")
                ' From origin offset suppression onward, each quantity is a single name without
                ' the RMS, Peak and 95 split used by the EVM, phase error and magnitude error
                ' groups above.
                Case ELimitCheckType.ORIGINOFFSETSUPPRESSION_CURRENT
                    Return String.Concat("Origin Offset Suppression(Current)")
                Case ELimitCheckType.ORIGINOFFSETSUPPRESSION_AVERAGE
                    Return String.Concat("Origin Offset Suppression(Average)")
                Case ELimitCheckType.ORIGINOFFSETSUPPRESSION_MAXHOLD
                    Return String.Concat("Origin Offset Suppression(MaxHold)")
                Case ELimitCheckType.ORIGINOFFSETSUPPRESSION_STDDEV
                    Return String.Concat("Origin Offset Suppression(StdDev)")
                Case ELimitCheckType.IQOFFSET_CURRENT
                    Return String.Concat("IQ Offset(Current)")
                Case ELimitCheckType.IQOFFSET_AVERAGE
                    Return String.Concat("IQ Offset(Average)")
                Case ELimitCheckType.IQOFFSET_MAXHOLD
                    Return String.Concat("IQ Offset(MaxHold)")
                Case ELimitCheckType.IQOFFSET_STDDEV
                    Return String.Concat("IQ Offset(StdDev)")
                Case ELimitCheckType.IQIMBALANCE_CURRENT
                    Return String.Concat("IQ Imbalance(Current)")
                Case ELimitCheckType.IQIMBALANCE_AVERAGE
                    Return String.Concat("IQ Imbalance(Average)")
                Case ELimitCheckType.IQIMBALANCE_MAXHOLD
                    Return String.Concat("IQ Imbalance(MaxHold)")
                Case ELimitCheckType.IQIMBALANCE_STDDEV
                    Return String.Concat("IQ Imbalance(StdDev)")
                Case ELimitCheckType.FREQUENCYERROR_CURRENT
                    Return String.Concat("Frequency Error(Current)")
                Case ELimitCheckType.FREQUENCYERROR_AVERAGE
                    Return String.Concat("Frequency Error(Average)")
                Case ELimitCheckType.FREQUENCYERROR_MAXHOLD
                    Return String.Concat("Frequency Error(MaxHold)")
                Case ELimitCheckType.FREQUENCYERROR_STDDEV
                    Return String.Concat("Frequency Error(StdDev)")
                Case ELimitCheckType.BURSTPOWER_CURRENT
                    Return String.Concat("Burst Power(Current)")
                Case ELimitCheckType.BURSTPOWER_AVERAGE
                    Return String.Concat("Burst Power(Average)")
                Case ELimitCheckType.BURSTPOWER_MAXHOLD
                    Return String.Concat("Burst Power(MaxHold)")
                Case ELimitCheckType.BURSTPOWER_STDDEV
                    Return String.Concat("Burst Power(StdDev)")
                Case ELimitCheckType.AMPLITUDEDROOP_CURRENT
                    Return String.Concat("Amplitude Droop(Current)")
                Case ELimitCheckType.AMPLITUDEDROOP_AVERAGE
                    Return String.Concat("Amplitude Droop(Average)")
                Case ELimitCheckType.AMPLITUDEDROOP_MAXHOLD
                    Return String.Concat("Amplitude Droop(MaxHold)")
                Case ELimitCheckType.AMPLITUDEDROOP_STDDEV
                    Return String.Concat("Amplitude Droop(StdDev)")
                ' Any value outside the sixty listed, including an undefined integer cast to
                ' ELimitCheckType, returns String.Empty.
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(59) gives sixty entries. Index = 4 × quantity position + statistic position.
        ''' The quantities run EVM RMS, EVM Peak, EVM 95, the three phase error, the three magnitude
        ''' error, origin offset suppression, IQ offset, IQ imbalance, frequency error, burst power
        ''' and amplitude droop; the statistics run Current, Average, MaxHold, StdDev. Example:
        ''' burst power is quantity 13 and MaxHold is statistic 2, so 4 × 13 + 2 = 54.
        ''' </summary>
        Function ELimitCheckType_AllValues() As ELimitCheckType() Implements IEnumServices.ELimitCheckType_AllValues
            Dim results(59) As ELimitCheckType
            results(0) = ELimitCheckType.EVMRMS_CURRENT
            results(1) = ELimitCheckType.EVMRMS_AVERAGE
            results(2) = ELimitCheckType.EVMRMS_MAXHOLD
            results(3) = ELimitCheckType.EVMRMS_STDDEV
            results(4) = ELimitCheckType.EVMPEAK_CURRENT
            results(5) = ELimitCheckType.EVMPEAK_AVERAGE
            results(6) = ELimitCheckType.EVMPEAK_MAXHOLD
            results(7) = ELimitCheckType.EVMPEAK_STDDEV
            results(8) = ELimitCheckType.EVM95_CURRENT
            results(9) = ELimitCheckType.EVM95_AVERAGE
            results(10) = ELimitCheckType.EVM95_MAXHOLD
            results(11) = ELimitCheckType.EVM95_STDDEV
            results(12) = ELimitCheckType.PHASEERRORRMS_CURRENT
            results(13) = ELimitCheckType.PHASEERRORRMS_AVERAGE
            results(14) = ELimitCheckType.PHASEERRORRMS_MAXHOLD
            results(15) = ELimitCheckType.PHASEERRORRMS_STDDEV
            results(16) = ELimitCheckType.PHASEERRORPEAK_CURRENT
            results(17) = ELimitCheckType.PHASEERRORPEAK_AVERAGE
            results(18) = ELimitCheckType.PHASEERRORPEAK_MAXHOLD
            results(19) = ELimitCheckType.PHASEERRORPEAK_STDDEV
            results(20) = ELimitCheckType.PHASEERROR95_CURRENT
            results(21) = ELimitCheckType.PHASEERROR95_AVERAGE
            results(22) = ELimitCheckType.PHASEERROR95_MAXHOLD
            results(23) = ELimitCheckType.PHASEERROR95_STDDEV
            results(24) = ELimitCheckType.MAGERRORRMS_CURRENT
            results(25) = ELimitCheckType.MAGERRORRMS_AVERAGE
            results(26) = ELimitCheckType.MAGERRORRMS_MAXHOLD
            results(27) = ELimitCheckType.MAGERRORRMS_STDDEV
            results(28) = ELimitCheckType.MAGERRORPEAK_CURRENT
            results(29) = ELimitCheckType.MAGERRORPEAK_AVERAGE
            results(30) = ELimitCheckType.MAGERRORPEAK_MAXHOLD
            results(31) = ELimitCheckType.MAGERRORPEAK_STDDEV
            results(32) = ELimitCheckType.MAGERROR95_CURRENT
            results(33) = ELimitCheckType.MAGERROR95_AVERAGE
            results(34) = ELimitCheckType.MAGERROR95_MAXHOLD
            results(35) = ELimitCheckType.MAGERROR95_STDDEV
            ' Indexes 36 to 39 hold the first single-name quantity. Each quantity after it takes
            ' the next block of four, ending with amplitude droop at 56 to 59.
            results(36) = ELimitCheckType.ORIGINOFFSETSUPPRESSION_CURRENT
            results(37) = ELimitCheckType.ORIGINOFFSETSUPPRESSION_AVERAGE
            results(38) = ELimitCheckType.ORIGINOFFSETSUPPRESSION_MAXHOLD
            results(39) = ELimitCheckType.ORIGINOFFSETSUPPRESSION_STDDEV
            results(40) = ELimitCheckType.IQOFFSET_CURRENT
            results(41) = ELimitCheckType.IQOFFSET_AVERAGE
            results(42) = ELimitCheckType.IQOFFSET_MAXHOLD
            results(43) = ELimitCheckType.IQOFFSET_STDDEV
            results(44) = ELimitCheckType.IQIMBALANCE_CURRENT
            results(45) = ELimitCheckType.IQIMBALANCE_AVERAGE
            results(46) = ELimitCheckType.IQIMBALANCE_MAXHOLD
            results(47) = ELimitCheckType.IQIMBALANCE_STDDEV
            results(48) = ELimitCheckType.FREQUENCYERROR_CURRENT
            results(49) = ELimitCheckType.FREQUENCYERROR_AVERAGE
            results(50) = ELimitCheckType.FREQUENCYERROR_MAXHOLD
            results(51) = ELimitCheckType.FREQUENCYERROR_STDDEV
            results(52) = ELimitCheckType.BURSTPOWER_CURRENT
            results(53) = ELimitCheckType.BURSTPOWER_AVERAGE
            results(54) = ELimitCheckType.BURSTPOWER_MAXHOLD
            results(55) = ELimitCheckType.BURSTPOWER_STDDEV
            results(56) = ELimitCheckType.AMPLITUDEDROOP_CURRENT
            results(57) = ELimitCheckType.AMPLITUDEDROOP_AVERAGE
            results(58) = ELimitCheckType.AMPLITUDEDROOP_MAXHOLD
            results(59) = ELimitCheckType.AMPLITUDEDROOP_STDDEV
            Return results
        End Function

        ''' <summary>
        ''' Sixty labels in the same 4 × quantity + statistic layout as ELimitCheckType_AllValues,
        ''' so index 54 is "Burst Power(MaxHold)" and index 0 is "EVM RMS(Current)". An edit to one
        ''' block of four must be repeated in ELimitCheckType_AllValues and in the Select Case, or
        ''' the three drift apart.
        ''' </summary>
        Function ELimitCheckType_AllStrings() As String() Implements IEnumServices.ELimitCheckType_AllStrings
            Dim results(59) As String
            results(0) = "EVM RMS(Current)"
            results(1) = "EVM RMS(Average)"
            results(2) = "EVM RMS(MaxHold)"
            results(3) = "EVM RMS(StdDev)"
            results(4) = "EVM Peak(Current)"
            results(5) = "EVM Peak(Average)"
            results(6) = "EVM Peak(MaxHold)"
            results(7) = "EVM Peak(StdDev)"
            results(8) = "EVM 95(Current)"
            results(9) = "EVM 95(Average)"
            results(10) = "EVM 95(MaxHold)"
            results(11) = "EVM 95(StdDev)"
            results(12) = "Phase Error RMS(Current)"
            results(13) = "Phase Error RMS(Average)"
            results(14) = "Phase Error RMS(MaxHold)"
            results(15) = "Phase Error RMS(StdDev)"
            results(16) = "Phase Error Peak(Current)"
            results(17) = "Phase Error Peak(Average)"
            results(18) = "Phase Error Peak(MaxHold)"
            results(19) = "Phase Error Peak(StdDev)"
            results(20) = "Phase Error 95(Current)"
            results(21) = "Phase Error 95(Average)"
            results(22) = "Phase Error 95(MaxHold)"
            results(23) = "Phase Error 95(StdDev)"
            results(24) = "Magnitude Error RMS(Current)"
            results(25) = "Magnitude Error RMS(Average)"
            results(26) = "Magnitude Error RMS(MaxHold)"
            results(27) = "Magnitude Error RMS(StdDev)"
            results(28) = "Magnitude Error Peak(Current)"
            results(29) = "Magnitude Error Peak(Average)"
            results(30) = "Magnitude Error Peak(MaxHold)"
            results(31) = "Magnitude Error Peak(StdDev)"
            results(32) = "Magnitude Error 95(Current)"
            results(33) = "Magnitude Error 95(Average)"
            results(34) = "Magnitude Error 95(MaxHold)"
            results(35) = "Magnitude Error 95(StdDev)"
            ' Start of the single-name quantities, matching the block at indexes 36 to 39 in
            ' ELimitCheckType_AllValues.
            results(36) = "Origin Offset Suppression(Current)"
            results(37) = "Origin Offset Suppression(Average)"
            results(38) = "Origin Offset Suppression(MaxHold)"
            results(39) = "Origin Offset Suppression(StdDev)"
            results(40) = "IQ Offset(Current)"
            results(41) = "IQ Offset(Average)"
            results(42) = "IQ Offset(MaxHold)"
            results(43) = "IQ Offset(StdDev)"
            results(44) = "IQ Imbalance(Current)"
            results(45) = "IQ Imbalance(Average)"
            results(46) = "IQ Imbalance(MaxHold)"
            results(47) = "IQ Imbalance(StdDev)"
            results(48) = "Frequency Error(Current)"
            results(49) = "Frequency Error(Average)"
            results(50) = "Frequency Error(MaxHold)"
            results(51) = "Frequency Error(StdDev)"
            results(52) = "Burst Power(Current)"
            results(53) = "Burst Power(Average)"
            results(54) = "Burst Power(MaxHold)"
            results(55) = "Burst Power(StdDev)"
            results(56) = "Amplitude Droop(Current)"
            results(57) = "Amplitude Droop(Average)"
            results(58) = "Amplitude Droop(MaxHold)"
            results(59) = "Amplitude Droop(StdDev)"
            Return results
        End Function

        ''' <summary>
        ''' UPPER gives "Upper" and LOWER gives "Lower". Any other value gives String.Empty.
        ''' </summary>
        Function ELimitLineType_ToString(ByVal value As ELimitLineType) As String Implements IEnumServices.ELimitLineType_ToString
            Select Case value
                Case ELimitLineType.UPPER
                    Return String.Concat("Upper")
                Case ELimitLineType.LOWER
                    Return String.Concat("Lower")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' UPPER at index 0 and LOWER at index 1, in a new two-element array.
        ''' </summary>
        Function ELimitLineType_AllValues() As ELimitLineType() Implements IEnumServices.ELimitLineType_AllValues
            Dim results(1) As ELimitLineType
            results(0) = ELimitLineType.UPPER
            results(1) = ELimitLineType.LOWER
            Return results
        End Function

        ''' <summary>
        ''' "Upper" at 0 and "Lower" at 1, so the labels line up with ELimitLineType_AllValues.
        ''' </summary>
        Function ELimitLineType_AllStrings() As String() Implements IEnumServices.ELimitLineType_AllStrings
            Dim results(1) As String
            results(0) = "Upper"
            results(1) = "Lower"
            Return results
        End Function

        ''' <summary>
        ''' DOWNLINK gives "Downlink" and UPLINK gives "Uplink". Unlisted values give String.Empty.
        ''' </summary>
        Function ELinkDirection_ToString(ByVal value As ELinkDirection) As String Implements IEnumServices.ELinkDirection_ToString
            Select Case value
                Case ELinkDirection.DOWNLINK
                    Return String.Concat("Downlink")
                Case ELinkDirection.UPLINK
                    Return String.Concat("Uplink")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' DOWNLINK comes first, at index 0, and UPLINK at index 1. The order is set by these
        ''' assignments, not by the enum's underlying numbers.
        ''' </summary>
        Function ELinkDirection_AllValues() As ELinkDirection() Implements IEnumServices.ELinkDirection_AllValues
            Dim results(1) As ELinkDirection
            results(0) = ELinkDirection.DOWNLINK
            results(1) = ELinkDirection.UPLINK
            Return results
        End Function

        ''' <summary>
        ''' "Downlink" at 0 and "Uplink" at 1, matching ELinkDirection_AllValues.
        ''' </summary>
        Function ELinkDirection_AllStrings() As String() Implements IEnumServices.ELinkDirection_AllStrings
            Dim results(1) As String
            results(0) = "Downlink"
            results(1) = "Uplink"
            Return results
        End Function

        ''' <summary>
        ''' Maps eight members to title-case labels, with NOERROR split into two words, "No Error".
        ''' NONE gives the real label "None", which is different from the String.Empty returned for
        ''' unlisted values.
        ''' </summary>
        Function EMessageType_ToString(ByVal value As EMessageType) As String Implements IEnumServices.EMessageType_ToString
            Select Case value
                Case EMessageType.NONE
                    Return String.Concat("None")
                Case EMessageType.NOERROR
                    Return String.Concat("No Error")
                Case EMessageType.DEBUG
                    Return String.Concat("Debug")
                Case EMessageType.MESSAGE
                    Return String.Concat("Message")
                Case EMessageType.INFORMATION
                    Return String.Concat("Information")
                Case EMessageType.WARNING
                    Return String.Concat("Warning")
                Case EMessageType.ERROR
                    Return String.Concat("Error")
                Case EMessageType.FATAL
                    Return String.Concat("Fatal")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(7) gives eight entries, NONE at 0 through FATAL at 7, in the same order as
        ''' the Select Case in EMessageType_ToString.
        ''' </summary>
        Function EMessageType_AllValues() As EMessageType() Implements IEnumServices.EMessageType_AllValues
            Dim results(7) As EMessageType
            results(0) = EMessageType.NONE
            results(1) = EMessageType.NOERROR
            results(2) = EMessageType.DEBUG
            results(3) = EMessageType.MESSAGE
            results(4) = EMessageType.INFORMATION
            results(5) = EMessageType.WARNING
            results(6) = EMessageType.ERROR
            results(7) = EMessageType.FATAL
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EMessageType_AllValues. Index 7 is "Fatal", the same text
        ''' EAnswer_ToString gives for EAnswer.Fatal.
        ''' </summary>
        Function EMessageType_AllStrings() As String() Implements IEnumServices.EMessageType_AllStrings
            Dim results(7) As String
            results(0) = "None"
            results(1) = "No Error"
            results(2) = "Debug"
            results(3) = "Message"
            results(4) = "Information"
            results(5) = "Warning"
            results(6) = "Error"
            results(7) = "Fatal"
            Return results
        End Function

        ''' <summary>
        ''' AUTO gives "Auto" and MANUAL gives "Manual". Any other value gives String.Empty.
        ''' </summary>
        Function EMode_ToString(ByVal value As EMode) As String Implements IEnumServices.EMode_ToString
            Select Case value
                Case EMode.AUTO
                    Return String.Concat("Auto")
                Case EMode.MANUAL
                    Return String.Concat("Manual")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' AUTO at index 0 and MANUAL at index 1, in a new two-element array.
        ''' </summary>
        Function EMode_AllValues() As EMode() Implements IEnumServices.EMode_AllValues
            Dim results(1) As EMode
            results(0) = EMode.AUTO
            results(1) = EMode.MANUAL
            Return results
        End Function

        ''' <summary>
        ''' "Auto" at 0 and "Manual" at 1, matching EMode_AllValues.
        ''' </summary>
        Function EMode_AllStrings() As String() Implements IEnumServices.EMode_AllStrings
            Dim results(1) As String
            results(0) = "Auto"
            results(1) = "Manual"
            Return results
        End Function

        ''' <summary>
        ''' Uses the member name as the label: "GMSK", "PSK" or "QAM". Any other value gives
        ''' String.Empty.
        ''' </summary>
        Function EModPath_ToString(ByVal value As EModPath) As String Implements IEnumServices.EModPath_ToString
            Select Case value
                Case EModPath.GMSK
                    Return String.Concat("GMSK")
                Case EModPath.PSK
                    Return String.Concat("PSK")
                Case EModPath.QAM
                    Return String.Concat("QAM")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(2) gives three entries: GMSK at 0, PSK at 1 and QAM at 2.
        ''' </summary>
        Function EModPath_AllValues() As EModPath() Implements IEnumServices.EModPath_AllValues
            Dim results(2) As EModPath
            results(0) = EModPath.GMSK
            results(1) = EModPath.PSK
            results(2) = EModPath.QAM
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EModPath_AllValues. "GMSK" at index 0 is also the text
        ''' EModulation_ToString gives for EModulation.GMSK.
        ''' </summary>
        Function EModPath_AllStrings() As String() Implements IEnumServices.EModPath_AllStrings
            Dim results(2) As String
            results(0) = "GMSK"
            results(1) = "PSK"
            results(2) = "QAM"
            Return results
        End Function

        ''' <summary>
        ''' Maps five schemes. The members that begin with a digit carry an e prefix (e8PSK, e16QAM,
        ''' e32QAM) because a VB identifier cannot start with a digit, and their labels drop that
        ''' prefix: "8PSK", "16QAM" and "32QAM".
        ''' </summary>
        Function EModulation_ToString(ByVal value As EModulation) As String Implements IEnumServices.EModulation_ToString
            Select Case value
                Case EModulation.GMSK
                    Return String.Concat("GMSK")
                Case EModulation.QPSK
                    Return String.Concat("QPSK")
                Case EModulation.e8PSK
                    Return String.Concat("8PSK")
                Case EModulation.e16QAM
                    Return String.Concat("16QAM")
                Case EModulation.e32QAM
                    Return String.Concat("32QAM")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Five entries in the order GMSK, QPSK, 8PSK, 16QAM, 32QAM, at indexes 0 to 4.
        ''' </summary>
        Function EModulation_AllValues() As EModulation() Implements IEnumServices.EModulation_AllValues
            Dim results(4) As EModulation
            results(0) = EModulation.GMSK
            results(1) = EModulation.QPSK
            results(2) = EModulation.e8PSK
            results(3) = EModulation.e16QAM
            results(4) = EModulation.e32QAM
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EModulation_AllValues. For example, index 3 is e16QAM and "16QAM".
        ''' </summary>
        Function EModulation_AllStrings() As String() Implements IEnumServices.EModulation_AllStrings
            Dim results(4) As String
            results(0) = "GMSK"
            results(1) = "QPSK"
            results(2) = "8PSK"
            results(3) = "16QAM"
            results(4) = "32QAM"
            Return results
        End Function

        ''' <summary>
        ''' ON gives "On" and OFF gives "Off". Any other value gives String.Empty.
        ''' </summary>
        Function EOnOff_ToString(ByVal value As EOnOff) As String Implements IEnumServices.EOnOff_ToString
            Select Case value
                Case EOnOff.ON
                    Return String.Concat("On")
                Case EOnOff.OFF
                    Return String.Concat("Off")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' ON is at index 0 and OFF at index 1. This index order is separate from the enum's
        ''' underlying numbers.
        ''' </summary>
        Function EOnOff_AllValues() As EOnOff() Implements IEnumServices.EOnOff_AllValues
            Dim results(1) As EOnOff
            results(0) = EOnOff.ON
            results(1) = EOnOff.OFF
            Return results
        End Function

        ''' <summary>
        ''' "On" at 0 and "Off" at 1, matching EOnOff_AllValues.
        ''' </summary>
        Function EOnOff_AllStrings() As String() Implements IEnumServices.EOnOff_AllStrings
            Dim results(1) As String
            results(0) = "On"
            results(1) = "Off"
            Return results
        End Function

        ''' <summary>
        ''' Maps twenty members to short class codes. BS1 to BS8 give "1" to "8", BSM1 to BSM3 give
        ''' "M1" to "M3", BSP1 gives "P1", MS1 to MS5 give "1" to "5" and MSE1 to MSE3 give "E1" to
        ''' "E3". So "1" to "5" each come from both a BS and an MS member, and the label alone does
        ''' not say which.
        ''' </summary>
        Function EPowerClass_ToString(ByVal value As EPowerClass) As String Implements IEnumServices.EPowerClass_ToString
            Select Case value
                Case EPowerClass.BS1
                    Return String.Concat("1")
                Case EPowerClass.BS2
                    Return String.Concat("2")
                Case EPowerClass.BS3
                    Return String.Concat("3")
                Case EPowerClass.BS4
                    Return String.Concat("4")
                Case EPowerClass.BS5
                    Return String.Concat("5")
                Case EPowerClass.BS6
                    Return String.Concat("6")
                Case EPowerClass.BS7
                    Return String.Concat("7")
                Case EPowerClass.BS8
                    Return String.Concat("8")
                Case EPowerClass.BSM1
                    Return String.Concat("M1")
                Case EPowerClass.BSM2
                    Return String.Concat("M2")
                Case EPowerClass.BSM3
                    Return String.Concat("M3")
                Case EPowerClass.BSP1
                    Return String.Concat("P1")
                ' From here the MS members begin reusing the digit labels already returned for BS1
                ' to BS5.
                Case EPowerClass.MS1
                    Return String.Concat("1")
                Case EPowerClass.MS2
                    Return String.Concat("2")
                Case EPowerClass.MS3
                    Return String.Concat("3")
                Case EPowerClass.MS4
                    Return String.Concat("4")
                Case EPowerClass.MS5
                    Return String.Concat("5")
                Case EPowerClass.MSE1
                    Return String.Concat("E1")
                Case EPowerClass.MSE2
                    Return String.Concat("E2")
                Case EPowerClass.MSE3
                    Return String.Concat("E3")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(19) gives twenty entries. The twelve BS-prefixed members fill indexes 0 to
        ''' 11, and the eight MS-prefixed members follow at 12 to 19.
        ''' </summary>
        Function EPowerClass_AllValues() As EPowerClass() Implements IEnumServices.EPowerClass_AllValues
            Dim results(19) As EPowerClass
            results(0) = EPowerClass.BS1
            results(1) = EPowerClass.BS2
            results(2) = EPowerClass.BS3
            results(3) = EPowerClass.BS4
            results(4) = EPowerClass.BS5
            results(5) = EPowerClass.BS6
            results(6) = EPowerClass.BS7
            results(7) = EPowerClass.BS8
            results(8) = EPowerClass.BSM1
            results(9) = EPowerClass.BSM2
            results(10) = EPowerClass.BSM3
            results(11) = EPowerClass.BSP1
            results(12) = EPowerClass.MS1
            results(13) = EPowerClass.MS2
            results(14) = EPowerClass.MS3
            results(15) = EPowerClass.MS4
            results(16) = EPowerClass.MS5
            results(17) = EPowerClass.MSE1
            results(18) = EPowerClass.MSE2
            results(19) = EPowerClass.MSE3
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EPowerClass_AllValues. Because "1" to "5" appear at indexes 0 to 4
        ''' and again at 12 to 16, Array.IndexOf on this array for "3" returns 2 (BS3), never 14
        ''' (MS3). Only by index, not by text, can an MS entry be reached.
        ''' </summary>
        Function EPowerClass_AllStrings() As String() Implements IEnumServices.EPowerClass_AllStrings
            Dim results(19) As String
            results(0) = "1"
            results(1) = "2"
            results(2) = "3"
            results(3) = "4"
            results(4) = "5"
            results(5) = "6"
            results(6) = "7"
            results(7) = "8"
            results(8) = "M1"
            results(9) = "M2"
            results(10) = "M3"
            results(11) = "P1"
            ' Start of the MS labels, which repeat "1" to "5" from indexes 0 to 4.
            results(12) = "1"
            results(13) = "2"
            results(14) = "3"
            results(15) = "4"
            results(16) = "5"
            results(17) = "E1"
            results(18) = "E2"
            results(19) = "E3"
            Return results
        End Function

        ''' <summary>
        ''' Maps five view modes. RISEANDFALL gives "Rise &amp; Fall", where the ampersand is plain
        ''' text inside the literal. Unlisted values give String.Empty.
        ''' </summary>
        Function EPowerVsTimeBurstViewMode_ToString(ByVal value As EPowerVsTimeBurstViewMode) As String Implements IEnumServices.EPowerVsTimeBurstViewMode_ToString
            Select Case value
                Case EPowerVsTimeBurstViewMode.FULL
                    Return String.Concat("Full")
                Case EPowerVsTimeBurstViewMode.RISEANDFALL
                    Return String.Concat("Rise & Fall")
                Case EPowerVsTimeBurstViewMode.TOP
                    Return String.Concat("Top")
                Case EPowerVsTimeBurstViewMode.RISE
                    Return String.Concat("Rise")
                Case EPowerVsTimeBurstViewMode.FALL
                    Return String.Concat("Fall")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(4) gives five entries: FULL, RISEANDFALL, TOP, RISE, FALL at indexes 0 to 4.
        ''' </summary>
        Function EPowerVsTimeBurstViewMode_AllValues() As EPowerVsTimeBurstViewMode() Implements IEnumServices.EPowerVsTimeBurstViewMode_AllValues
            Dim results(4) As EPowerVsTimeBurstViewMode
            results(0) = EPowerVsTimeBurstViewMode.FULL
            results(1) = EPowerVsTimeBurstViewMode.RISEANDFALL
            results(2) = EPowerVsTimeBurstViewMode.TOP
            results(3) = EPowerVsTimeBurstViewMode.RISE
            results(4) = EPowerVsTimeBurstViewMode.FALL
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EPowerVsTimeBurstViewMode_AllValues. For example, index 1 is "Rise
        ''' &amp; Fall" and index 4 is "Fall".
        ''' </summary>
        Function EPowerVsTimeBurstViewMode_AllStrings() As String() Implements IEnumServices.EPowerVsTimeBurstViewMode_AllStrings
            Dim results(4) As String
            results(0) = "Full"
            results(1) = "Rise & Fall"
            results(2) = "Top"
            results(3) = "Rise"
            results(4) = "Fall"
            Return results
        End Function

        ''' <summary>
        ''' Both members start with a digit, so they carry the e prefix. Their labels restore the
        ''' spaced form with unit case, "500 kHz Gauss" and "1 MHz Gauss".
        ''' </summary>
        Function EPowerVsTimeFilter_ToString(ByVal value As EPowerVsTimeFilter) As String Implements IEnumServices.EPowerVsTimeFilter_ToString
            Select Case value
                Case EPowerVsTimeFilter.e500KHZGAUSS
                    Return String.Concat("500 kHz Gauss")
                Case EPowerVsTimeFilter.e1MHZGAUSS
                    Return String.Concat("1 MHz Gauss")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' e500KHZGAUSS at index 0 and e1MHZGAUSS at index 1, the narrower bandwidth first.
        ''' </summary>
        Function EPowerVsTimeFilter_AllValues() As EPowerVsTimeFilter() Implements IEnumServices.EPowerVsTimeFilter_AllValues
            Dim results(1) As EPowerVsTimeFilter
            results(0) = EPowerVsTimeFilter.e500KHZGAUSS
            results(1) = EPowerVsTimeFilter.e1MHZGAUSS
            Return results
        End Function

        ''' <summary>
        ''' "500 kHz Gauss" at 0 and "1 MHz Gauss" at 1, matching EPowerVsTimeFilter_AllValues.
        ''' </summary>
        Function EPowerVsTimeFilter_AllStrings() As String() Implements IEnumServices.EPowerVsTimeFilter_AllStrings
            Dim results(1) As String
            results(0) = "500 kHz Gauss"
            results(1) = "1 MHz Gauss"
            Return results
        End Function

        ''' <summary>
        ''' Maps seventeen segment members to spaced labels. The ATT members expand into ordinal
        ''' text, for example ATT2NDRIGHT gives "2nd Attenuated Right". Unlisted values give
        ''' String.Empty.
        ''' </summary>
        Function EPowerVsTimeLimitSegment_ToString(ByVal value As EPowerVsTimeLimitSegment) As String Implements IEnumServices.EPowerVsTimeLimitSegment_ToString
            Select Case value
                Case EPowerVsTimeLimitSegment.MAIN
                    Return String.Concat("Main")
                Case EPowerVsTimeLimitSegment.NOTCHLEFT
                    Return String.Concat("Notch Left")
                Case EPowerVsTimeLimitSegment.NOTCHRIGHT
                    Return String.Concat("Notch Right")
                Case EPowerVsTimeLimitSegment.OVERSHOOT
                    Return String.Concat("Overshoot")
                Case EPowerVsTimeLimitSegment.TAIL
                    Return String.Concat("Tail")
                Case EPowerVsTimeLimitSegment.GUARDLEFT
                    Return String.Concat("Guard Left")
                Case EPowerVsTimeLimitSegment.GUARDRIGHT
                    Return String.Concat("Guard Right")
                Case EPowerVsTimeLimitSegment.RAMPLEFT
                    Return String.Concat("Ramp Left")
                Case EPowerVsTimeLimitSegment.RAMPRIGHT
                    Return String.Concat("Ramp Right")
                Case EPowerVsTimeLimitSegment.HIGHLEFT
                    Return String.Concat("High Left")
                Case EPowerVsTimeLimitSegment.HIGHRIGHT
                    Return String.Concat("High Right")
                Case EPowerVsTimeLimitSegment.LOWLEFT
                    Return String.Concat("Low Left")
                Case EPowerVsTimeLimitSegment.LOWRIGHT
                    Return String.Concat("Low Right")
                Case EPowerVsTimeLimitSegment.ATT1STLEFT
                    Return String.Concat("1st Attenuated Left")
                Case EPowerVsTimeLimitSegment.ATT1STRIGHT
                    Return String.Concat("1st Attenuated Right")
                Case EPowerVsTimeLimitSegment.ATT2NDLEFT
                    Return String.Concat("2nd Attenuated Left")
                Case EPowerVsTimeLimitSegment.ATT2NDRIGHT
                    Return String.Concat("2nd Attenuated Right")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(16) gives seventeen entries: MAIN at 0, the notch pair at 1 and 2, OVERSHOOT
        ''' at 3 and TAIL at 4. Left/right pairs for guard, ramp, high, low, first and second
        ''' attenuated follow at 5 to 16, each with the left member first.
        ''' </summary>
        Function EPowerVsTimeLimitSegment_AllValues() As EPowerVsTimeLimitSegment() Implements IEnumServices.EPowerVsTimeLimitSegment_AllValues
            Dim results(16) As EPowerVsTimeLimitSegment
            results(0) = EPowerVsTimeLimitSegment.MAIN
            results(1) = EPowerVsTimeLimitSegment.NOTCHLEFT
            results(2) = EPowerVsTimeLimitSegment.NOTCHRIGHT
            results(3) = EPowerVsTimeLimitSegment.OVERSHOOT
            results(4) = EPowerVsTimeLimitSegment.TAIL
            results(5) = EPowerVsTimeLimitSegment.GUARDLEFT
            results(6) = EPowerVsTimeLimitSegment.GUARDRIGHT
            results(7) = EPowerVsTimeLimitSegment.RAMPLEFT
            results(8) = EPowerVsTimeLimitSegment.RAMPRIGHT
            results(9) = EPowerVsTimeLimitSegment.HIGHLEFT
            results(10) = EPowerVsTimeLimitSegment.HIGHRIGHT
            results(11) = EPowerVsTimeLimitSegment.LOWLEFT
            results(12) = EPowerVsTimeLimitSegment.LOWRIGHT
            results(13) = EPowerVsTimeLimitSegment.ATT1STLEFT
            results(14) = EPowerVsTimeLimitSegment.ATT1STRIGHT
            results(15) = EPowerVsTimeLimitSegment.ATT2NDLEFT
            results(16) = EPowerVsTimeLimitSegment.ATT2NDRIGHT
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EPowerVsTimeLimitSegment_AllValues. For example, index 13 is
        ''' ATT1STLEFT and "1st Attenuated Left", and index 8 is RAMPRIGHT and "Ramp Right".
        ''' </summary>
        Function EPowerVsTimeLimitSegment_AllStrings() As String() Implements IEnumServices.EPowerVsTimeLimitSegment_AllStrings
            Dim results(16) As String
            results(0) = "Main"
            results(1) = "Notch Left"
            results(2) = "Notch Right"
            results(3) = "Overshoot"
            results(4) = "Tail"
            results(5) = "Guard Left"
            results(6) = "Guard Right"
            results(7) = "Ramp Left"
            results(8) = "Ramp Right"
            results(9) = "High Left"
            results(10) = "High Right"
            results(11) = "Low Left"
            results(12) = "Low Right"
            results(13) = "1st Attenuated Left"
            results(14) = "1st Attenuated Right"
            results(15) = "2nd Attenuated Left"
            results(16) = "2nd Attenuated Right"
            Return results
        End Function

        ''' <summary>
        ''' Returns "Current", "Average" or "Data Compensated". The first two words are also what
        ''' ETraceOperationMode_ToString returns for its CURRENT and AVERAGE members.
        ''' </summary>
        Function EReferencePowerMode_ToString(ByVal value As EReferencePowerMode) As String Implements IEnumServices.EReferencePowerMode_ToString
            Select Case value
                Case EReferencePowerMode.CURRENT
                    Return String.Concat("Current")
                Case EReferencePowerMode.AVERAGE
                    Return String.Concat("Average")
                Case EReferencePowerMode.DATACOMPENSATED
                    Return String.Concat("Data Compensated")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(2) gives three entries: CURRENT at 0, AVERAGE at 1 and DATACOMPENSATED at 2.
        ''' </summary>
        Function EReferencePowerMode_AllValues() As EReferencePowerMode() Implements IEnumServices.EReferencePowerMode_AllValues
            Dim results(2) As EReferencePowerMode
            results(0) = EReferencePowerMode.CURRENT
            results(1) = EReferencePowerMode.AVERAGE
            results(2) = EReferencePowerMode.DATACOMPENSATED
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EReferencePowerMode_AllValues. Index 2 holds the only two-word
        ''' label, "Data Compensated".
        ''' </summary>
        Function EReferencePowerMode_AllStrings() As String() Implements IEnumServices.EReferencePowerMode_AllStrings
            Dim results(2) As String
            results(0) = "Current"
            results(1) = "Average"
            results(2) = "Data Compensated"
            Return results
        End Function

        ''' <summary>
        ''' Maps four signal sources. The two baseband labels use lower-case "analog" and "digital",
        ''' so an exact, case-sensitive comparison must use that case to match.
        ''' </summary>
        Function ESignalSource_ToString(ByVal value As ESignalSource) As String Implements IEnumServices.ESignalSource_ToString
            Select Case value
                Case ESignalSource.RFINPUT
                    Return String.Concat("RF Input")
                Case ESignalSource.BASEBANDANALOG
                    Return String.Concat("Baseband analog")
                Case ESignalSource.BASEBANDDIGITAL
                    Return String.Concat("Baseband digital")
                Case ESignalSource.IQDATAFILE
                    Return String.Concat("IQ Data File")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(3) gives four entries: RFINPUT, BASEBANDANALOG, BASEBANDDIGITAL and
        ''' IQDATAFILE at indexes 0 to 3.
        ''' </summary>
        Function ESignalSource_AllValues() As ESignalSource() Implements IEnumServices.ESignalSource_AllValues
            Dim results(3) As ESignalSource
            results(0) = ESignalSource.RFINPUT
            results(1) = ESignalSource.BASEBANDANALOG
            results(2) = ESignalSource.BASEBANDDIGITAL
            results(3) = ESignalSource.IQDATAFILE
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with ESignalSource_AllValues. For example, index 3 is IQDATAFILE and "IQ
        ''' Data File".
        ''' </summary>
        Function ESignalSource_AllStrings() As String() Implements IEnumServices.ESignalSource_AllStrings
            Dim results(3) As String
            results(0) = "RF Input"
            results(1) = "Baseband analog"
            results(2) = "Baseband digital"
            results(3) = "IQ Data File"
            Return results
        End Function

        ''' <summary>
        ''' MAGNITUDE gives "Magnitude" and POWER gives "Power". Any other value gives String.Empty.
        ''' </summary>
        Function ESpectrumDomain_ToString(ByVal value As ESpectrumDomain) As String Implements IEnumServices.ESpectrumDomain_ToString
            Select Case value
                Case ESpectrumDomain.MAGNITUDE
                    Return String.Concat("Magnitude")
                Case ESpectrumDomain.POWER
                    Return String.Concat("Power")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' MAGNITUDE at index 0 and POWER at index 1, in a new two-element array.
        ''' </summary>
        Function ESpectrumDomain_AllValues() As ESpectrumDomain() Implements IEnumServices.ESpectrumDomain_AllValues
            Dim results(1) As ESpectrumDomain
            results(0) = ESpectrumDomain.MAGNITUDE
            results(1) = ESpectrumDomain.POWER
            Return results
        End Function

        ''' <summary>
        ''' "Magnitude" at 0 and "Power" at 1, matching ESpectrumDomain_AllValues.
        ''' </summary>
        Function ESpectrumDomain_AllStrings() As String() Implements IEnumServices.ESpectrumDomain_AllStrings
            Dim results(1) As String
            results(0) = "Magnitude"
            results(1) = "Power"
            Return results
        End Function

        ''' <summary>
        ''' NONE gives "None" and ONLIMITFAILURE gives "On Limit Failure". The "None" label is not
        ''' empty, so it can be told apart from the String.Empty returned for unlisted values.
        ''' </summary>
        Function EStopCondition_ToString(ByVal value As EStopCondition) As String Implements IEnumServices.EStopCondition_ToString
            Select Case value
                Case EStopCondition.NONE
                    Return String.Concat("None")
                Case EStopCondition.ONLIMITFAILURE
                    Return String.Concat("On Limit Failure")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' NONE at index 0 and ONLIMITFAILURE at index 1.
        ''' </summary>
        Function EStopCondition_AllValues() As EStopCondition() Implements IEnumServices.EStopCondition_AllValues
            Dim results(1) As EStopCondition
            results(0) = EStopCondition.NONE
            results(1) = EStopCondition.ONLIMITFAILURE
            Return results
        End Function

        ''' <summary>
        ''' "None" at 0 and "On Limit Failure" at 1, matching EStopCondition_AllValues.
        ''' </summary>
        Function EStopCondition_AllStrings() As String() Implements IEnumServices.EStopCondition_AllStrings
            Dim results(1) As String
            results(0) = "None"
            results(1) = "On Limit Failure"
            Return results
        End Function

        ''' <summary>
        ''' SINGLE gives "Single" and CONTINUOUS gives "Continuous". Any other value gives
        ''' String.Empty.
        ''' </summary>
        Function ESweepMode_ToString(ByVal value As ESweepMode) As String Implements IEnumServices.ESweepMode_ToString
            Select Case value
                Case ESweepMode.SINGLE
                    Return String.Concat("Single")
                Case ESweepMode.CONTINUOUS
                    Return String.Concat("Continuous")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' SINGLE at index 0 and CONTINUOUS at index 1, in a new two-element array.
        ''' </summary>
        Function ESweepMode_AllValues() As ESweepMode() Implements IEnumServices.ESweepMode_AllValues
            Dim results(1) As ESweepMode
            results(0) = ESweepMode.SINGLE
            results(1) = ESweepMode.CONTINUOUS
            Return results
        End Function

        ''' <summary>
        ''' "Single" at 0 and "Continuous" at 1, matching ESweepMode_AllValues.
        ''' </summary>
        Function ESweepMode_AllStrings() As String() Implements IEnumServices.ESweepMode_AllStrings
            Dim results(1) As String
            results(0) = "Single"
            results(1) = "Continuous"
            Return results
        End Function

        ''' <summary>
        ''' NSR gives "Normal 270.833 kHz" and HSR gives "Higher 325 kHz". The rates exist here only
        ''' as text, and nothing in this class returns them as numbers.
        ''' </summary>
        Function ESymbolRate_ToString(ByVal value As ESymbolRate) As String Implements IEnumServices.ESymbolRate_ToString
            Select Case value
                Case ESymbolRate.NSR
                    Return String.Concat("Normal 270.833 kHz")
                Case ESymbolRate.HSR
                    Return String.Concat("Higher 325 kHz")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' NSR at index 0 and HSR at index 1, the lower rate first.
        ''' </summary>
        Function ESymbolRate_AllValues() As ESymbolRate() Implements IEnumServices.ESymbolRate_AllValues
            Dim results(1) As ESymbolRate
            results(0) = ESymbolRate.NSR
            results(1) = ESymbolRate.HSR
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with ESymbolRate_AllValues. Index 0 keeps the period in "270.833"
        ''' whatever the current culture.
        ''' </summary>
        Function ESymbolRate_AllStrings() As String() Implements IEnumServices.ESymbolRate_AllStrings
            Dim results(1) As String
            results(0) = "Normal 270.833 kHz"
            results(1) = "Higher 325 kHz"
            Return results
        End Function

        ''' <summary>
        ''' BURST gives "Burst", TSC gives "TSC", and BURSTANDTSC gives "Burst + TSC", which joins
        ''' the other two labels.
        ''' </summary>
        Function ESynchronization_ToString(ByVal value As ESynchronization) As String Implements IEnumServices.ESynchronization_ToString
            Select Case value
                Case ESynchronization.BURST
                    Return String.Concat("Burst")
                Case ESynchronization.BURSTANDTSC
                    Return String.Concat("Burst + TSC")
                Case ESynchronization.TSC
                    Return String.Concat("TSC")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(2) gives three entries: BURST at 0, BURSTANDTSC at 1 and TSC at 2, so the
        ''' combined mode sits between its two parts.
        ''' </summary>
        Function ESynchronization_AllValues() As ESynchronization() Implements IEnumServices.ESynchronization_AllValues
            Dim results(2) As ESynchronization
            results(0) = ESynchronization.BURST
            results(1) = ESynchronization.BURSTANDTSC
            results(2) = ESynchronization.TSC
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with ESynchronization_AllValues. For example, index 1 is "Burst + TSC".
        ''' </summary>
        Function ESynchronization_AllStrings() As String() Implements IEnumServices.ESynchronization_AllStrings
            Dim results(2) As String
            results(0) = "Burst"
            results(1) = "Burst + TSC"
            results(2) = "TSC"
            Return results
        End Function

        ''' <summary>
        ''' EQUAL, LONG and SHORT give "Equal", "Long" and "Short". Qualifying with the enum name
        ''' lets members that share a name with the VB keywords Long and Short be written without
        ''' brackets.
        ''' </summary>
        Function ETimeslotLengths_ToString(ByVal value As ETimeslotLengths) As String Implements IEnumServices.ETimeslotLengths_ToString
            Select Case value
                Case ETimeslotLengths.EQUAL
                    Return String.Concat("Equal")
                Case ETimeslotLengths.LONG
                    Return String.Concat("Long")
                Case ETimeslotLengths.SHORT
                    Return String.Concat("Short")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(2) gives three entries: EQUAL at 0, LONG at 1 and SHORT at 2.
        ''' </summary>
        Function ETimeslotLengths_AllValues() As ETimeslotLengths() Implements IEnumServices.ETimeslotLengths_AllValues
            Dim results(2) As ETimeslotLengths
            results(0) = ETimeslotLengths.EQUAL
            results(1) = ETimeslotLengths.LONG
            results(2) = ETimeslotLengths.SHORT
            Return results
        End Function

        ''' <summary>
        ''' "Equal", "Long" and "Short" at indexes 0 to 2, matching ETimeslotLengths_AllValues.
        ''' </summary>
        Function ETimeslotLengths_AllStrings() As String() Implements IEnumServices.ETimeslotLengths_AllStrings
            Dim results(2) As String
            results(0) = "Equal"
            results(1) = "Long"
            results(2) = "Short"
            Return results
        End Function

        ''' <summary>
        ''' Maps six trace modes. The two SIGNEDABS members become "Signed Abs Maximum" and "Signed
        ''' Abs Minimum". Unlisted values give String.Empty.
        ''' </summary>
        Function ETraceOperationMode_ToString(ByVal value As ETraceOperationMode) As String Implements IEnumServices.ETraceOperationMode_ToString
            Select Case value
                Case ETraceOperationMode.CURRENT
                    Return String.Concat("Current")
                Case ETraceOperationMode.AVERAGE
                    Return String.Concat("Average")
                Case ETraceOperationMode.MAXIMUM
                    Return String.Concat("Maximum")
                Case ETraceOperationMode.MINIMUM
                    Return String.Concat("Minimum")
                Case ETraceOperationMode.SIGNEDABSMAXIMUM
                    Return String.Concat("Signed Abs Maximum")
                Case ETraceOperationMode.SIGNEDABSMINIMUM
                    Return String.Concat("Signed Abs Minimum")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(5) gives six entries: CURRENT, AVERAGE, MAXIMUM, MINIMUM, then the two
        ''' signed-absolute members at 4 and 5.
        ''' </summary>
        Function ETraceOperationMode_AllValues() As ETraceOperationMode() Implements IEnumServices.ETraceOperationMode_AllValues
            Dim results(5) As ETraceOperationMode
            results(0) = ETraceOperationMode.CURRENT
            results(1) = ETraceOperationMode.AVERAGE
            results(2) = ETraceOperationMode.MAXIMUM
            results(3) = ETraceOperationMode.MINIMUM
            results(4) = ETraceOperationMode.SIGNEDABSMAXIMUM
            results(5) = ETraceOperationMode.SIGNEDABSMINIMUM
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with ETraceOperationMode_AllValues. Index 4 is "Signed Abs Maximum" and
        ''' index 5 is "Signed Abs Minimum".
        ''' </summary>
        Function ETraceOperationMode_AllStrings() As String() Implements IEnumServices.ETraceOperationMode_AllStrings
            Dim results(5) As String
            results(0) = "Current"
            results(1) = "Average"
            results(2) = "Maximum"
            results(3) = "Minimum"
            results(4) = "Signed Abs Maximum"
            results(5) = "Signed Abs Minimum"
            Return results
        End Function

        ''' <summary>
        ''' FREERUN gives "Free Run", EXTERNAL gives "External" and POWER gives "Power". Any other
        ''' value gives String.Empty.
        ''' </summary>
        Function ETriggerMode_ToString(ByVal value As ETriggerMode) As String Implements IEnumServices.ETriggerMode_ToString
            Select Case value
                Case ETriggerMode.FREERUN
                    Return String.Concat("Free Run")
                Case ETriggerMode.EXTERNAL
                    Return String.Concat("External")
                Case ETriggerMode.POWER
                    Return String.Concat("Power")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(2) gives three entries: FREERUN at 0, EXTERNAL at 1 and POWER at 2.
        ''' </summary>
        Function ETriggerMode_AllValues() As ETriggerMode() Implements IEnumServices.ETriggerMode_AllValues
            Dim results(2) As ETriggerMode
            results(0) = ETriggerMode.FREERUN
            results(1) = ETriggerMode.EXTERNAL
            results(2) = ETriggerMode.POWER
            Return results
        End Function

        ''' <summary>
        ''' "Free Run", "External" and "Power" at indexes 0 to 2, matching ETriggerMode_AllValues.
        ''' </summary>
        Function ETriggerMode_AllStrings() As String() Implements IEnumServices.ETriggerMode_AllStrings
            Dim results(2) As String
            results(0) = "Free Run"
            results(1) = "External"
            results(2) = "Power"
            Return results
        End Function

        ''' <summary>
        ''' POSITIVE gives "Positive" and NEGATIVE gives "Negative". Any other value gives
        ''' String.Empty.
        ''' </summary>
        Function ETriggerPolarity_ToString(ByVal value As ETriggerPolarity) As String Implements IEnumServices.ETriggerPolarity_ToString
            Select Case value
                Case ETriggerPolarity.POSITIVE
                    Return String.Concat("Positive")
                Case ETriggerPolarity.NEGATIVE
                    Return String.Concat("Negative")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' POSITIVE at index 0 and NEGATIVE at index 1, in a new two-element array.
        ''' </summary>
        Function ETriggerPolarity_AllValues() As ETriggerPolarity() Implements IEnumServices.ETriggerPolarity_AllValues
            Dim results(1) As ETriggerPolarity
            results(0) = ETriggerPolarity.POSITIVE
            results(1) = ETriggerPolarity.NEGATIVE
            Return results
        End Function

        ''' <summary>
        ''' "Positive" at 0 and "Negative" at 1, matching ETriggerPolarity_AllValues.
        ''' </summary>
        Function ETriggerPolarity_AllStrings() As String() Implements IEnumServices.ETriggerPolarity_AllStrings
            Dim results(1) As String
            results(0) = "Positive"
            results(1) = "Negative"
            Return results
        End Function

        ''' <summary>
        ''' Maps fifteen members in three groups. TSC0 to TSC7 give "TSC 0" to "TSC 7", TS0 to TS2
        ''' give "TS 0" to "TS 2", and STANDARD, CTS, COMPACT and USER give word labels. A prefix
        ''' test for "TS" matches both numbered groups, because "TSC" also starts with "TS".
        ''' </summary>
        Function ETSC_ToString(ByVal value As ETSC) As String Implements IEnumServices.ETSC_ToString
            Select Case value
                Case ETSC.TSC0
                    Return String.Concat("TSC 0")
                Case ETSC.TSC1
                    Return String.Concat("TSC 1")
                Case ETSC.TSC2
                    Return String.Concat("TSC 2")
                Case ETSC.TSC3
                    Return String.Concat("TSC 3")
                Case ETSC.TSC4
                    Return String.Concat("TSC 4")
                Case ETSC.TSC5
                    Return String.Concat("TSC 5")
                Case ETSC.TSC6
                    Return String.Concat("TSC 6")
                Case ETSC.TSC7
                    Return String.Concat("TSC 7")
                ' The TS members begin here. Their labels differ from the TSC group only by the
                ' missing C, for example "TS 0" against "TSC 0".
                Case ETSC.TS0
                    Return String.Concat("TS 0")
                Case ETSC.TS1
                    Return String.Concat("TS 1")
                Case ETSC.TS2
                    Return String.Concat("TS 2")
                Case ETSC.STANDARD
                    Return String.Concat("Standard")
                Case ETSC.CTS
                    Return String.Concat("CTS")
                Case ETSC.COMPACT
                    Return String.Concat("Compact")
                Case ETSC.USER
                    Return String.Concat("User")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(14) gives fifteen entries. TSC0 to TSC7 sit at indexes 0 to 7, so the index
        ''' equals the digit (index 5 is TSC5). TS0 to TS2 sit at 8 to 10, so their digit is the
        ''' index minus 8. STANDARD, CTS, COMPACT and USER fill 11 to 14.
        ''' </summary>
        Function ETSC_AllValues() As ETSC() Implements IEnumServices.ETSC_AllValues
            Dim results(14) As ETSC
            results(0) = ETSC.TSC0
            results(1) = ETSC.TSC1
            results(2) = ETSC.TSC2
            results(3) = ETSC.TSC3
            results(4) = ETSC.TSC4
            results(5) = ETSC.TSC5
            results(6) = ETSC.TSC6
            results(7) = ETSC.TSC7
            results(8) = ETSC.TS0
            results(9) = ETSC.TS1
            results(10) = ETSC.TS2
            results(11) = ETSC.STANDARD
            results(12) = ETSC.CTS
            results(13) = ETSC.COMPACT
            results(14) = ETSC.USER
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with ETSC_AllValues. For example, index 9 is "TS 1" (9 − 8 = 1), and
        ''' index 12 is "CTS".
        ''' </summary>
        Function ETSC_AllStrings() As String() Implements IEnumServices.ETSC_AllStrings
            Dim results(14) As String
            results(0) = "TSC 0"
            results(1) = "TSC 1"
            results(2) = "TSC 2"
            results(3) = "TSC 3"
            results(4) = "TSC 4"
            results(5) = "TSC 5"
            results(6) = "TSC 6"
            results(7) = "TSC 7"
            results(8) = "TS 0"
            results(9) = "TS 1"
            results(10) = "TS 2"
            results(11) = "Standard"
            results(12) = "CTS"
            results(13) = "Compact"
            results(14) = "User"
            Return results
        End Function

        ''' <summary>
        ''' Both members start with a digit after the e prefix. Their labels spell the range with
        ''' percent signs and a spaced hyphen, for example "10% - 90%". The percent signs are
        ''' literal characters, since no formatting call is applied.
        ''' </summary>
        Function ETXGate_ToString(ByVal value As ETXGate) As String Implements IEnumServices.ETXGate_ToString
            Select Case value
                Case ETXGate.e10PERCENTTO90PERCENT
                    Return String.Concat("10% - 90%")
                Case ETXGate.e50PERCENTTO90PERCENT
                    Return String.Concat("50% - 90%")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' The 10 % lower bound is at index 0 and the 50 % lower bound at index 1.
        ''' </summary>
        Function ETXGate_AllValues() As ETXGate() Implements IEnumServices.ETXGate_AllValues
            Dim results(1) As ETXGate
            results(0) = ETXGate.e10PERCENTTO90PERCENT
            results(1) = ETXGate.e50PERCENTTO90PERCENT
            Return results
        End Function

        ''' <summary>
        ''' "10% - 90%" at 0 and "50% - 90%" at 1, matching ETXGate_AllValues.
        ''' </summary>
        Function ETXGate_AllStrings() As String() Implements IEnumServices.ETXGate_AllStrings
            Dim results(1) As String
            results(0) = "10% - 90%"
            results(1) = "50% - 90%"
            Return results
        End Function

        ''' <summary>
        ''' Maps seven window types. FLATTOP is split into "Flat Top" and BLACKMANHARRIS becomes the
        ''' hyphenated "Blackman-Harris". Unlisted values give String.Empty.
        ''' </summary>
        Function EWindowType_ToString(ByVal value As EWindowType) As String Implements IEnumServices.EWindowType_ToString
            Select Case value
                Case EWindowType.RECTANGULAR
                    Return String.Concat("Rectangular")
                Case EWindowType.GAUSS
                    Return String.Concat("Gauss")
                Case EWindowType.CHEBYSHEV
                    Return String.Concat("Chebyshev")
                Case EWindowType.FLATTOP
                    Return String.Concat("Flat Top")
                Case EWindowType.HAMMING
                    Return String.Concat("Hamming")
                Case EWindowType.HANNING
                    Return String.Concat("Hanning")
                Case EWindowType.BLACKMANHARRIS
                    Return String.Concat("Blackman-Harris")
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Dim results(6) gives seven entries, RECTANGULAR at 0 through BLACKMANHARRIS at 6, in the
        ''' same order as the Select Case above.
        ''' </summary>
        Function EWindowType_AllValues() As EWindowType() Implements IEnumServices.EWindowType_AllValues
            Dim results(6) As EWindowType
            results(0) = EWindowType.RECTANGULAR
            results(1) = EWindowType.GAUSS
            results(2) = EWindowType.CHEBYSHEV
            results(3) = EWindowType.FLATTOP
            results(4) = EWindowType.HAMMING
            results(5) = EWindowType.HANNING
            results(6) = EWindowType.BLACKMANHARRIS
            Return results
        End Function

        ''' <summary>
        ''' Labels aligned with EWindowType_AllValues. For example, index 3 is FLATTOP and "Flat
        ''' Top", and index 6 is BLACKMANHARRIS and "Blackman-Harris".
        ''' </summary>
        Function EWindowType_AllStrings() As String() Implements IEnumServices.EWindowType_AllStrings
            Dim results(6) As String
            results(0) = "Rectangular"
            results(1) = "Gauss"
            results(2) = "Chebyshev"
            results(3) = "Flat Top"
            results(4) = "Hamming"
            results(5) = "Hanning"
            results(6) = "Blackman-Harris"
            Return results
        End Function


#End Region

    End Class

#End Region

End Namespace
