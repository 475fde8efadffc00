' Turns a chosen burst or spectrum measurement mode into the SCPI string that configures the
' analyzer for it. MeasMode is a stateless lookup; the Description texts only label the modes.
Imports System.ComponentModel

Namespace InstCommand
  Public Class FSx_K5 : Inherits cShortCutServices

    Public Enum eMeasMode
      <Description("PvT, Full")> PvT_Full
      <Description("PvT, Rise")> PvT_Rising
      <Description("PvT, Fall")> PvT_Falling
      <Description("PvT, Top HighRes")> PvT_Top
      <Description("Phase & Frequency Error")> Mod_PhaseFreqError
      <Description("EVM")> Mod_ModAcc
      <Description("Modulation Spectrum - Graph")> Spec_Mod_Graph
      <Description("Modulation Spectrum - List")> Spec_Mod_List
      <Description("Transient Spectrum - Graph")> Spec_Trans_Graph
      <Description("Transient Spectrum - List")> Spec_Trans_List
    End Enum

    Public Shared Function MeasMode(ByVal Mode As eMeasMode) As String
      Select Case Mode
        ' Power-versus-time modes chain two commands: the first starts the burst power measurement
        ' and the second selects the burst section. The colon after the semicolon restarts at the
        ' command-tree root.
        Case eMeasMode.PvT_Full : Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL FULL"
        Case eMeasMode.PvT_Rising : Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL RIS"
        Case eMeasMode.PvT_Falling : Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL FALL"
        Case eMeasMode.PvT_Top : Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL TOP"
        Case eMeasMode.Mod_ModAcc : Return "CONF:BURS:MACC:IMM"
        Case eMeasMode.Mod_PhaseFreqError : Return "CONF:BURS:PFER:IMM"
        Case eMeasMode.Spec_Mod_Graph : Return "CONF:SPEC:MOD:IMM"
        Case eMeasMode.Spec_Trans_Graph : Return "CONF:SPEC:SWIT:IMM"
      End Select

      ' Any mode without a matching case reaches this line, so the caller gets no command text.
      Return String.Empty
    End Function

  End Class
End Namespace
