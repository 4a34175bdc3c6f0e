/* Stand-in for the I-87K CAN module and its driver I87KCAN_PAC.dll: no device is driven.
   It keeps the settings it is given, loops each sent message back into its receive buffer
   and answers a command with the command itself. 0 is success. */
#include <string.h>

typedef unsigned char u8;
typedef struct { u8 Mode; int MsgID; u8 RTR, DataLen, Data[8]; } Msg;

static u8 Ack, BufferSize, BT0, BT1, Overflow;
static int Baud, AccCode, AccMask, Count;
static Msg Received[255];

short I87KCANConfig(u8 ack, u8 size) { Ack = ack; BufferSize = size; return 0; }
short GetI87KCANConfig(u8 *ack, u8 *size) { *ack = Ack; *size = BufferSize; return 0; }
short SetCANBaud(int baud, u8 bt0, u8 bt1) { Baud = baud; BT0 = bt0; BT1 = bt1; return 0; }
short GetCANBaud(int *baud, u8 *bt0, u8 *bt1) { *baud = Baud; *bt0 = BT0; *bt1 = BT1; return 0; }
short SetCANMask(int code, int mask) { AccCode = code; AccMask = mask; return 0; }
short GetCANMask(int *code, int *mask) { *code = AccCode; *mask = AccMask; return 0; }
short ClearStatus(void) { Overflow = 0; return 0; }
short GetStatus(u8 *reg, u8 *overflow) { *reg = Count > 0; *overflow = Overflow; return 0; }
short ResetI87KCAN(void) { Count = 0; return ClearStatus(); }

short I87KCANInit(int baud, u8 bt0, u8 bt1, int code, int mask, u8 ack, u8 size)
{
    SetCANBaud(baud, bt0, bt1);
    SetCANMask(code, mask);
    return I87KCANConfig(ack, size);
}

short SendCANMsg(u8 mode, int id, u8 rtr, u8 len, const u8 *data)
{
    if (len > 8) return 1;
    if (Count >= BufferSize) { Overflow = 1; return 0; }
    Msg m = { mode, id, rtr, len };
    memcpy(m.Data, data, len);
    Received[Count++] = m;
    return 0;
}

short GetCANMsg(u8 *mode, int *id, u8 *rtr, u8 *len, u8 *data)
{
    if (!Count) return 2;
    Msg m = Received[0];
    memmove(Received, Received + 1, --Count * sizeof m);
    *mode = m.Mode; *id = m.MsgID; *rtr = m.RTR; *len = m.DataLen;
    memcpy(data, m.Data, m.DataLen);
    return 0;
}

short SendCmdStr(u8 hint, const char *cmd) { return *cmd ? 0 : 3; }
short SendCmdBufn(u8 hint, const u8 *buf, int count) { return count > 0 ? 0 : 3; }
short SendRecCmdStr(const char *cmd, char *reply) { return *cmd ? (strcpy(reply, cmd), 0) : 3; }
