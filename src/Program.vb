' Console front end for the calls of DMT.dll: one command a line, on the connection opened last.
Module Program

    ''' <summary>
    ''' Both fields persist across input lines, so send and close act on the connection opened last,
    ''' and comm_type also picks which error getter Check uses and which close call runs.
    ''' </summary>
    Dim comm_type, conn_num As Short ' comm_type: 0 serial, 1 TCP

    Sub Main()
        ' Reading stops when ReadLine returns Nothing at the end of input; an exception from any
        ' line, such as a missing argument or a bad hex byte, is printed and the next line is
        ' still read.
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Try
                Run(line.Split(" "c))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            line = Console.ReadLine()
        Loop
    End Sub

    Sub Run(ByVal args As String())
        Select Case args(0)
            Case "serial"
                comm_type = 0
                ' The string is converted implicitly to Short, so a value such as 99999 throws an
                ' overflow before any DLL call.
                conn_num = args(1)
                Check(OpenModbusSerial(conn_num, args(2), args(3), args(4), args(5), args(6)))
            Case "tcp"
                comm_type = 1
                conn_num = args(1)
                ' BitConverter reads the four network-order address bytes in machine byte order.
                Check(OpenModbusTCPSocket(conn_num, BitConverter.ToUInt32(Net.IPAddress.Parse(args(2)).GetAddressBytes(), 0)))
            Case "send"
                ' Every argument after station and function code is one hex byte, so "00 05 00 2A"
                ' becomes {0, 5, 0, 42}.
                Dim txbuf As Byte() = args.Skip(3).Select(Function(s) Convert.ToByte(s, 16)).ToArray()
                Dim station_addr, func_code As Short, rxbuf(255) As Byte
                If Check(RequestData(comm_type, conn_num, args(1), args(2), txbuf, txbuf.Length)) < 0 Then Return
                Dim ready As Short = Check(ReadSelect(conn_num, 1000))
                If ready = 0 Then Console.WriteLine("no response")
                ' Only a positive ready value goes on to read the response; negative values were
                ' already reported by Check.
                If ready <= 0 Then Return
                Dim datalen As Short = Check(ResponseData(comm_type, conn_num, station_addr, func_code, rxbuf(0)))
                ' The returned count sets how many rxbuf bytes are printed, giving lines such as
                ' "1 3 02 00 2A".
                If datalen >= 0 Then Console.WriteLine(station_addr & " " & func_code & " " & BitConverter.ToString(rxbuf, 0, datalen).Replace("-", " "))
            Case "close"
                ' Close results do not pass through Check, so their failures print nothing.
                If comm_type = 0 Then CloseSerial(conn_num) Else CloseSocket(conn_num)
        End Select
    End Sub

    ''' <summary>
    ''' The result is returned unchanged so callers can test its sign after the error has been
    ''' printed and reset.
    ''' </summary>
    Function Check(ByVal result As Short) As Short
        If result < 0 AndAlso comm_type = 0 Then
            Console.WriteLine("serial error " & GetLastSerialErr())
            ResetSerialErr()
        ElseIf result < 0 Then
            Console.WriteLine("socket error " & GetLastSocketErr())
            ResetSocketErr()
        End If
        Return result
    End Function

End Module
