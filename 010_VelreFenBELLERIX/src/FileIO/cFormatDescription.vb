' Holds the settings that say how I/Q or scalar sample data is laid out in a binary, ASCII or
' Matlab file, and lets a property grid edit them. cFormatDescription keeps each setting in a
' private field whose default constant also feeds the grid's default attribute. Setting its
' IQFileType pushes the type into cSingleFileSelector's shared state, so the file dialog opened
' for FileName or FileNameSecondary filters by the chosen type. sFormatDescription_TypeConverter
' shows a whole description in one grid cell as the summary from DescribeAsString.
' FormatDescriptionEditor edits the description in a modal form and returns a new value only when
' the user confirms with OK.
#Region "Imports"
Imports VelreFen.BELLERIX.ComponentModel.EnumDesciptionConverter
Imports System.ComponentModel
Imports VelreFen.BELLERIX.Attributes
Imports System.Drawing.Design
Imports System.IO
Imports System.Windows.Forms.Design
Imports VelreFen.BELLERIX.ComponentModel
Imports VelreFen.BELLERIX.CrossProjectDef

#End Region

#Region "cFormatDescription"

Namespace FileIO

    ''' <summary>
    ''' Binary serialization copies fields, not properties, so setters such as IQFileType's do not
    ''' run when an instance is deserialized, and the shared file-dialog filter keeps its previous
    ''' value.
    ''' </summary>
    <System.Serializable()> _
    Public Class cFormatDescription

#Region "Categories"

        'sort the categories manually
        Public Const Cat1_FileType As String = "1. Basic settings"
        ''' <summary>
        ''' The numeric prefixes keep these categories in this order, because the property grid
        ''' sorts category names alphabetically; the "a)", "b)" prefixes on display names do the
        ''' same within a category.
        ''' </summary>
        Public Const Cat2_Binary As String = "2. Binary format specification"
        Public Const Cat3_ASCII As String = "3. ASCII format specification"
        Public Const Cat4_Matlab As String = "4. Matlab format specification"
        Public Const Cat5_Special As String = "5. Specific values"
#End Region

#Region "Const"


#End Region

