Imports Xunit
Imports VelreFen.BELLERIX.InstControl

Public Class Bellerix_Inst_Tests
    <Fact> Public Sub J1_OpenConfigureClose()
        Dim vif As New cVIF
        Console.Error.WriteLine("LOC " & GetType(cVIF).Assembly.Location & " CWD " & Environment.CurrentDirectory)
        Assert.True(cVIF.VISAInstalled)
        Assert.True(vif.OpenDevice("TCPIP::analyzer.example::INSTR"))
        Assert.True(vif.IsOpen)
        Assert.True(vif.CloseDevice())
    End Sub
End Class
