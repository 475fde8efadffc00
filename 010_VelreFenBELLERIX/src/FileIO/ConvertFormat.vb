Namespace FileIO
''' <summary>
''' Converts raw fixed-point sample numbers to voltages and back, using the offset and scaling held
''' in the one shared FormatDescription field. The read overloads, one per integer width for both
''' Single and Double results, subtract the offset and then divide by the scaling. The write
''' functions apply the inverse: they multiply by the scaling and add the offset, then round into
''' the target integer type. A voltage written by one of them and read back returns within half a
''' scaling step of where it started, as long as it fit the type's range. The argument's type picks
''' the overload, so one instance serves every sample width.
''' </summary>
Public Class ConvertFormat

    ''' <summary>
    ''' Must be set before any conversion. The volt conversions throw without it, while the number
    ''' conversions catch the failure and return 0.
    ''' </summary>
    Public FormatDescription As cFormatDescription


#Region "Convert to Volts"

    ''' <summary>
    ''' Volts are (raw - offset) / scaling. With offset 128 and scaling 64, a raw 192 gives (192 -
    ''' 128) / 64 = 1.0.
    ''' </summary>
    Public Function ToSingle(ByVal ValueToRead As Byte) As Single
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    ''' <summary>
    ''' The / operator divides as floating point in Visual Basic, never as integer division, so
    ''' fractions survive. With offset 128 and scaling 64, raw 130 gives 2 / 64 = 0.03125, not 0.
    ''' </summary>
    Public Function ToSingle(ByVal ValueToRead As Int16) As Single
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function
    Public Function ToSingle(ByVal ValueToRead As UInt16) As Single
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function
    Public Function ToSingle(ByVal ValueToRead As Int32) As Single
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    Public Function ToSingle(ByVal ValueToRead As UInt32) As Single
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    Public Function ToSingle(ByVal ValueToRead As Int64) As Single
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    Public Function ToSingle(ByVal ValueToRead As UInt64) As Single
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    '****************************************************************************************************************
    '*                                                Read Double                                                  *
    '****************************************************************************************************************

    Public Function ToDouble(ByVal ValueToRead As Byte) As Double
        ' Uses the same formula as the ToSingle overloads but keeps Double precision. With offset
        ' 128 and scaling 64, raw 64 gives (64 - 128) / 64 = -1.0.
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function
    Public Function ToDouble(ByVal ValueToRead As Int16) As Double
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    Public Function ToDouble(ByVal ValueToRead As UInt16) As Double
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function
    Public Function ToDouble(ByVal ValueToRead As Int32) As Double
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    Public Function ToDouble(ByVal ValueToRead As UInt32) As Double
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

    Public Function ToDouble(ByVal ValueToRead As Int64) As Double
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function
    Public Function ToDouble(ByVal ValueToRead As UInt64) As Double
        Return (ValueToRead - FormatDescription.FixedPointOffset) / FormatDescription.FixedPointScaling
    End Function

#End Region

#Region "Convert to Number"
    Public Function ToByte(ByVal ValueToWrite As Double) As Byte
        Try

            ' CByte rounds to the nearest integer, with halves going to even. With offset 128 and
            ' scaling 64, 1.0 V gives 1.0 * 64 + 128 = 192.
            Return CByte(ValueToWrite * FormatDescription.FixedPointScaling + FormatDescription.FixedPointOffset)
        Catch ex As Exception
            ' A result outside the type's range, or any other failure, returns 0 instead of
            ' throwing. The same rule holds for every number conversion below.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' CShort accepts only -32768 to 32767 after rounding. With scaling 1000 and offset 0, 40.0 V
    ''' gives 40000, which overflows, so the function returns 0.
    ''' </summary>
    Public Function ToInt16(ByVal ValueToWrite As Double) As Int16
        Try
            Return CShort(ValueToWrite * FormatDescription.FixedPointScaling + FormatDescription.FixedPointOffset)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Negative results are out of range as well. With offset 128 and scaling 64, -3.0 V gives -192
    ''' + 128 = -64, so the function returns 0. That is the same value a real -2.0 V produces, so a
    ''' caller cannot tell the two apart from the result.
    ''' </summary>
    Public Function ToUInt16(ByVal ValueToWrite As Double) As UInt16
        Try
            Return CUShort(ValueToWrite * FormatDescription.FixedPointScaling + FormatDescription.FixedPointOffset)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ToInt32(ByVal ValueToWrite As Double) As Int32
        Try
            Return CInt(ValueToWrite * FormatDescription.FixedPointScaling + FormatDescription.FixedPointOffset)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ToUInt32(ByVal ValueToWrite As Double) As UInt32
        Try
            Return CUInt(ValueToWrite * FormatDescription.FixedPointScaling + FormatDescription.FixedPointOffset)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A NaN or infinite voltage cannot be converted to an integer either, so it also reaches the
    ''' Catch and returns 0.
    ''' </summary>
    Public Function ToInt64(ByVal ValueToWrite As Double) As Int64
        Try
            Return CLng(ValueToWrite * FormatDescription.FixedPointScaling + FormatDescription.FixedPointOffset)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ToUInt64(ByVal ValueToWrite As Double) As UInt64
        Try
            Return CULng(ValueToWrite * FormatDescription.FixedPointScaling + FormatDescription.FixedPointOffset)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Single samples are stored as plain floating point, so no offset or scaling is applied. The
    ''' value is only narrowed to Single precision.
    ''' </summary>
    Public Function ToSingle(ByVal ValueToWrite As Double) As Single
        ' This overload takes a Double, so a Double or Single argument to ToSingle lands here and
        ' gets no offset or scaling, while integer arguments pick the volt overloads above.
        ' Narrowing Double to Single does not throw: out-of-range magnitudes become infinity and
        ' NaN stays NaN, so such values do not reach the Catch.
        Try
            Return ValueToWrite
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region

End Class
End Namespace
