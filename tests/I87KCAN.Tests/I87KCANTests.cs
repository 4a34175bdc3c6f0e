/*
 * Tests of the static I87KCAN API: read-back of configuration, frame order, overflow status and
 * command calls.
 */
using System;
using System.Text;
using I87KCANnet_PAC;
using Xunit;

public class I87KCANTests
{
    /// <summary>
    /// xUnit builds a new instance for each test, so every test starts from a reset of the shared
    /// static state.
    /// </summary>
    public I87KCANTests() => I87KCAN.ResetI87KCAN();

    static string Settings()
    {
        I87KCAN.GetCANBaud(out var baud, out var bt0, out var bt1);
        I87KCAN.GetCANMask(out var code, out var mask);
        I87KCAN.GetI87KCANConfig(out var ack, out var size);
        return $"{baud} {bt0} {bt1} {code:X} {mask:X} {ack} {size}";
    }

    static string Received()
    {
        var data = new byte[8];
        var code = I87KCAN.GetCANMsg(out var mode, out var id, out var rtr, out var len, data);
        return $"{code} {mode} {id:X} {rtr} {Convert.ToHexString(data, 0, len)}";
    }

    static string Status()
    {
        I87KCAN.GetStatus(out var canReg, out var overflow);
        return $"{canReg} {overflow}";
    }

    [Fact]
    public void InitSetsBaudMaskAndConfig()
    {
        Assert.Equal(0, I87KCAN.I87KCANInit(250000, 1, 0x1C, 0x123, 0x7FF, 1, 16));
        // The format prints the second timing byte 0x1C as decimal 28, and the code and mask in
        // hex.
        Assert.Equal("250000 1 28 123 7FF 1 16", Settings());
    }

    [Fact]
    public void SettersAreReadBack()
    {
        I87KCAN.SetCANBaud(500000, 0, 0x1C);
        I87KCAN.SetCANMask(0x456, -1);
        I87KCAN.I87KCANConfig(0, 8);
        // A mask of -1 is shown by {mask:X} as FFFFFFFF.
        Assert.Equal("500000 0 28 456 FFFFFFFF 0 8", Settings());
    }

    [Fact]
    public void MessagesComeBackInOrder()
    {
        I87KCAN.I87KCANConfig(1, 16);
        I87KCAN.SendCANMsg(0, 0x123, 0, 3, new byte[] { 1, 2, 3 });
        I87KCAN.SendCANMsg(1, 0x1ABCDEF, 1, 1, new byte[] { 9 });
        Assert.Equal("0 0 123 0 010203", Received());
        Assert.Equal("0 1 1ABCDEF 1 09", Received());
        // Once both frames have been read, the return code is no longer 0.
        Assert.False(Received().StartsWith("0 "));
    }

    [Fact]
    public void FullBufferSetsOverflowUntilClearedOrReset()
    {
        I87KCAN.I87KCANConfig(1, 2);
        // Three frames go into a buffer sized 2, so the status shows overflow 1 and CAN register
        // 1.
        for (var id = 0; id < 3; id++) I87KCAN.SendCANMsg(0, id, 0, 0, new byte[8]);
        Assert.Equal("1 1", Status());
        I87KCAN.ClearStatus();
        // ClearStatus resets only the overflow flag, while Reset at 84 clears both values.
        Assert.Equal("1 0", Status());
        I87KCAN.ResetI87KCAN();
        Assert.Equal("0 0", Status());
    }

    [Fact]
    public void CommandsAreTakenAndEchoed()
    {
        var command = Encoding.ASCII.GetBytes("$01M\0");
        var reply = new byte[8];
        Assert.Equal(0, I87KCAN.SendRecCmdStr(command, reply));
        // The first five bytes of the reply, including the trailing NUL, match the command.
        Assert.Equal("$01M\0", Encoding.ASCII.GetString(reply, 0, 5));
        Assert.Equal(0, I87KCAN.SendCmdStr((byte)'$', command));
        // The length of 4 leaves out the trailing NUL.
        Assert.Equal(0, I87KCAN.SendCmdBufn((byte)'$', command, 4));
    }
}
