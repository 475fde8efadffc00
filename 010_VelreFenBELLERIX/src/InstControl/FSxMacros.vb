Imports VelreFen.BELLERIX.InstControl

Namespace InstControl
  ''' <summary>
  ''' Sequences of commands sent to an instrument as one step, built from the InstCommand string
  ''' helpers.
  ''' </summary>
  Public Class FSxMacros
    ' --------------------------------------------------------------------------------
    ' Do a basic configuration of the instrument, as all setups require (should require)
    ' --------------------------------------------------------------------------------
    Public Shared Sub BasicConfigurations(ByRef Instrument As cVIF, ByVal RefExternal As Boolean)
      With Instrument
        ' reset, making sure that any pending operation has been completed.
        .WriteString("*RST", cVIF.eVIFSyncMethod.WAI)

        ' make sure that required bits in the Status-Reg. model are set that they show up in ESR
        .ESRConfig(cVIF.eESR.OperationComplete Or cVIF.eESR.QueryError _
        Or cVIF.eESR.DeviceDependantError Or cVIF.eESR.ExecutionError Or cVIF.eESR.CommandError)
        ' setting the bus-terminator, which is okay with most analyzer models
        .WriteString("SYST:COMM:GPIB:RTER EOI")

        ' now we can set any other settings that might be required
        .WriteString(InstCommand.FSx.Sweeping(False)) ' single sweep by default
        ' These settings come after the reset, since *RST would put each of them back to its
        ' default.
        .WriteString(InstCommand.FSx.DataFormat(InstCommand.FSx.eDataFormat.REAL32))
        .WriteString(InstCommand.FSx.RefFreq(RefExternal))
        .WriteString(InstCommand.FSx.DisplayUpdate(False))
      End With
    End Sub

  End Class
End Namespace
