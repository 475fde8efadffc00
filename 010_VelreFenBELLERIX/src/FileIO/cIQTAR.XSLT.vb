Namespace FileIO

Partial Public Class cIQTAR

  ''' <summary>
  ''' Stylesheet stored in every IQ-TAR file as entry IQTARConstants.XSLTFileName. The XML
  ''' description points a web browser at it (xml-stylesheet line), which then shows the header
  ''' values and the channel list as HTML. It is a constant, so each call gives the same bytes.
  ''' </summary>
  Private Const XSLTContent As String = _
    "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & _
    "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" & vbLf & _
    "  <xsl:output method=""html"" encoding=""UTF-8""/>" & vbLf & _
    "  <xsl:template match=""/*"">" & vbLf & _
    "    <html>" & vbLf & _
    "      <head><title>I/Q data: <xsl:value-of select=""Name""/></title></head>" & vbLf & _
    "      <body>" & vbLf & _
    "        <h1>I/Q data: <xsl:value-of select=""Name""/></h1>" & vbLf & _
    "        <table border=""1"">" & vbLf & _
    "          <tr><td>Comment</td><td><xsl:value-of select=""Comment""/></td></tr>" & vbLf & _
    "          <tr><td>Date and time</td><td><xsl:value-of select=""DateTime""/></td></tr>" & vbLf & _
    "          <tr><td>Samples</td><td><xsl:value-of select=""Samples""/></td></tr>" & vbLf & _
    "          <tr><td>Clock</td><td><xsl:value-of select=""Clock""/>&#160;<xsl:value-of select=""Clock/@unit""/></td></tr>" & vbLf & _
    "          <tr><td>Format</td><td><xsl:value-of select=""Format""/></td></tr>" & vbLf & _
    "          <tr><td>Data type</td><td><xsl:value-of select=""DataType""/></td></tr>" & vbLf & _
    "          <tr><td>Scaling factor</td><td><xsl:value-of select=""ScalingFactor""/>&#160;<xsl:value-of select=""ScalingFactor/@unit""/></td></tr>" & vbLf & _
    "          <tr><td>Number of channels</td><td><xsl:value-of select=""NumberOfChannels""/></td></tr>" & vbLf & _
    "          <tr><td>Data file</td><td><xsl:value-of select=""DataFilename""/></td></tr>" & vbLf & _
    "          <xsl:if test=""UserData""><tr><td>User data</td><td><xsl:value-of select=""UserData""/></td></tr></xsl:if>" & vbLf & _
    "        </table>" & vbLf & _
    "        <h2>Channels</h2>" & vbLf & _
    "        <ol>" & vbLf & _
    "          <xsl:for-each select=""PreviewData/ArrayOfChannel/Channel"">" & vbLf & _
    "            <li><xsl:value-of select=""Name""/><xsl:if test=""Comment""> (<xsl:value-of select=""Comment""/>)</xsl:if></li>" & vbLf & _
    "          </xsl:for-each>" & vbLf & _
    "        </ol>" & vbLf & _
    "      </body>" & vbLf & _
    "    </html>" & vbLf & _
    "  </xsl:template>" & vbLf & _
    "</xsl:stylesheet>" & vbLf

  ''' <summary>
  ''' Shared and stateless, so it can be called without an instance. Each call encodes the constant
  ''' again and returns a new array, so a caller that changes the returned bytes does not change
  ''' what later calls return. The text uses LF line endings only and has no carriage returns, so
  ''' the entry's bytes are the same on every platform that writes it.
  ''' </summary>
  Private Shared Function GetXSLT() As Byte()
    ' Encoding.UTF8.GetBytes adds no byte order mark, so the entry starts directly with "<?xml"
    ' and matches the encoding="UTF-8" in its declaration. Every character in the text is ASCII,
    ' including the non-breaking space, which is written as the entity "&#160;", so each character
    ' gives exactly one byte.
    Return System.Text.Encoding.UTF8.GetBytes(XSLTContent)
  End Function

End Class

End Namespace
