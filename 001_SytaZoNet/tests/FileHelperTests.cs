using SytaZo.Net;
using Xunit;

public class FileHelperTests
{
	[Fact]
	public void BytesToTextAndBackUseBinaryUnits()
	{
		Assert.Equal("1023 Bytes", FileHelper.BytesToText(1023));
		Assert.Equal("1.00 KB", FileHelper.BytesToText(1024));
		Assert.Equal("1.50 KB", FileHelper.BytesToText(1536));
		Assert.Equal("1.00 MB", FileHelper.BytesToText(1048576));
		Assert.Equal("2.00 GB", FileHelper.BytesToText(2147483648));
		Assert.Equal(1536, FileHelper.TextToBytes("1.50 KB"));
		Assert.Equal(2147483648, FileHelper.TextToBytes("2.00 GB"));
	}
}
