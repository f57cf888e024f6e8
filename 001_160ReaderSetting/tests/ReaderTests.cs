/*
 * Checks that Reader's hex helpers turn mixed-case hex into bytes and back into uppercase text,
 * and return null for odd-length or non-hex input.
 */
using _160ReaderSetting;
using Xunit;

public class ReaderTests
{
    [Fact]
    public void HexStringRoundTrips()
    {
        byte[] bin = Reader.HexStringToBin("0A1bFF");
        Assert.Equal(new byte[] { 0x0A, 0x1B, 0xFF }, bin);
        Assert.Equal("0A1BFF", Reader.BinToHexString(bin, bin.Length));
    }

    [Theory]
    [InlineData("ABC")]
    [InlineData("0A1G")]
    public void HexStringToBinGivesNullForBadData(string data)
    {
        Assert.Null(Reader.HexStringToBin(data));
    }
}
