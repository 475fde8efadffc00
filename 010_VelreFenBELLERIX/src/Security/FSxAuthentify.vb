Imports System.Text
Imports System.Security.Cryptography

Namespace Security
Public Class FSxAuthentify

    Private Const KeySize As Integer = 1024
    Private Const HashAlgorithm = "SHA1"

    Private RSA_DotNET As RSACryptoServiceProvider
    Private PKCS1Formater As RSAPKCS1SignatureDeformatter
    Private HashCalc_DotNet As SHA1CryptoServiceProvider
    Private Const ChallengeLength As Integer = 8
    Private Const ChallengeAlphabet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    Private CurrentChallenge As String

#Region "Constructors"
    Public Sub New()
        'This module checks the signed response of an FSx instrument
        'against the manufacturer's public key to verify that the
        'instrument has been authenticated.
        RSA_DotNET = New RSACryptoServiceProvider(KeySize) 'Initialize an RSACryptoServiceProvider class
        RSA_DotNET.FromXmlString(FSV_Key(False)) 'Init with the public key
        PKCS1Formater = New RSAPKCS1SignatureDeformatter(RSA_DotNET)
        PKCS1Formater.SetHashAlgorithm(HashAlgorithm)
        'Init the HashCalculator
        HashCalc_DotNet = New SHA1CryptoServiceProvider()
        CurrentChallenge = CreateChallenge()
    End Sub

    Private Shared Function CreateChallenge() As String
        Dim limit As Integer = 256 - (256 Mod ChallengeAlphabet.Length)
        Dim result As New StringBuilder(ChallengeLength)
        Dim buffer(0) As Byte
        Using rng As New RNGCryptoServiceProvider()
            While result.Length < ChallengeLength
                rng.GetBytes(buffer)
                If buffer(0) < limit Then
                    result.Append(ChallengeAlphabet(buffer(0) Mod ChallengeAlphabet.Length))
                End If
            End While
        End Using
        Return result.ToString()
    End Function
#End Region

#Region "Public functions"

    Public Function GetChallenge() As String
        Return CurrentChallenge
    End Function

    Public Function GetChallengeByteVector() As Byte()
        Return StringToByteVector(CurrentChallenge)
    End Function
    ''' <summary>
    ''' Convert a string to a byte vector
    ''' </summary>
    ''' <param name="Text">The string to convert</param>
    ''' <returns>a byte vector out of the ASCII characters</returns>
    Public Shared Function StringToByteVector(ByRef Text As String) As Byte()
        Dim aascii As New System.Text.ASCIIEncoding
        StringToByteVector = aascii.GetBytes(Text)
    End Function

    ''' <param name="FSxResponse">The response that was given by the FSx console.
    ''' The response string comprises the string "VALIDATION RESULT:" followed by a response
    '''  given as hexa decimal bytes as follows:
    '''  "C2 5D ... BC 71"
    ''' </param>
    ''' <returns>True, if the response was signed correctly, else false</returns>
    ''' <remarks>This function makes three steps:
    ''' First, it calculates a hash of the current challenge
    ''' Second, it extracts the bytes out of the received data string and builds a byte array
    ''' Third, it verifies the given data with the public key</remarks>
    Public Function VerifyResponse(ByVal FSxResponse As String) As Boolean
        'This function:
        'Calculates the SHA1 hash of the currentChallenge
        Dim hashCalculated As Byte()
        hashCalculated = HashCalc_DotNet.ComputeHash(GetChallengeByteVector())
        'Parses an incoming FSx signature response.
        Dim byteSignature() As Byte
        byteSignature = ParseFSxAnswer(FSxResponse)
        'Verifies with the public key.
        VerifyResponse = PKCS1Formater.VerifySignature(hashCalculated, byteSignature)
    End Function


    Public Function ParseFSxAnswer(ByVal FSxAnswer As String) As Byte()

        ' Format of data: "These are the bytes: 43 BE AF ..."
        ' Take all the values in the line and convert them to byte.
        ' The colon separates the text from the byte numbers
        Dim iPos As Integer = FSxAnswer.IndexOf(":")
        If iPos > -1 Then
            ' remove all text up to the colon and trim to remove leading whitespace
            FSxAnswer = FSxAnswer.Substring(iPos + 1).Trim()
            Dim bytes As List(Of Byte) = New List(Of Byte)
            ' Split the remaining string and convert each string to a byte.
            For Each s As String In FSxAnswer.Split(" "c)
                bytes.Add(CByte("&H" + s))
            Next
            ' get all the bytes as an array
            Return bytes.ToArray()
        End If
        ' no bytes found. return empty list
        Return New Byte() {}
    End Function


#End Region

#Region "Public Key Private Functions"
    ''' <summary>
    ''' Get the manufacturer's Public Key for Signature Verification
    ''' </summary>
    ''' <param name="IncludePrivateData">Only the internal tool "SiVerKey" uses this option!</param>
    ''' <returns>the RsaKeyValue in xml format as a string</returns>
    Public Shared Function FSV_Key(ByVal IncludePrivateData As Boolean) As String

        Dim RsaKeyValue As New StringBuilder
        RsaKeyValue.Append("<RSAKeyValue>")
        RsaKeyValue.Append("<Modulus>")
        RsaKeyValue.Append("wyGeNXSOEm8eYoXaFhgk0rIeLy08dcFJfFrqG5J4GH3FqIKIZ8F4/s8IfY")
        RsaKeyValue.Append("0u1ueDYCwuh+dkG//a3Xwy2G3BN6GS9UGFXiXS+WMtBAd22rUt2xI0XxnXr/L5")
        RsaKeyValue.Append("u0RuAnOdt3Bxc8qPLRpOS9TiOf57vJh4BvkrKm/gpt03Z+Oh580=")
        RsaKeyValue.Append("</Modulus>")
        RsaKeyValue.Append("<Exponent>")
        RsaKeyValue.Append("AQAB")
        RsaKeyValue.Append("</Exponent>")
        If IncludePrivateData Then
            RsaKeyValue.Append("<P>")
            RsaKeyValue.Append("PRIVATE_KEY_P_PLACEHOLDER")
            RsaKeyValue.Append("</P>")
            RsaKeyValue.Append("<Q>")
            RsaKeyValue.Append("PRIVATE_KEY_Q_PLACEHOLDER")
            RsaKeyValue.Append("</Q>")
            RsaKeyValue.Append("<DP>")
            RsaKeyValue.Append("PRIVATE_KEY_DP_PLACEHOLDER")
            RsaKeyValue.Append("</DP>")
            RsaKeyValue.Append("<DQ>")
            RsaKeyValue.Append("PRIVATE_KEY_DQ_PLACEHOLDER")
            RsaKeyValue.Append("</DQ>")
            RsaKeyValue.Append("<InverseQ>")
            RsaKeyValue.Append("PRIVATE_KEY_INVERSEQ_PLACEHOLDER")
            RsaKeyValue.Append("</InverseQ>")
            RsaKeyValue.Append("<D>")
            RsaKeyValue.Append("PRIVATE_KEY_D_PLACEHOLDER")
            RsaKeyValue.Append("</D>")
        End If
        RsaKeyValue.Append("</RSAKeyValue>")
        Return RsaKeyValue.ToString
    End Function
#End Region

End Class
End Namespace
