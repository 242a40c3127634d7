' Drives Program.Main as a user would, against stubs/device.py.
Public Class ProgramTests

    ''' <summary>
    ''' The lines are joined with LF to feed Main's ReadLine until input ends, and the output is
    ''' split back into lines without empty entries.
    ''' </summary>
    Private Shared Function Run(ByVal ParamArray lines As String()) As String()
        Dim output As New IO.StringWriter()
        Console.SetIn(New IO.StringReader(String.Join(vbLf, lines)))
        Console.SetOut(output)
        Example_VBNET.Program.Main()
        Return output.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Sub TcpWritesAndReadsBackARegister()
        ' Register 5 is written with 2A, then read back as byte count 02 followed by 00 2A.
        Assert.Equal({"1 6 00 05 00 2A", "1 3 02 00 2A"}, Run("tcp 1 127.0.0.1", "send 1 6 00 05 00 2A", "send 1 3 00 05 00 01", "close"))
    End Sub

    <Fact>
    Sub SerialAsciiReadsRegisters()
        Assert.Equal({"1 3 04 00 00 00 00"}, Run("serial 9 115200 7 E 1 1", "send 1 3 00 00 00 02", "close"))
    End Sub

    <Fact>
    Sub ErrorsArePrintedAndTheNextLineRuns()
        ' The first line fails on Short overflow, and each later line still runs and prints its
        ' own error code.
        Assert.Equal({"Arithmetic operation resulted in an overflow.", "serial error 2", "socket error 111"}, Run("tcp 99999 127.0.0.1", "serial 2 9600 8 N 1 2", "tcp 1 127.0.0.2"))
    End Sub

End Class