#Region "Constructor"

        ''' <summary>
        ''' Leaves every setting at its field initializer; the shared cSingleFileSelector filter is
        ''' not touched here, so it keeps whatever type was last set through any instance's
        ''' IQFileType.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "cFormatDescription"

        Private MyDataFormat As eDataFormat = eDataFormat.Complex_IQ
        ''' <summary>
        ''' Hidden from the grid, so only code such as the GetDefaultFormat functions changes it;
        ''' DescribeAsString uses it to decide whether file-type details are listed at all.
        ''' </summary>
        <Browsable(False)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <DisplayName("Data format")> _
        <Category(Cat1_FileType)> _
        Public Property DataFormat() As eDataFormat
            Get
                Return MyDataFormat
            End Get
            Set(ByVal Value As eDataFormat)
                MyDataFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' The default constant feeds both the field initializer and the EnumDefaultValue
        ''' attribute, so the two cannot drift apart; the other settings below follow the same
        ''' pattern.
        ''' </summary>
        Private Const MyIQFileType_DEFAULT As eIQFileTypes = eIQFileTypes.Binary_1File
        Private MyIQFileType As eIQFileTypes = MyIQFileType_DEFAULT
        <DisplayName("a) File type")> _
        <Category(Cat1_FileType)> _
        <HelpTopic("296")> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <Description("Basic format that is used to read or save data from or to a file.")> _
        <EnumDefaultValue(MyIQFileType_DEFAULT)> _
        Public Property IQFileType() As eIQFileTypes
            Get
                Return MyIQFileType
            End Get
            Set(ByVal Value As eIQFileTypes)
                MyIQFileType = Value
                ' Also pushes the type into cSingleFileSelector's shared property, which rebuilds
                ' the dialog filter; because that state is shared, the instance that last set a
                ' type decides the filter for every file dialog.
                cSingleFileSelector.IQFileType = Value
            End Set
        End Property

        Private MyFileName As String = String.Empty
        ''' <summary>
        ''' The Editor attribute makes the grid open cSingleFileSelector's file dialog, filtered by
        ''' the type last pushed from IQFileType.
        ''' </summary>
        <DisplayName("b) Data file name")> _
        <Category(Cat1_FileType)> _
        <Editor(GetType(cSingleFileSelector), GetType(UITypeEditor))> _
        <HelpTopic("297")> _
        <Description("Opens a dialog box to select a file.")> _
    Public Property FileName() As String
            Get
                Return MyFileName
            End Get
            Set(ByVal Value As String)
                MyFileName = Value
            End Set

        End Property

        <DisplayName("c) Secondary data file name")> _
           <Description("Opens a dialog box to select a second file.")> _
           <Editor(GetType(cSingleFileSelector), GetType(UITypeEditor))> _
           <HelpTopic("298")> _
           <Category(Cat1_FileType)> _
        Public Property FileNameSecondary() As String
            Get
                ' Only the two-file types show the stored name; for any other type the getter
                ' returns placeholder text, while the setter always stores its value, so a name
                ' entered earlier reappears when switching back to a two-file type.
                Select Case Me.IQFileType
                    Case eIQFileTypes.Binary_2Files, eIQFileTypes.ASCII_2Files
                        Return MyFileNameSecondary
                    Case Else
                        Return "--- (single-file mode)"
                End Select
            End Get
            Set(ByVal Value As String)
                MyFileNameSecondary = Value
            End Set

        End Property


        ''' <summary>
        ''' Backing field for FileNameSecondary; it keeps its value in single-file mode even though
        ''' the getter does not show it there.
        ''' </summary>
        Private MyFileNameSecondary As String = String.Empty

#End Region

#Region "Binary"

        '2. data format
        Private Const MyBinaryDataType_DEFAULT As eBinaryDataType = eBinaryDataType.Float_32Bit
        Private MyBinaryDataType As eBinaryDataType = MyBinaryDataType_DEFAULT


        ''' <summary>
        ''' The chosen type decides which raw integer range ResultingValueRange reports;
        ''' floating-point types report no range.
        ''' </summary>
        <DisplayName("a) Data format")> _
        <Category(Cat2_Binary)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <Description("Sets the precision or value range of the binary data in the file.")> _
        <EnumDefaultValue(MyBinaryDataType_DEFAULT)> _
        <HelpTopic("300")> _
        Public Property BinaryDataType() As eBinaryDataType
            Get
                Return MyBinaryDataType
            End Get
            Set(ByVal Value As eBinaryDataType)
                MyBinaryDataType = Value
            End Set
        End Property


        '2. Data order
        Private Const MyIQDataOrder_DEFAULT As eIQDataOrder = eIQDataOrder.DataOrderIQIQIQ
        Private MyIQDataOrder As eIQDataOrder = MyIQDataOrder_DEFAULT

        <DisplayName("b) Data order")> _
        <Description("Defines the order of the data in the file.")> _
        <Category(Cat2_Binary)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <EnumDefaultValue(MyIQDataOrder_DEFAULT)> _
        <HelpTopic("301")> _
        Public Property IQDataOrder() As eIQDataOrder
            Get
                Return MyIQDataOrder
            End Get
            Set(ByVal Value As eIQDataOrder)
                MyIQDataOrder = Value
            End Set
        End Property

        '3. Byte Order
        Private Const MyByteOrder_DEFAULT As eByteOrder = eByteOrder.IntelOrder
        Private MyByteOrder As eByteOrder = MyByteOrder_DEFAULT

        <DisplayName("c) Byte order")> _
        <Description("Defines whether MSB or LSB comes first within the bytes of a single value.")> _
        <Category(Cat2_Binary)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <EnumDefaultValue(MyByteOrder_DEFAULT)> _
        <HelpTopic("302")> _
            Public Property ByteOrder() As eByteOrder
            Get
                Return MyByteOrder
            End Get
            Set(ByVal Value As eByteOrder)
                MyByteOrder = Value
            End Set
        End Property


        '5. Fixed Point scaling 
        Private Const MyFixedPointScaling_DEFAULT As Double = 1.0
        Private MyFixedPointScaling As Double = MyFixedPointScaling_DEFAULT

        ''' <summary>
        ''' RefreshProperties.All makes the grid reread every property after a change, so the
        ''' read-only ResultingValueRange is redrawn with the new scaling; DefaultValue lets the
        ''' grid show 1.0 as not modified and restore it on Reset.
        ''' </summary>
        <DisplayName("d) Fixed-point scaling")> _
        <Description("Sets a multiplier for fixed-point values in order to convert them to, e.g., Volt values with a fixed resolution.")> _
        <RefreshProperties(RefreshProperties.All)> _
        <DefaultValue(MyFixedPointScaling_DEFAULT)> _
        <Category(Cat2_Binary)> _
        <HelpTopic("303")> _
        Public Property FixedPointScaling() As Double
            Get
                Return MyFixedPointScaling
            End Get
            Set(ByVal Value As Double)
                MyFixedPointScaling = Value
            End Set
        End Property


        '5. Fixed Offset
        Private Const MyFixedPointOffset_DEFAULT As Double = 0.0
        Private MyFixedPointOffset As Double = MyFixedPointOffset_DEFAULT

        ''' <summary>
        ''' Like the scaling, a change here refreshes the whole grid, so the displayed value range
        ''' follows the new offset.
        ''' </summary>
        <DisplayName("e) Fixed-point offset")> _
        <Description("Sets an offset for fixed-point values in order to convert them to e.g. Volt values with a fixed resolution.")> _
        <DefaultValue(MyFixedPointOffset_DEFAULT)> _
        <HelpTopic("304")> _
        <RefreshProperties(RefreshProperties.All)> _
        <Category(Cat2_Binary)> _
        Public Property FixedPointOffset() As Double
            Get
                Return Me.MyFixedPointOffset
            End Get
            Set(ByVal Value As Double)
                Me.MyFixedPointOffset = Value
            End Set
        End Property

        ''' <summary>
        ''' A text for display only: the lowest and highest value a fixed-point sample can take
        ''' after conversion, or a note for floating-point types.
        ''' </summary>
        <DisplayName("f) Resulting value range")> _
        <Description("Shows the range of possible values based on the ""Data Format"", the ""Fixed Point Scaling"" and ""Offset"".")> _
        <Category(Cat2_Binary)> _
        <HelpTopic("305")> _
        Public ReadOnly Property ResultingValueRange() As String
            Get
                Dim C As ConvertFormat = New ConvertFormat()
                C.FormatDescription = Me
                ' Each fixed-point case converts the smallest and largest raw value of its integer
                ' type, e.g. 0 and 255 for 8-bit unsigned, and joins the results with " ... ";
                ' Str$ puts a leading space before non-negative numbers, hence the Trim.
                Select Case Me.BinaryDataType

                    Case eBinaryDataType.Fixed_8Bit_UnSigned
                        Return Str$(C.ToDouble(CByte(0))).Trim & " ... " & Str$(C.ToDouble(CByte(255))).Trim
                    Case eBinaryDataType.Fixed_16Bit_Signed
                        ' Exponentiation binds before unary minus in VB, so -2 ^ 15 is -32768, the
                        ' Short minimum, and 2 ^ 15 - 1 is 32767; these Double results fit their
                        ' integer types exactly.
                        Return Str$(C.ToDouble(CShort(-2 ^ 15))).Trim & " ... " & Str$(C.ToDouble(CShort(2 ^ 15 - 1))).Trim
                    Case eBinaryDataType.Fixed_16Bit_UnSigned
                        Return Str$(C.ToDouble(CUShort(0))).Trim & " ... " & Str$(C.ToDouble(CUShort(2 ^ 16 - 1))).Trim
                    Case eBinaryDataType.Fixed_32Bit_Signed
                        Return Str$(C.ToDouble(CInt(-2 ^ 31))).Trim & " ... " & Str$(C.ToDouble(CInt(2 ^ 31 - 1))).Trim
                    Case eBinaryDataType.Fixed_32Bit_UnSigned
                        Return Str$(C.ToDouble(CUInt(0))).Trim & " ... " & Str$(C.ToDouble(CUInt(2 ^ 32 - 1))).Trim
                    Case eBinaryDataType.Fixed_64Bit_Signed
                        ' The 64-bit cases use MinValue and MaxValue because 2 ^ 63 - 1 computed
                        ' as a Double rounds up to 2 ^ 63, which no longer fits a Long.
                        Return Str$(C.ToDouble(Long.MinValue)).Trim & " ... " & Str$(C.ToDouble(Long.MaxValue)).Trim
                    Case eBinaryDataType.Fixed_64Bit_UnSigned
                        Return Str$(C.ToDouble(CULng(0))).Trim & " ... " & Str$(C.ToDouble(ULong.MaxValue)).Trim
                    ' Every floating-point type, and any value not listed above, ends here.
                    Case Else
                        Return "--- (floating point format)"
                End Select

            End Get
        End Property

