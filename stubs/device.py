#!/usr/bin/python3
# Stand-in for a Modbus device, 100 holding registers from 0: TCP on 127.0.0.1:502, or ASCII
# (RTU when rtu follows) on the serial device given.
import sys
from pymodbus.datastore import ModbusSequentialDataBlock, ModbusServerContext, ModbusSlaveContext
from pymodbus.server import StartSerialServer, StartTcpServer
from pymodbus.transaction import ModbusAsciiFramer, ModbusRtuFramer

context = ModbusServerContext(ModbusSlaveContext(hr=ModbusSequentialDataBlock(0, [0] * 100), zero_mode=True))
if sys.argv[1:]:
    framer = ModbusRtuFramer if sys.argv[2:] == ["rtu"] else ModbusAsciiFramer
    StartSerialServer(context=context, port=sys.argv[1], framer=framer)
else:
    StartTcpServer(context=context, address=("127.0.0.1", 502))
