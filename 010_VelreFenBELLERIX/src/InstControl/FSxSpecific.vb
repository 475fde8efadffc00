' Maps an eInstrument value to fixed per-model limits and derived figures: mixer level bounds,
' selectable RF attenuation steps, a bandwidth ceiling from SRate, the zero-span RBW maximum, a
' DANL estimate and the smallest suitable RBW for a signal bandwidth. Every member is Shared and
' keeps no state, so calls can come in any order. IdentifyInstrument is the only member that talks
' to an instrument link, and the eInstrument it returns is the key every other member switches on.
' Models without a case of their own get a fallback that differs per member: a generic value, NaN,
' 0 or the input passed back.
Imports System.Globalization.NumberStyles
Imports VelreFen.BELLERIX.InstCommand

Namespace InstControl
    Public Class FSxSpecific

        ''' <summary>
        ''' Selects which end of the range GetOptMixerLevel returns.
        ''' </summary>
        Enum MinMax
            Min
            Max
        End Enum

        ''' <summary>
        ''' Selects which RBW list MinRBW searches; each model case there keeps one list for Normal
        ''' and one for IQ.
        ''' </summary>
        Enum eFilterMode
            Normal
            IQ
        End Enum

        ''' <summary>
        ''' Returns a mixer level bound, chosen first by model and then by bound. Each branch
        ''' returns straight from inside the Select. FSG, FSQ, the FSP group and any unlisted model
        ''' share -13 for Min and -8 for Max, and FSL uses -18 and -14.
        ''' </summary>
        Shared ReadOnly Property GetOptMixerLevel(ByVal InstrumentType As eInstrument, ByVal bound As MinMax) As Integer
            Get
                Dim Answer As Integer

                Select Case InstrumentType
                    Case eInstrument.FSG
                        If bound = MinMax.Min Then Return -13 Else Return -8
                    Case eInstrument.FSL
                        If bound = MinMax.Min Then Return -18 Else Return -14
                    Case eInstrument.FSQ
                        If bound = MinMax.Min Then Return -13 Else Return -8
                    ' FSV and FSVR give -20 for both Min and Max, so a Min-to-Max range on these
                    ' models holds a single value.
                    Case eInstrument.FSV, eInstrument.FSVR
                        If bound = MinMax.Min Then Return -20 Else Return -20
                    Case eInstrument.FSP, eInstrument.FSU, eInstrument.FSUP, eInstrument.FSMR
                        If bound = MinMax.Min Then Return -13 Else Return -8
                    Case Else
                        If bound = MinMax.Min Then Return -13 Else Return -8
                End Select
                Return Answer
            End Get
        End Property

        ''' <summary>
        ''' Returns the RF attenuation values a caller may pick for a model. Most models get sixteen
        ''' values from 0 to 75 in steps of 5. FSV and FSVR get 75 values from 1 to 75 in steps of 1
        ''' unless ForceMultFiveRFAtt is True. Each call builds a new array, so a caller can change
        ''' the returned array without affecting later calls.
        ''' </summary>
        Shared ReadOnly Property GetRFAttenuationValueList(ByVal InstrumentType As eInstrument, Optional ByVal ForceMultFiveRFAtt As Boolean = False) As Integer()
            Get
                Dim RFAtt() As Integer
                Dim i As Integer

                Select Case InstrumentType
                    Case eInstrument.FSG
                        Return {0, 5, 10, 15, 20, 25, 30, 35, 40, 45, 50, 55, 60, 65, 70, 75}
                    Case eInstrument.FSL
                        Return {0, 5, 10, 15, 20, 25, 30, 35, 40, 45, 50, 55, 60, 65, 70, 75}
                    Case eInstrument.FSQ
                        Return {0, 5, 10, 15, 20, 25, 30, 35, 40, 45, 50, 55, 60, 65, 70, 75}
                    Case eInstrument.FSV, eInstrument.FSVR
                        ' ForceMultFiveRFAtt is read only for these two models; when it is set
                        ' they return the same 5-step list, starting at 0, that the other cases
                        ' return.
                        If ForceMultFiveRFAtt = True Then Return {0, 5, 10, 15, 20, 25, 30, 35, 40, 45, 50, 55, 60, 65, 70, 75}
                        ' ReDim with upper bound 74 gives 75 elements, indices 0 to 74.
                        ReDim RFAtt(74)
                        ' Each slot holds its index plus one, so the list runs 1, 2, ... 75 and,
                        ' unlike the 5-step lists, does not contain 0.
                        For i = 0 To 74
                            RFAtt(i) = i + 1
                        Next
                        Return RFAtt
                    ' Unlisted models, such as FSP, FSU, FSUP, FSMR or FSW, fall back to the
                    ' 5-step list.
                    Case Else
                        Return {0, 5, 10, 15, 20, 25, 30, 35, 40, 45, 50, 55, 60, 65, 70, 75}
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Returns a bandwidth ceiling for a given SRate, chosen by model. FSQ, FSG, FSV/FSVR and
        ''' FSL with UDC set use three bands: a fixed fraction of SRate at low rates, a smaller
        ''' fraction in a middle band, and a flat cap above that. FSL with UDC clear looks SRate up
        ''' in a stepped table instead. SRate below a model's lower limit, above the FSL table or
        ''' NaN ends in an Else and yields Double.NaN, and so does any other model. NaN matches no
        ''' band because every comparison with NaN is False. UDC is read only in the FSL case.
        ''' </summary>
        Shared Function GetMaxBW(ByVal SRate As Double, ByVal Instrument As eInstrument, ByVal UDC As Boolean) As Double
            Dim Answer As Double
            Select Case Instrument

                Case eInstrument.FSQ
                    ' Example: SRate 10e6 gives 8e6, which is 0.8 times SRate. SRate 20e6 falls in
                    ' the middle band and gives 15.8e6, which is 0.79 times SRate. Anything above
                    ' 32.92e6 is capped at 28e6, and a negative SRate reaches the Else and gives
                    ' NaN.
                    If SRate >= 0 And SRate <= 16.46e6 Then
                        Answer = SRate * 0.8
                    ElseIf SRate > 16.46e6 And SRate <= 32.92e6 Then
                        Answer = SRate * 0.79
                    ElseIf SRate > 32.92e6 Then
                        Answer = 28.0e6
                    Else
                        Answer = Double.NaN
                    End If

                Case eInstrument.FSL
                    ' UDC chooses between the proportional three-band rule and the stepped table
                    ' below.
                    If UDC = True Then

                        ' With UDC set the lower limit is 10000 rather than 0, so SRate below
                        ' 10000 returns NaN. Example: 30e6 lies in the middle band and gives 30e6
                        ' times 0.68, which is 20.4e6.
                        If SRate >= 10000 And SRate <= 20.4e6 Then
                            Answer = SRate * 0.8
                        ElseIf SRate > 20.4e6 And SRate <= 40.8e6 Then
                            Answer = SRate * 0.68
                        ElseIf SRate > 40.8e6 Then
                            Answer = 28.0e6
                        Else
                            Answer = Double.NaN
                        End If

                    Else

                        ' Below 10e3 the result is 0.8 times SRate, so 5e3 gives 4e3. From 10e3
                        ' upward each ElseIf covers a band whose lower limit is exclusive and
                        ' whose upper limit is inclusive. Each band returns its own fixed value
                        ' wherever SRate sits inside it. The bands are tested in ascending order
                        ' and each one starts where the previous one ends, so the first match is
                        ' the only match.
                        If SRate >= 0 And SRate < 10.0e3 Then
                            Answer = SRate * 0.8
                        ElseIf SRate >= 10.0e3 And SRate <= 10.572805e3 Then
                            Answer = 8.460509e3
                        ElseIf SRate > 10.572805e3 And SRate <= 11.741974e3 Then
                            Answer = 9.398049e3
                        ElseIf SRate > 11.741974e3 And SRate <= 13.044914e3 Then
                            Answer = 10.437310e3
                        ElseIf SRate > 13.044914e3 And SRate <= 14.493640e3 Then
                            Answer = 11.595479e3
                        ElseIf SRate > 14.493640e3 And SRate <= 16.100543e3 Then
                            Answer = 12.883235e3
                        ElseIf SRate > 16.100543e3 And SRate <= 17.889493e3 Then
                            Answer = 14.311594e3
                        ElseIf SRate > 17.889493e3 And SRate <= 19.869215e3 Then
                            Answer = 15.901771e3
                        ElseIf SRate > 19.869215e3 And SRate <= 22.075261e3 Then
                            Answer = 17.661525e3
                        ElseIf SRate > 22.075261e3 And SRate <= 24.524007e3 Then
                            Answer = 19.622454e3
                        ElseIf SRate > 24.524007e3 And SRate <= 27.228860e3 Then
                            Answer = 21.799117e3
                        ElseIf SRate > 27.228860e3 And SRate <= 30.229592e3 Then
                            Answer = 24.203431e3
                        ElseIf SRate > 30.229592e3 And SRate <= 33.588435e3 Then
                            Answer = 26.870748e3
                        ElseIf SRate > 33.588435e3 And SRate <= 37.264151e3 Then
                            Answer = 29.856387e3
                        ElseIf SRate > 37.264151e3 And SRate <= 41.404612e3 Then
                            Answer = 33.123690e3
                        ElseIf SRate > 41.404612e3 And SRate <= 46.001553e3 Then
                            Answer = 36.804100e3
                        ElseIf SRate > 46.001553e3 And SRate <= 51.077586e3 Then
                            Answer = 40.890269e3
                        ElseIf SRate > 51.077586e3 And SRate <= 56.752874e3 Then
                            Answer = 45.402299e3
                        ElseIf SRate > 56.752874e3 And SRate <= 62.898089e3 Then
                            Answer = 50.446999e3
                        ElseIf SRate > 62.898089e3 And SRate <= 69.787986e3 Then
                            Answer = 55.909413e3
                        ElseIf SRate > 69.787986e3 And SRate <= 77.450980e3 Then
                            Answer = 62.033765e3
                        ElseIf SRate > 77.450980e3 And SRate <= 85.869565e3 Then
                            Answer = 68.845316e3
                        ElseIf SRate > 85.869565e3 And SRate <= 95.410628e3 Then
                            Answer = 76.328502e3
                        ElseIf SRate > 95.410628e3 And SRate <= 105.803571e3 Then
                            Answer = 84.809447e3
                        ElseIf SRate > 105.803571e3 And SRate <= 117.559524e3 Then
                            Answer = 94.047619e3
                        ElseIf SRate > 117.559524e3 And SRate <= 129.934211e3 Then
                            Answer = 104.497355e3
                        ElseIf SRate > 129.934211e3 And SRate <= 143.810680e3 Then
                            Answer = 115.497076e3
                        ElseIf SRate > 143.810680e3 And SRate <= 159.274194e3 Then
                            Answer = 127.831715e3
                        ElseIf SRate > 159.274194e3 And SRate <= 176.339286e3 Then
                            Answer = 141.577061e3
                        ElseIf SRate > 176.339286e3 And SRate <= 195.544555e3 Then
                            Answer = 156.746032e3
                        ElseIf SRate > 195.544555e3 And SRate <= 217.032967e3 Then
                            Answer = 173.817382e3
                        ElseIf SRate > 217.032967e3 And SRate <= 240.853659e3 Then
                            Answer = 192.918193e3
                        ElseIf SRate > 240.853659e3 And SRate <= 266.891892e3 Then
                            Answer = 214.092141e3
                        ElseIf SRate > 266.891892e3 And SRate <= 294.776119e3 Then
                            Answer = 237.237237e3
                        ElseIf SRate > 294.776119e3 And SRate <= 323.770492e3 Then
                            Answer = 262.023217e3
                        ElseIf SRate > 323.770492e3 And SRate <= 359.090909e3 Then
                            Answer = 287.795993e3
                        ElseIf SRate > 359.090909e3 And SRate <= 395.0e3 Then
                            Answer = 319.191919e3
                        ElseIf SRate > 395.0e3 And SRate <= 435.661765e3 Then
                            Answer = 351.111111e3
                        ElseIf SRate > 435.661765e3 And SRate <= 477.822581e3 Then
                            Answer = 387.254902e3
                        ElseIf SRate > 477.822581e3 And SRate <= 529.017857e3 Then
                            Answer = 424.731183e3
                        ElseIf SRate > 529.017857e3 And SRate <= 580.882353e3 Then
                            Answer = 470.238095e3
                        ElseIf SRate > 580.882353e3 And SRate <= 637.096774e3 Then
                            Answer = 516.339869e3
                        ElseIf SRate > 637.096774e3 And SRate <= 705.357143e3 Then
                            Answer = 566.308244e3
                        ElseIf SRate > 705.357143e3 And SRate <= 779.605263e3 Then
                            Answer = 626.984127e3
                        ElseIf SRate > 779.605263e3 And SRate <= 846.428571e3 Then
                            Answer = 692.982456e3
                        ElseIf SRate > 846.428571e3 And SRate <= 940.476191e3 Then
                            Answer = 752.380952e3
                        ElseIf SRate > 940.476191e3 And SRate <= 1.039473684e6 Then
                            Answer = 835.978836e3
                        ElseIf SRate > 1.039473684e6 And SRate <= 1.139423077e6 Then
                            Answer = 923.976608e3
                        ElseIf SRate > 1.139423077e6 And SRate <= 1.234375e6 Then
                            Answer = 1.012820513e6
                        ElseIf SRate > 1.234375e6 And SRate <= 1.346590909e6 Then
                            Answer = 1.097222222e6
                        ElseIf SRate > 1.346590909e6 And SRate <= 1.48125e6 Then
                            Answer = 1.196969697e6
                        ElseIf SRate > 1.48125e6 And SRate <= 1.645833333e6 Then
                            Answer = 1.316666667e6
                        ElseIf SRate > 1.645833333e6 And SRate <= 1.795454545e6 Then
                            Answer = 1.462962963e6
                        ElseIf SRate > 1.795454545e6 And SRate <= 1.8515625e6 Then
                            Answer = 1.595959596e6
                        ElseIf SRate > 1.8515625e6 And SRate <= 1.975e6 Then
                            Answer = 1.645833333e6
                        ElseIf SRate > 1.975e6 And SRate <= 2.116071429e6 Then
                            Answer = 1.755555556e6
                        ElseIf SRate > 2.116071429e6 And SRate <= 2.194444444e6 Then
                            Answer = 1.880952381e6
                        ElseIf SRate > 2.194444444e6 And SRate <= 2.37e6 Then
                            Answer = 1.950617284e6
                        ElseIf SRate > 2.37e6 And SRate <= 2.46875e6 Then
                            Answer = 2.106666667e6
                        ElseIf SRate > 2.46875e6 And SRate <= 2.539285714e6 Then
                            Answer = 2.194444444e6
                        ElseIf SRate > 2.539285714e6 And SRate <= 2.821428571e6 Then
                            Answer = 2.257142857e6
                        ElseIf SRate > 2.821428571e6 And SRate <= 2.9625e6 Then
                            Answer = 2.507936508e6
                        ElseIf SRate > 2.9625e6 And SRate <= 3.291666667e6 Then
                            Answer = 2.633333333e6
                        ElseIf SRate > 3.291666667e6 And SRate <= 3.3328125e6 Then
                            Answer = 2.925925926e6
                        ElseIf SRate > 3.3328125e6 And SRate <= 3.703125e6 Then
                            Answer = 2.9625e6
                        ElseIf SRate > 3.703125e6 And SRate <= 3.95e6 Then
                            Answer = 3.291666667e6
                        ElseIf SRate > 3.95e6 And SRate <= 4.232142857e6 Then
                            Answer = 3.511111111e6
                        ElseIf SRate > 4.232142857e6 And SRate <= 4.44375e6 Then
                            Answer = 3.761904762e6
                        ElseIf SRate > 4.44375e6 And SRate <= 4.9375e6 Then
                            Answer = 3.95e6
                        ElseIf SRate > 4.9375e6 And SRate <= 5.3325e6 Then
                            Answer = 4.388888889e6
                        ElseIf SRate > 5.3325e6 And SRate <= 5.925e6 Then
                            Answer = 4.74e6
                        ElseIf SRate > 5.925e6 And SRate <= 6.583333333e6 Then
                            Answer = 5.266666667e6
                        ElseIf SRate > 6.583333333e6 And SRate <= 6.665625e6 Then
                            Answer = 5.851851852e6
                        ElseIf SRate > 6.665625e6 And SRate <= 7.40625e6 Then
                            Answer = 5.925e6
                        ElseIf SRate > 7.40625e6 And SRate <= 7.99875e6 Then
                            Answer = 6.583333333e6
                        ElseIf SRate > 7.99875e6 And SRate <= 8.8875e6 Then
                            Answer = 7.11e6
                        ElseIf SRate > 8.8875e6 And SRate <= 9.875e6 Then
                            Answer = 7.9e6
                        ElseIf SRate > 9.875e6 And SRate <= 10.79831250e6 Then
                            Answer = 8.777777778e6
                        ElseIf SRate > 10.79831250e6 And SRate <= 11.998125e6 Then
                            Answer = 9.5985e6
                        ElseIf SRate > 11.998125e6 And SRate <= 13.33125e6 Then
                            Answer = 10.665e6
                        ElseIf SRate > 13.33125e6 And SRate <= 14.8125e6 Then
                            Answer = 11.85E6
                        ElseIf SRate > 14.8125e6 And SRate <= 16.40143688e6 Then
                            Answer = 13.16666667e6
                        ElseIf SRate > 16.40143688e6 And SRate <= 20.24868750e6 Then
                            Answer = 14.5790550e6
                        ElseIf SRate > 20.24868750e6 And SRate <= 22.5e6 Then
                            Answer = 17.99883333E6
                        ElseIf SRate > 22.5e6 And SRate <= 32.91666667e6 Then
                            Answer = 20.0e6
                        ElseIf SRate > 32.91666667e6 And SRate <= 65.8333333330e6 Then
                            Answer = 20.0e6
                        Else
                            Answer = Double.NaN
                        End If
                    End If

                Case eInstrument.FSG
                    ' Same shape as the FSL rule with UDC set, but it starts at 0 and caps at
                    ' 30e6. Example: 40e6 gives 27.2e6, while 41e6 gives 30e6.
                    If SRate >= 0.0 And SRate <= 20.4e6 Then
                        Answer = SRate * 0.8
                    ElseIf SRate > 20.4e6 And SRate <= 40.8e6 Then
                        Answer = SRate * 0.68
                    ElseIf SRate > 40.8e6 Then
                        Answer = 30.0e6
                    Else
                        Answer = Double.NaN
                    End If

                Case eInstrument.FSV, eInstrument.FSVR
                    ' Rates below 100 return NaN. Example: 48e6 falls in the middle band and gives
                    ' 30e6, which is 0.625 times SRate. The cap of 40e6 above 64e6 equals the
                    ' middle band's value at its upper limit, 64e6 times 0.625, so the result does
                    ' not jump there.
                    If SRate >= 100.0 And SRate <= 32.0e6 Then
                        Answer = SRate * 0.8
                    ElseIf SRate > 32.0e6 And SRate <= 64.0e6 Then
                        Answer = SRate * 0.625
                    ElseIf SRate > 64.0e6 Then
                        Answer = 40.0e6
                    Else
                        Answer = Double.NaN
                    End If

                ' Models without a rule here, such as FSP or FSW, get NaN, so a NaN result can
                ' mean either an out-of-range SRate or an unsupported model.
                Case Else
                    Answer = Double.NaN
            End Select

            Return Answer
        End Function

        ''' <summary>
        ''' Sends DIAG:SERV:HWIN? through InstLink.ReadString and hands the reply text to
        ''' AnswerParser.FSx_InstTypeFromOPTQuery. The eInstrument that parser returns is what the
        ''' other members here take as their model argument. InstLink is passed ByRef but is not
        ''' reassigned here.
        ''' </summary>
        Shared Function IdentifyInstrument(ByRef InstLink As cVIF) As eInstrument
            Return AnswerParser.FSx_InstTypeFromOPTQuery(InstLink.ReadString("DIAG:SERV:HWIN?", 10000))
        End Function


        ''' <summary>
        ''' Returns the zero-span RBW maximum for eight listed models. Any other model, such as FSU
        ''' or FSMR, matches no case and reaches End Function without a Return, so the function
        ''' returns the Long default, 0, and callers get 0 rather than an error.
        ''' </summary>
        Shared Function GetMaxZeroSpanRbw(ByVal SamplerModel As eInstrument) As Long
            Select Case SamplerModel
                Case eInstrument.FSQ
                    Return 50000000

                Case eInstrument.FSP
                    Return 10000000
                Case eInstrument.FSG
                    Return 10000000


                Case eInstrument.FSUP
                    Return 50000000

                Case eInstrument.FSL
                    Return 20000000

                Case eInstrument.FSV, eInstrument.FSVR
                    Return 40000000

                Case eInstrument.FSW
                    Return 10000000
            End Select
        End Function

        ''' <summary>
        ''' Builds a DANL estimate in three steps. First a base level is chosen by model, then by
        ''' SamplerModelID, then by frequency band. Next a bandwidth term of 10 times
        ''' log10(FilterBW) minus 10 is added, and then RFAtt is added. FSL and FSV/FSVR add a
        ''' further 20. A model outside the listed cases skips every step and returns DANL's initial
        ''' value, 0.
        ''' </summary>
        Public Shared Function GetDANL(ByVal InstrumentMode As eInstrument, ByVal SamplerModelID As Integer, ByVal RFFrequency As Double, ByVal FilterBW As Long, ByVal RFAtt As Long) As Double
            Dim RFFrequencyGHz As Double
            Dim DANL As Double

            ' Dividing by 1000 ^ 3, which is 1e9 as a Double, puts the frequency on the scale the
            ' band limits below use; for example 2.5e9 becomes 2.5.
            RFFrequencyGHz = RFFrequency / 1000 ^ 3
            Select Case InstrumentMode

                Case eInstrument.FSQ
                    ' SamplerModelID chooses the band table. Any ID other than 3, 8 or 26 uses the
                    ' Case Else table.
                    Select Case SamplerModelID
                        Case 3
                            ' Cases are tested from top to bottom and the first true one wins.
                            ' Each band is therefore bounded above, exclusively, by its own limit
                            ' and below by the previous case's limit. Example: 2.5 fails < 2,
                            ' passes < 3 and gives -143.
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -145
                                Case < 3
                                    DANL = -143
                                Case Else
                                    DANL = -142
                            End Select
                        Case 8
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -145
                                Case < 3
                                    DANL = -143
                                Case < 3.6
                                    DANL = -142
                                Case < 7
                                    DANL = -140
                                Case Else
                                    DANL = -139
                            End Select
                        Case 26
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 3.6
                                    DANL = -140
                                Case < 8
                                    DANL = -141
                                Case < 13
                                    DANL = -139
                                Case < 18
                                    DANL = -137
                                Case < 22
                                    DANL = -135
                                Case Else
                                    DANL = -133
                            End Select
                        Case Else
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 8
                                    DANL = -140
                                Case < 18
                                    DANL = -138
                                Case < 22
                                    DANL = -135
                                Case < 26.5
                                    DANL = -133
                                Case Else
                                    DANL = -125
                            End Select
                    End Select

                    ' FilterBW 10 makes the bandwidth term 0, and each tenfold increase adds 10.
                    ' Worked example: FSQ, ID 3 and 2.5e9 give a base of -143; FilterBW 1000 then
                    ' gives -143 - 10 + 30 = -123, and RFAtt 10 gives -113. FilterBW 0 makes
                    ' Math.Log return negative infinity, a negative FilterBW makes it return NaN,
                    ' and either value carries through to the result.
                    DANL = DANL - 10 + 10 * System.Math.Log(FilterBW, 10)
                    DANL = DANL + RFAtt

                Case eInstrument.FSG
                    ' FSG has the same structure with its own tables. ID 13 and the Case Else
                    ' table hold identical values, so only ID 8 gives different results.
                    Select Case SamplerModelID
                        Case 8
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 3
                                    DANL = -141
                                Case < 7
                                    DANL = -140
                                Case Else
                                    DANL = -139
                            End Select
                        Case 13
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 8
                                    DANL = -140
                                Case Else
                                    DANL = -139
                            End Select
                        Case Else
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 8
                                    DANL = -140
                                Case Else
                                    DANL = -139
                            End Select
                    End Select

                    ' Same bandwidth and RFAtt terms as FSQ; FSG adds no further offset.
                    DANL = DANL - 10 + 10 * System.Math.Log(FilterBW, 10)
                    DANL = DANL + RFAtt

                Case eInstrument.FSUP
                    ' FSUP's Case Else table reaches past 26.5 into bands ending at 32 and 46,
                    ' with -118 above 46.
                    Select Case SamplerModelID
                        Case 8
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -143
                                Case Else
                                    DANL = -140
                            End Select

                        Case 26
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -140
                                Case < 3.6
                                    DANL = -138
                                Case < 8
                                    DANL = -142
                                Case < 13
                                    DANL = -140
                                Case < 18
                                    DANL = -138
                                Case < 22
                                    DANL = -137
                                Case Else
                                    DANL = -135
                            End Select

                        Case Else
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -140
                                Case < 3.6
                                    DANL = -138
                                Case < 13
                                    DANL = -140
                                Case < 18
                                    DANL = -138
                                Case < 22
                                    DANL = -137
                                Case < 26.5
                                    DANL = -135
                                Case < 32
                                    DANL = -127
                                Case < 46
                                    DANL = -123
                                Case Else
                                    DANL = -118
                            End Select
                    End Select

                    DANL = DANL - 10 + 10 * System.Math.Log(FilterBW, 10)
                    DANL = DANL + RFAtt


                Case eInstrument.FSL
                    ' FSL's three ID tables and its Case Else table match FSQ's value for value.
                    ' The FSL result differs from FSQ only by the extra 20 added at the end.
                    Select Case SamplerModelID
                        Case 3
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -145
                                Case < 3
                                    DANL = -143
                                Case Else
                                    DANL = -142
                            End Select
                        Case 8
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -145
                                Case < 3
                                    DANL = -143
                                Case < 3.6
                                    DANL = -142
                                Case < 7
                                    DANL = -140
                                Case Else
                                    DANL = -139
                            End Select
                        Case 26
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 3.6
                                    DANL = -140
                                Case < 8
                                    DANL = -141
                                Case < 13
                                    DANL = -139
                                Case < 18
                                    DANL = -137
                                Case < 22
                                    DANL = -135
                                Case Else
                                    DANL = -133
                            End Select
                        Case Else
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 8
                                    DANL = -140
                                Case < 18
                                    DANL = -138
                                Case < 22
                                    DANL = -135
                                Case < 26.5
                                    DANL = -133
                                Case Else
                                    DANL = -125
                            End Select
                    End Select

                    DANL = DANL - 10 + 10 * System.Math.Log(FilterBW, 10)
                    DANL = DANL + RFAtt
                    ' The extra 20 comes after RFAtt, so with the inputs of the FSQ worked example
                    ' FSL returns -93 instead of -113.
                    DANL = DANL + 20


                Case eInstrument.FSP
                    ' FSP's tables match FSQ's for every ID and band and FSP adds no extra term,
                    ' so for the same arguments FSP and FSQ return the same DANL.
                    Select Case SamplerModelID
                        Case 3
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -145
                                Case < 3
                                    DANL = -143
                                Case Else
                                    DANL = -142
                            End Select
                        Case 8
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -145
                                Case < 3
                                    DANL = -143
                                Case < 3.6
                                    DANL = -142
                                Case < 7
                                    DANL = -140
                                Case Else
                                    DANL = -139
                            End Select
                        Case 26
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 3.6
                                    DANL = -140
                                Case < 8
                                    DANL = -141
                                Case < 13
                                    DANL = -139
                                Case < 18
                                    DANL = -137
                                Case < 22
                                    DANL = -135
                                Case Else
                                    DANL = -133
                            End Select
                        Case Else
                            Select Case RFFrequencyGHz
                                Case < 2
                                    DANL = -142
                                Case < 8
                                    DANL = -140
                                Case < 18
                                    DANL = -138
                                Case < 22
                                    DANL = -135
                                Case < 26.5
                                    DANL = -133
                                Case Else
                                    DANL = -125
                            End Select
                    End Select

                    DANL = DANL - 10 + 10 * System.Math.Log(FilterBW, 10)
                    DANL = DANL + RFAtt

                Case eInstrument.FSV, eInstrument.FSVR
                    ' Both branches hold the same bands and values, so ID 7 and every other ID
                    ' give identical results for these models.
                    Select Case SamplerModelID
                        Case 7
                            Select Case RFFrequencyGHz
                                ' Below 0.001 the base is -145. From 0.001 up to 1 it is -152, the
                                ' lowest level in this table, and it rises again above 1.
                                Case < 0.001
                                    DANL = -145
                                Case < 1
                                    DANL = -152
                                Case < 3.6
                                    DANL = -150
                                Case < 6
                                    DANL = -148
                                Case Else
                                    DANL = -146
                            End Select
                        Case Else
                            Select Case RFFrequencyGHz
                                Case < 0.001
                                    DANL = -145
                                Case < 1
                                    DANL = -152
                                Case < 3.6
                                    DANL = -150
                                Case < 6
                                    DANL = -148
                                Case Else
                                    DANL = -146
                            End Select
                    End Select

                    DANL = DANL - 10 + 10 * System.Math.Log(FilterBW, 10)
                    DANL = DANL + RFAtt
                    DANL = DANL + 20
                ' Other models, such as FSW or FSU, leave DANL at 0 and that 0 is returned.
                Case Else

            End Select

            Return DANL
        End Function

        ''' <summary>
        ''' Returns the first entry of the model's list that is strictly greater than 1.5 times
        ''' SignalBandwidth. Every list is in ascending order, so that entry is the smallest
        ''' qualifying one. When no entry qualifies, the last and largest entry is returned. When
        ''' the model has no list, SignalBandwidth itself is returned.
        ''' </summary>
        Shared ReadOnly Property MinRBW(ByVal InstrumentMode As eInstrument, ByVal SignalBandwidth As Double, ByVal FilterMode As eFilterMode) As Double
            Get
                ' The array starts empty, so a model case that assigns nothing, or a FilterMode
                ' with no case, ends at the Length check below and returns SignalBandwidth.
                Dim val_list() As Double = {}
                Select Case InstrumentMode
                    Case eInstrument.FSG
                        Select Case FilterMode
                            Case eFilterMode.IQ
                                val_list = {300000, 500000, 1000000, 2000000, 3000000, 5000000, 1.0e7, 2.0e7, 50000000}
                            Case eFilterMode.Normal
                                val_list = {10, 20, 30, 50, 100, 200, 300, 500, 1000, 2000, 3000, 5000, 9000, 10000, 20000, 30000, 50000, 100000, 120000, 200000, 300000, 500000, 1000000, 2000000, 3000000, 5000000, 1.0e7, 2.0e7, 50000000}
                        End Select
                    Case eInstrument.FSL
                        Select Case FilterMode
                            Case eFilterMode.IQ
                                val_list = {20000000}
                            Case eFilterMode.Normal
                                val_list = {10, 30, 100, 300, 1000, 3000, 10000, 30000, 100000, 300000, 1000000, 3000000}
                        End Select
                    Case eInstrument.FSP
                        Select Case FilterMode
                            Case eFilterMode.IQ
                                val_list = {300000, 1000000, 3000000, 10000000}
                            Case eFilterMode.Normal
                                val_list = {10, 30, 100, 300, 1000, 3000, 9000, 10000, 30000, 100000, 120000, 300000, 1000000, 3000000, 10000000}
                        End Select
                    Case eInstrument.FSQ
                        Select Case FilterMode
                            Case eFilterMode.IQ
                                val_list = {300000, 500000, 1000000, 2000000, 3000000, 5000000, 10000000, 20000000, 50000000}
                            Case eFilterMode.Normal
                                val_list = {10, 20, 30, 50, 100, 200, 300, 500, 1000, 2000, 3000, 5000, 9000, 10000, 20000, 30000, 50000, 100000, 120000, 200000, 300000, 500000, 1000000, 2000000, 3000000, 5000000, 10000000, 20000000, 50000000}
                        End Select
                    Case eInstrument.FSUP
                        ' FSUP assigns an empty list, so it always returns SignalBandwidth through
                        ' the Length check.
                        val_list = {}
                    Case eInstrument.FSV, eInstrument.FSVR
                        Select Case FilterMode
                            Case eFilterMode.IQ
                                val_list = {10000000}
                            Case eFilterMode.Normal
                                val_list = {10, 20, 30, 50, 100, 200, 300, 500, 1000, 2000, 3000, 5000, 10000, 20000, 30000, 50000, 100000, 200000, 300000, 500000, 1000000}
                        End Select
                    Case Else
                        ' Unlisted models skip the search and return the input unchanged.
                        Return SignalBandwidth

                End Select

                If val_list.Length = 0 Then Return SignalBandwidth

                ' GetUpperBound(0) is Length minus 1, so the loop walks every entry from the
                ' smallest upward.
                For i As Integer = 0 To val_list.GetUpperBound(0)
                    ' The comparison is strict, so an entry equal to 1.5 times the bandwidth is
                    ' passed over. Example, FSG Normal: 2000 gives 3000, which does not exceed the
                    ' 3000 entry, so 5000 is returned; 1900 gives 2850 and returns 3000.
                    If SignalBandwidth * 1.5 < val_list(i) Then
                        Return val_list(i)
                    End If
                Next

                ' A bandwidth too large for every entry is clamped to the top entry, and a NaN
                ' input also lands here because the comparison is False. With a single-entry list,
                ' as for FSL IQ or FSV IQ, the result is that entry whatever SignalBandwidth is.
                Return val_list(val_list.GetUpperBound(0))
            End Get
        End Property

    End Class
End Namespace