#End Region

#Region "ASCII"

        Private Const MyASCIIDataDirection_DEFAULT As eASCIIDataDirection = eASCIIDataDirection.SampleIndexLeftToRight
        Private MyASCIIDataDirection As eASCIIDataDirection = MyASCIIDataDirection_DEFAULT

        ''' <summary>
        ''' DescribeAsString lists the ASCII settings only when IQFileType is ASCII_1File.
        ''' </summary>
        <DisplayName("a) Main data direction")> _
        <Category(Cat3_ASCII)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <EnumDefaultValue(MyASCIIDataDirection_DEFAULT)> _
        <HelpTopic("307")> _
        <Description("Defines the orientation of the data (row or column).")> _
        Public Property ASCIIDataDirection() As eASCIIDataDirection
            Get
                Return Me.MyASCIIDataDirection
            End Get
            Set(ByVal Value As eASCIIDataDirection)
                Me.MyASCIIDataDirection = Value
            End Set
        End Property
        Private Const MyASCIIIQDataOrder_DEFAULT As eASCIIIQDataOrder = eASCIIIQDataOrder.Block_Q_beside_I
        Private MyASCIIIQDataOrder As eASCIIIQDataOrder = MyASCIIIQDataOrder_DEFAULT

        <DisplayName("b) IQ data order")> _
        <EnumDefaultValue(MyASCIIIQDataOrder_DEFAULT)> _
        <Category(Cat3_ASCII)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <HelpTopic("309")> _
        <Description("Defines the order of the data within the rows or columns.")> _
        Public Property ASCIIIQDataOrder() As eASCIIIQDataOrder
            Get
                Return Me.MyASCIIIQDataOrder
            End Get
            Set(ByVal Value As eASCIIIQDataOrder)
                Me.MyASCIIIQDataOrder = Value
            End Set
        End Property

        Private Const MyASCIIIQ1stValue_DEFAULT As eASCIIIQ1stValue = eASCIIIQ1stValue.I
        Private MyASCIIIQ1stValue As eASCIIIQ1stValue = MyASCIIIQ1stValue_DEFAULT

        <DisplayName("c) 1st value is")> _
        <Category(Cat3_ASCII)> _
        <EnumDefaultValue(MyASCIIIQ1stValue_DEFAULT)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <HelpTopic("310")> _
        <Description("Defines whether the file begins with an I or a Q sample.")> _
        Public Property ASCIIIQ1stValue() As eASCIIIQ1stValue
            Get
                Return Me.MyASCIIIQ1stValue
            End Get
            Set(ByVal Value As eASCIIIQ1stValue)
                Me.MyASCIIIQ1stValue = Value
            End Set
        End Property

        Private Const MyASCIISampleSeparator_DEFAULT As eASCIISeparator = eASCIISeparator.SemiColon
        Private MyASCIISampleSeparator As eASCIISeparator = MyASCIISampleSeparator_DEFAULT

        <DisplayName("d) Sample separator")> _
        <Description("Defines the character or character combination that separates samples.")> _
        <EnumDefaultValue(MyASCIISampleSeparator_DEFAULT)> _
        <Category(Cat3_ASCII)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <HelpTopic("311")> _
        Public Property ASCIISampleSeparator() As eASCIISeparator
            Get
                Return Me.MyASCIISampleSeparator
            End Get
            Set(ByVal Value As eASCIISeparator)
                Me.MyASCIISampleSeparator = Value
            End Set
        End Property

        Private Const MyASCIILineEnd_DEFAULT As eASCIISeparator = eASCIISeparator.CrLf
        Private MyASCIILineEnd As eASCIISeparator = MyASCIILineEnd_DEFAULT

        <DisplayName("e) Row separator")> _
        <Description("Defines the character or character combination that separates rows.")> _
        <EnumDefaultValue(MyASCIILineEnd_DEFAULT)> _
        <Category(Cat3_ASCII)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <HelpTopic("312")> _
        Public Property ASCIILineEnd() As eASCIISeparator
            Get
                Return Me.MyASCIILineEnd
            End Get
            Set(ByVal Value As eASCIISeparator)
                Me.MyASCIILineEnd = Value
            End Set
        End Property

        Private Const MyASCIIDecimalSeparator_DEFAULT As eASCIISeparator = eASCIISeparator.Dot
        Private MyASCIIDecimalSeparator As eASCIISeparator = MyASCIIDecimalSeparator_DEFAULT

        <DisplayName("f) Decimal separator")> _
        <Description("Defines the character that separates the integral and fractional part of each I and Q sample.")> _
        <EnumDefaultValue(MyASCIIDecimalSeparator_DEFAULT)> _
        <Category(Cat3_ASCII)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <HelpTopic("313")> _
        Public Property ASCIIDecimalSeparator() As eASCIISeparator
            Get
                Return Me.MyASCIIDecimalSeparator
            End Get
            Set(ByVal Value As eASCIISeparator)
                Me.MyASCIIDecimalSeparator = Value
            End Set
        End Property

#End Region

#Region "Matlab"

        ''' <summary>
        ''' Besides naming the Matlab variable, this value is the base name that
        ''' SetDefaultFileNameInSamePath gives the file.
        ''' </summary>
        Private MyMatlab_SignalName As String = "Signal"
        <DisplayName("a) Signal name")> _
        <Description("Sets the name of the variable to store or read from if you use a Matlab file.")> _
        <Category(Cat4_Matlab)> _
        <HelpTopic("315")> _
        Public Property Matlab_SignalName() As String
            Get
                Return Me.MyMatlab_SignalName
            End Get
            Set(ByVal Value As String)
                Me.MyMatlab_SignalName = Value
            End Set
        End Property

        Private Const MyMatlab_FileFormat_DEFAULT As eMatlabFileVersion = eMatlabFileVersion.Current
        Private MyMatlab_FileFormat As eMatlabFileVersion = MyMatlab_FileFormat_DEFAULT
        <DisplayName("b) Matlab format")> _
        <Description("Sets the version for *.mat files when saving a signal in Matlab format.")> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <EnumDefaultValue(MyMatlab_FileFormat_DEFAULT)> _
        <Category(Cat4_Matlab)> _
        <HelpTopic("316")> _
        Public Property Matlab_FileFormat As eMatlabFileVersion
            Get
                Return Me.MyMatlab_FileFormat
            End Get
            Set(value As eMatlabFileVersion)
                MyMatlab_FileFormat = value
            End Set
        End Property

        Private Const MyMatlabDataDirection_DEFAULT As eASCIIDataDirection = eASCIIDataDirection.SampleIndexLeftToRight
        Private MyMatlabDataDirection As eASCIIDataDirection = MyMatlabDataDirection_DEFAULT

        ''' <summary>
        ''' Uses the ASCII direction enum but has its own field, so Matlab and ASCII files can use
        ''' different orientations.
        ''' </summary>
        <DisplayName("c) Main data direction (M format only)")> _
        <Description("Defines the orientation of the data (row or column).")> _
        <EnumDefaultValue(MyMatlabDataDirection_DEFAULT)> _
        <Category(Cat4_Matlab)> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <HelpTopic("308")> _
        Public Property MatlabDataDirection As eASCIIDataDirection
            Get
                Return Me.MyMatlabDataDirection
            End Get
            Set(value As eASCIIDataDirection)
                Me.MyMatlabDataDirection = value
            End Set
        End Property

#End Region

#Region "Special values"

        Private Const MyIgnoreStart_DEFAULT As Integer = 0
        Private MyIgnoreStart As Integer = MyIgnoreStart_DEFAULT

        ''' <summary>
        ''' Counted in samples; the setter stores any Integer, including negative ones, without
        ''' checking.
        ''' </summary>
        <DisplayName("a) Ignore first")> _
        <Description("Ignores the first N samples when reading data from a file.")> _
        <TypeConverter(GetType(IntegerPropertyConverter_Samples))> _
        <DefaultValue(MyIgnoreStart_DEFAULT)> _
        <HelpTopic("319")> _
        <Category(Cat5_Special)> _
        Public Property IgnoreStart As Integer
            Get
                Return Me.MyIgnoreStart
            End Get
            Set(value As Integer)
                Me.MyIgnoreStart = value
            End Set
        End Property

        Private Const MyValuesToRead_DEFAULT As Integer = -1
        ''' <summary>
        ''' The default -1 lies outside any real sample count, and as with IgnoreStart the setter
        ''' stores any Integer unchecked.
        ''' </summary>
        Private MyValuesToRead As Integer = MyValuesToRead_DEFAULT

        <DisplayName("b) Read only")> _
        <Description("Read only N samples when reading data from a file.")> _
        <TypeConverter(GetType(IntegerPropertyConverter_Samples))> _
        <DefaultValue(MyValuesToRead_DEFAULT)> _
        <HelpTopic("320")> _
        <Category(Cat5_Special)> _
        Public Property ValuesToRead As Integer
            Get
                Return Me.MyValuesToRead
            End Get
            Set(value As Integer)
                Me.MyValuesToRead = value
            End Set
        End Property

        Private Const MyRemoveDC_DEFAULT As Boolean = False
        Private MyRemoveDC As Boolean = MyRemoveDC_DEFAULT

        <DisplayName("c) Remove DC")> _
        <Description("Remove the DC component from the read I/Q data by calculating the mean I and Q value and removing the complex offset.")> _
        <DefaultValue(MyRemoveDC_DEFAULT)> _
        <TypeConverter(GetType(BooleanPropertyConverter_YesNo))> _
        <HelpTopic("321")> _
        <Category(Cat5_Special)> _
        Public Property RemoveDC As Boolean
            Get
                Return Me.MyRemoveDC
            End Get
            Set(value As Boolean)
                Me.MyRemoveDC = value
            End Set
        End Property

        Private Const MySignalName_DEFAULT As eFSxResultNames = eFSxResultNames.MeasSignal
        Private MySignalName As eFSxResultNames = MySignalName_DEFAULT

        ''' <summary>
        ''' Separate from Matlab_SignalName: this one picks which named result to take from an
        ''' exported file, not a Matlab variable.
        ''' </summary>
        <DisplayName("d) Signal name")> _
        <Description("Name of the signal when reading data exported from Fabrikam FSV-K70.")> _
        <TypeConverter(GetType(EnumDesciptionConverter))> _
        <HelpTopic("322")> _
        <EnumDefaultValue(MySignalName_DEFAULT)> _
        <Category(Cat5_Special)> _
        Public Property SignalName As eFSxResultNames
            Get
                Return Me.MySignalName
            End Get
            Set(value As eFSxResultNames)
                Me.MySignalName = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' MemberwiseClone copies every field; because all fields are value types or immutable
        ''' strings, the copy can be changed without affecting the original. The IQFileType setter
        ''' does not run, so the shared dialog filter stays as it was.
        ''' </summary>
        Public Function CreateCopy() As cFormatDescription

            Return CType(Me.MemberwiseClone, cFormatDescription)

        End Function

        ''' <summary>
        ''' Builds a complex I/Q preset through the setters, so IQFileType also resets the shared
        ''' dialog filter to Binary_1File; ASCII, Matlab and the unset special values keep their
        ''' field defaults. The 1! literal is a Single widened to the Double 1.0.
        ''' </summary>
        Public Shared Function GetDefaultFormat_IQ() As cFormatDescription

            Dim result As New cFormatDescription

            With result
                .DataFormat = eDataFormat.Complex_IQ
                .BinaryDataType = eBinaryDataType.Float_32Bit
                .IQFileType = eIQFileTypes.Binary_1File
                .ByteOrder = eByteOrder.IntelOrder
                .IQDataOrder = eIQDataOrder.DataOrderIQIQIQ
                .RemoveDC = False
                .FixedPointScaling = 1!
                .SignalName = eFSxResultNames.MeasSignal
            End With

            Return result

        End Function

        ''' <summary>
        ''' Same as the I/Q preset except for scalar data and IIIQQQ order; since DescribeAsString
        ''' lists only DataFormat for non-complex data, this preset's summary is that one entry.
        ''' </summary>
        Public Shared Function GetDefaultFormat_Trace32Bit() As cFormatDescription

            Dim result As New cFormatDescription

            With result
                .DataFormat = eDataFormat.Scalar
                .BinaryDataType = eBinaryDataType.Float_32Bit
                .IQFileType = eIQFileTypes.Binary_1File
                .ByteOrder = eByteOrder.IntelOrder
                .IQDataOrder = eIQDataOrder.DataOrderIIIQQQ
                .RemoveDC = False
                .FixedPointScaling = 1!
                .SignalName = eFSxResultNames.MeasSignal
            End With

            Return result

        End Function

        ''' <summary>
        ''' Keeps the directory of the current file name and replaces the name with
        ''' Matlab_SignalName plus the extension for the current IQFileType, e.g. C:\data\old.bin
        ''' becomes C:\data\Signal with a dot and that type's extension. Any exception is caught and
        ''' ignored; as the assignment is the last step, FileName then keeps its old value.
        ''' </summary>
        Public Sub SetDefaultFileNameInSamePath()

            Try

                Dim Pfad As String = System.IO.Path.GetDirectoryName(Me.FileName)
                Me.FileName = Pfad & "\" & Me.Matlab_SignalName & "." & IQFileTypeServices.GetExtension(Me.IQFileType)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Lets a description be used wherever a String is expected, e.g. assigned to a String
        ''' variable, giving the DescribeAsString summary.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal X As cFormatDescription) As String
            Return X.DescribeAsString
        End Operator

        ''' <summary>
        ''' Builds the summary from enum descriptions joined by " ; ". Complex I/Q data lists the
        ''' file type, then the binary fields for either binary type or the ASCII fields for
        ''' ASCII_1File; any other file type lists only itself. Other data formats give just the
        ''' DataFormat description. A default instance yields four parts: file type, data type, data
        ''' order and byte order.
        ''' </summary>
        Public Function DescribeAsString() As String

            Dim All As New List(Of String)

            Select Case Me.DataFormat
                Case eDataFormat.Complex_IQ
                    All.Add(GetEnumDescription(Me.IQFileType))
                    Select Case Me.IQFileType
                        Case eIQFileTypes.Binary_1File, eIQFileTypes.Binary_2Files
                            All.Add(GetEnumDescription(Me.BinaryDataType))
                            All.Add(GetEnumDescription(Me.IQDataOrder))
                            All.Add(GetEnumDescription(Me.ByteOrder))
                        Case eIQFileTypes.ASCII_1File
                            All.Add(GetEnumDescription(Me.ASCIIDataDirection))
                            All.Add(GetEnumDescription(Me.ASCIIIQDataOrder))
                            All.Add(GetEnumDescription(Me.ASCIIIQ1stValue))

                            ' The decimal separator comes before the sample and row separators
                            ' here, unlike the order in the grid.
                            All.Add(GetEnumDescription(Me.ASCIIDecimalSeparator))
                            All.Add(GetEnumDescription(Me.ASCIISampleSeparator))
                            All.Add(GetEnumDescription(Me.ASCIILineEnd))
                        Case Else

                    End Select
                Case Else
                    All.Add(GetEnumDescription(Me.DataFormat))
            End Select

            Return Join(All.ToArray, " ; ")

        End Function

#End Region

    End Class

    ''' <summary>
    ''' A file-name editor whose dialog filter lives in Shared fields, so the instance the grid
    ''' creates sees the type that cFormatDescription.IQFileType last set.
    ''' </summary>
    <System.Serializable()> _
    Public Class cSingleFileSelector
        Inherits System.Windows.Forms.Design.FileNameEditor

        ''' <summary>
        ''' Matches all files until IQFileType is first set, even though MyIQFileType already starts
        ''' as Binary_1File.
        ''' </summary>
        Private Shared UsedFilter As String = "all files (*.*)|*.*"
        Private Shared MyIQFileType As eIQFileTypes = eIQFileTypes.Binary_1File
        Public Shared Property IQFileType() As eIQFileTypes
            Get
                Return MyIQFileType
            End Get
            Set(ByVal value As eIQFileTypes)
                MyIQFileType = value
                UsedFilter = IQFileTypeServices.GetFileFilter(value)
            End Set
        End Property
        ''' <summary>
        ''' The base setup runs first so the settings below override it; CheckFileExists False
        ''' allows naming a file that does not exist yet, e.g. for saving, while its folder must
        ''' exist.
        ''' </summary>
        Protected Overrides Sub InitializeDialog(ByVal FileDialog As System.Windows.Forms.OpenFileDialog)

            MyBase.InitializeDialog(FileDialog)

            With FileDialog
                .Title = "Please select file name and type to use."
                .CheckFileExists = False
                .CheckPathExists = True
                .ReadOnlyChecked = False
                .Filter = UsedFilter
            End With

        End Sub

    End Class

    ''' <summary>
    ''' Shows a cFormatDescription as one line of text in the grid and turns typed text back into a
    ''' description.
    ''' </summary>
    Public Class sFormatDescription_TypeConverter
        Inherits TypeConverter

        ''' <summary>
        ''' Holds the type passed to the constructor.
        ''' </summary>
        Protected myVal As Type
        ' Constructor to set my variables if needed
        Public Sub New(ByVal type As Type)
            ' Set my private variable 
            myVal = type
        End Sub

        ''' <summary>
        ''' False keeps the description a single line in the grid rather than a node that expands
        ''' into its settings.
        ''' </summary>
        Public Overloads Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return (False)
        End Function

        Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then
                Return (True)
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            If destinationType Is GetType(String) Then
                Return (True)
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        ''' <summary>
        ''' Any string yields a new default description and the text itself is discarded, so typing
        ''' into the grid cell resets every setting to its default; other source types go to the
        ''' base, which throws NotSupportedException for them.
        ''' </summary>
        Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If value.GetType Is GetType(String) Then
                Return New cFormatDescription
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        ''' <summary>
        ''' Text shown in the grid cell is the DescribeAsString summary; other destination types go
        ''' to the base converter.
        ''' </summary>
        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) Then
                Dim X As cFormatDescription = CType(value, cFormatDescription)
                Return X.DescribeAsString
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class

    ''' <summary>
    ''' Edits a cFormatDescription in the modal frmFormatDescriptionStructure form; Modal makes the
    ''' grid show a button that opens it.
    ''' </summary>
    Public Class FormatDescriptionEditor
        Inherits UITypeEditor

        ' Items required for the UITypeEditor
        ' Indicates whether the UITypeEditor supports this context. 
        'Provides an editor for viewing or editing format specific to the given editor value, 
        ' Is responsible for displaying the button that is visible to the user. 

        ' Indicate which type of editor you want to display
        Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

            ' Shows an ellipses button in the properties grid
            Return System.Drawing.Design.UITypeEditorEditStyle.Modal

        End Function

        ' Displays the UI for value selection
        Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal ValueToEdit As Object) As Object

            ' Declare an editor service
            Dim editorService As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

            ' Create an instance of my UI tabbed form
            Dim myPropertyUI As New frmFormatDescriptionStructure

            ' Pass the value to the dialog as the default.
            myPropertyUI.FormatDescription = CType(ValueToEdit, cFormatDescription)

            ' Process the new value
            Dim newValue As DialogResult = editorService.ShowDialog(myPropertyUI)
            ' ShowDialog blocks until the form closes, and its result then decides whether the
            ' form's FormatDescription or the unchanged input value is returned.
            myPropertyUI.Dispose()

            ' If the user clicked "OK" (selected choice)
            If newValue = DialogResult.OK Then

                ' Return the new value
                Return myPropertyUI.FormatDescription

            Else

                ' Return the previous selection since cancel was clicked or alt+F4
                Return ValueToEdit

            End If

        End Function

    End Class
End Namespace
#End Region
