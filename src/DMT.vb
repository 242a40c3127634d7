''' <summary>
''' Each entry point is bound by name in DMT.dll when it is first called, so the DLL must be
''' findable at that moment, not at startup. Every Short argument is 16-bit, so a value outside
''' -32768 to 32767 fails conversion before the native call is made.
''' </summary>
Module DMT

    ' ************************************************************************
    ' Define two functions OpenModbusSerial and CloseSerial
    Declare Function OpenModbusSerial Lib "DMT.dll" (ByVal conn_num As Short, ByVal baud_rate As Integer, ByVal data_len As Short, ByVal parity As Char, ByVal stopbits As Short, ByVal modbus_mode As Short) As Short
    Declare Sub CloseSerial Lib "DMT.dll" (ByVal comport_num As Short)
    ' ************************************************************************
    ' Define two functions OpenModbusTCPSocket and CloseSocket
    Declare Function OpenModbusTCPSocket Lib "DMT.dll" (ByVal conn_num As Short, ByVal IPAddr As UInteger) As Short
    Declare Sub CloseSocket Lib "DMT.dll" (ByVal conn_num As Short)
    ' ************************************************************************
    ' Sending request
    Declare Function RequestData Lib "DMT.dll" (ByVal comm_type As Short, ByVal conn_num As Short, ByVal station_addr As Short, ByVal func_code As Short, ByVal txbuf As Byte(), ByVal datalen As Short) As Short

    ' Waiting for and reading response.
    Declare Function ResponseData Lib "DMT.dll" (ByVal comm_type As Short, ByVal conn_num As Short, ByRef station_addr As Short, ByRef func_code As Short, ByRef rxbuf As Byte) As Short

    'To get the last error received from serial port
    Declare Function GetLastSerialErr Lib "DMT.dll" () As Integer

    'To reset the serial error variable
    Declare Sub ResetSerialErr Lib "DMT.dll" ()

    'To get the last error received from socket
    Declare Function GetLastSocketErr Lib "DMT.dll" () As Integer

    'To reset the socket error variable
    Declare Sub ResetSocketErr Lib "DMT.dll" ()

    'To see if there is any data to be read from particular port / socket
    Declare Function ReadSelect Lib "DMT.dll" (ByVal conn_num As Short, ByVal time_ms As Short) As Short
    ' ************************************************************************


End Module
