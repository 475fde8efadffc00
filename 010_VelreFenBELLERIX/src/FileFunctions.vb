Imports File = System.IO.File

Namespace Utility
''' <summary>
''' Implements file functions not made available by Microsoft .NET Framework 3.5
''' </summary>
''' <remarks></remarks>
Public Class FileFunctions

  ''' <summary>
  ''' Splits a path and returns the elements in an array
  ''' </summary>
  ''' <param name="Path">Path to split</param>
  ''' <returns>The elements contained in Path</returns>
  ''' <remarks></remarks>
  Public Shared Function PathElements(ByRef Path As String) As String()
    ' Splits only on DirectorySeparatorChar, so forward slashes stay inside elements.
    Return StringOp.Manipulation.SplitFast(Path, IO.Path.DirectorySeparatorChar)
  End Function

  ''' <summary>
  ''' Join Path Elements
  ''' </summary>
  ''' <param name="Elements">Elements</param>
  ''' <returns>Associated Path</returns>
  ''' <remarks></remarks>
  Public Shared Function JoinElements(ByRef Elements() As String) As String
    ' Reverses PathElements; a Nothing array throws ArgumentNullException.
    Return String.Join(CStr(IO.Path.DirectorySeparatorChar), Elements)
  End Function

  ''' <summary>
  ''' Deletes File in every case
  ''' </summary>
  ''' <param name="File">File to process</param>
  ''' <returns>True, if successfull deleted</returns>
  ''' <remarks></remarks>
  Public Shared Function ForceDelete(ByVal File As String) As Boolean
    Try
      ' Clearing attributes first lets read-only files be deleted. A missing file makes
      ' SetAttributes throw, so the result is False.
      IO.File.SetAttributes(File, IO.FileAttributes.Normal)
      IO.File.Delete(File)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Copys a file forced
  ''' </summary>
  ''' <param name="Source">Source file</param>
  ''' <param name="Destination">Destination file</param>
  ''' <returns>True, if successfull copied</returns>
  ''' <remarks></remarks>
  Public Shared Function ForceCopy(ByVal Source As String, ByVal Destination As String) As Boolean
    Try
      ' The delete result is ignored, so a missing destination is fine. If the copy then fails,
      ' the old destination is already gone and False is returned.
      ForceDelete(Destination)
      IO.File.Copy(Source, Destination, True)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Hashes a file with MD5
  ''' </summary>
  ''' <param name="FileName">File to process</param>
  ''' <returns>Hash of the file as string</returns>
  ''' <remarks></remarks>
  Public Shared Function FileHash(ByVal FileName As String) As String
    Dim fs As IO.FileStream

    Dim hash As System.Security.Cryptography.HashAlgorithm = _
    System.Security.Cryptography.HashAlgorithm.Create("MD5")

    Try
      ' Any failure to open or read the file returns String.Empty, so an empty result means the
      ' file could not be hashed.
      fs = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)

      Dim hashBytes() As Byte = hash.ComputeHash(fs)
      ' BitConverter gives uppercase hex pairs joined by "-", which is 47 characters for the
      ' 16-byte MD5.
      Dim strHashData As String = System.BitConverter.ToString(hashBytes)

      fs.Close()
      Return strHashData
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Hashes binary content with MD5
  ''' </summary>
  ''' <param name="FileContent">File content to use</param>
  ''' <returns>Hash of the content as string</returns>
  ''' <remarks></remarks>
  Public Shared Function FileHash(ByRef FileContent() As Byte) As String
    Dim hash As System.Security.Cryptography.HashAlgorithm = _
    System.Security.Cryptography.HashAlgorithm.Create("MD5")

    Try
      ' Nothing content throws inside the Try and yields String.Empty.
      Dim hashBytes() As Byte = hash.ComputeHash(FileContent)
      Dim strHashData As String = System.BitConverter.ToString(hashBytes)

      Return strHashData
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Hashes a file with MD5
  ''' </summary>
  ''' <param name="FileName">File to process</param>
  ''' <returns>Hash of the file as string. No separators, all characters are lowercase</returns>
  ''' <remarks></remarks>
  Public Shared Function FileHashCompact(ByVal FileName As String) As String
    ' Gives 32 lowercase hex digits, while an error still yields String.Empty.
    Return FileHash(FileName).Replace("-", String.Empty).ToLower
  End Function

  ''' <summary>
  ''' Hashes binary content with MD5
  ''' </summary>
  ''' <param name="FileContent">File content to use</param>
  ''' <returns>Hash of the file as string. No separators, all characters are lowercase</returns>
  ''' <remarks></remarks>
  Public Shared Function FileHashCompact(ByRef FileContent() As Byte) As String
    Return FileHash(FileContent).Replace("-", String.Empty).ToLower
  End Function
End Class
End Namespace
