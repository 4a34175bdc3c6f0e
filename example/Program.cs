/*
 * Brings up the CAN module at 125000 baud, sends one frame in mode 0 and one in mode 1, prints
 * every frame that can be read back, then prints status and the reply to an ASCII command.
 */
using System;
using System.Text;
using I87KCANnet_PAC;

I87KCAN.I87KCANInit(125000, 0x03, 0x1C, 0, -1, 1, 16);
byte[] data = { 0x11, 0x22, 0x33, 0x44, 0x55, 0x66, 0x77, 0x88 };
I87KCAN.SendCANMsg(0, 0x123, 0, 8, data);
I87KCAN.SendCANMsg(1, 0x1ABCDEF, 0, 2, data);
var received = new byte[8];
// Reading stops at the first non-zero return code, and only the reported length of each frame is
// printed as hex.
while (I87KCAN.GetCANMsg(out var mode, out var id, out var rtr, out var len, received) == 0)
    Console.WriteLine($"Mode {mode} ID 0x{id:X} RTR {rtr} Data {Convert.ToHexString(received, 0, len)}");
I87KCAN.GetStatus(out var canReg, out var overflow);
Console.WriteLine($"CANReg {canReg} Overflow {overflow}");
var reply = new byte[64];
I87KCAN.SendRecCmdStr(Encoding.ASCII.GetBytes("$01M\0"), reply);
Console.WriteLine("Reply " + Encoding.ASCII.GetString(reply).TrimEnd('\0'));
