/*
 * Declares static P/Invoke entry points into the native I87KCAN_PAC.dll, each binding by its own
 * name to an export of that library and returning a short status whose meaning is defined
 * natively. The class holds no state and enforces no call order.
 */
using System.Runtime.InteropServices;

namespace I87KCANnet_PAC
{
    public class I87KCAN
    {
        [DllImport("I87KCAN_PAC.dll")]
        public static extern short I87KCANConfig(byte Ack, byte BufferSize);

        /// <summary>
        /// The out parameters are assigned from what the native function writes back.
        /// </summary>
        [DllImport("I87KCAN_PAC.dll")]
        public static extern short GetI87KCANConfig(out byte Ack, out byte BufferSize);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short SetCANBaud(int Baud, byte BT0, byte BT1);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short GetCANBaud(out int Baud, out byte BT0, out byte BT1);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short SetCANMask(int AccCode, int AccMask);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short GetCANMask(out int AccCode, out int AccMask);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short ClearStatus();

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short GetStatus(out byte CANReg, out byte OverflowFlag);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short ResetI87KCAN();

        /// <summary>
        /// Takes in one call the same values that SetCANBaud, SetCANMask and I87KCANConfig take
        /// separately.
        /// </summary>
        [DllImport("I87KCAN_PAC.dll")]
        public static extern short I87KCANInit(
            int CANBaud, byte BT0, byte BT1,
            int CAN_AccCode, int CAN_Mask,
            byte Ack, byte BufferSize
            );

        /// <summary>
        /// Data is passed with no length argument, so the caller must allocate an array large
        /// enough for what the native side writes, which is copied back after the call.
        /// </summary>
        [DllImport("I87KCAN_PAC.dll")]
        public static extern short GetCANMsg(out byte Mode, out int MsgID, out byte RTR,out byte DataLen, [Out] byte[] Data);
    
        /// <summary>
        /// With [In, Out] the array goes to native code and is copied back, so the caller's Data
        /// may change.
        /// </summary>
        [DllImport("I87KCAN_PAC.dll")]
        public static extern short SendCANMsg(byte Mode, int MsgID, byte RTR, byte DataLen, [In, Out] byte[] Data);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short SendCmdStr(byte HintChar, [In, Out] byte[] SendString);

        [DllImport("I87KCAN_PAC.dll")]
        public static extern short SendCmdBufn(byte HintChar, [In, Out] byte[] TempBuf, int CharNum);

        /// <summary>
        /// Neither buffer carries a length, so RecBuf must be allocated by the caller beforehand.
        /// </summary>
        [DllImport("I87KCAN_PAC.dll")]
        public static extern short SendRecCmdStr([In, Out] byte[] CmdStr, [Out] byte[] RecBuf);

    }
}
