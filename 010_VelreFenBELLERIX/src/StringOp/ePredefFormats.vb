' Lists predefined value formats, numbered 0 to 15 in declaration order, with None as 0 and so the
' default.
Namespace StringOp
        Public Enum ePredefFormats
            None
            IntegerNumber
            dB
            dBm
            dBc
            Hz
            Percentage
            Degree
            s
            Samples_Integer
            Samples_Float
            Volt
            VoltVolt
            dBVolt
            Watt
            Per_Second
        End Enum
End Namespace
