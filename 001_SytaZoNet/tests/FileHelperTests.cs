/*
 * Tests FileHelper's conversions between byte counts and size text, and its icon markup chosen
 * from files in a site's icons folder, which the second test builds under the temp path.
 */
using System.IO;
using SytaZo.Net;
using Xunit;

public class FileHelperTests
{
	[Fact]
	public void BytesToTextSwitchesUnitAtEachPowerOf1024AndTextToBytesReadsEachUnit()
	{
		// Each unit starts at a power of 1024; one byte below, 1048575/1024 rounds to 1024.00 KB.
		Assert.Equal("1023 Bytes", FileHelper.BytesToText(1023));
		Assert.Equal("1.00 KB", FileHelper.BytesToText(1024));
		Assert.Equal("1024.00 KB", FileHelper.BytesToText(1048575));
		Assert.Equal("1.00 MB", FileHelper.BytesToText(1048576));
		Assert.Equal("1024.00 MB", FileHelper.BytesToText(1073741823));
		Assert.Equal("1.00 GB", FileHelper.BytesToText(1073741824));
		Assert.Equal(1023, FileHelper.TextToBytes("1023 Bytes"));
		// 1.50 × 1024 = 1536.
		Assert.Equal(1536, FileHelper.TextToBytes("1.50 KB"));
		Assert.Equal(1572864, FileHelper.TextToBytes("1.50 MB"));
		// 2 × 1073741824 is beyond the Int32 range.
		Assert.Equal(2147483648, FileHelper.TextToBytes("2.00 GB"));
	}

	[Fact]
	public void IconsComeFromTheIconsFolderByExtensionElseTheGenericOnes()
	{
		string site = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		Directory.CreateDirectory(Path.Combine(site, "icons"));
		// Empty files suffice, since only their presence is tested.
		foreach (string icon in new[] { "txt", "zip", "readme", "c" })
			File.WriteAllText(Path.Combine(site, "icons", icon + ".gif"), "");
		try
		{
			Assert.Equal("<img src='icons/txt.gif'>", FileHelper.SetIcon("Notes.TXT", site));
			Assert.Equal("<img src='icons/readme.gif'>", FileHelper.SetIcon("README", site));
			// Although c.gif exists, a.c is expected to get the generic file icon.
			Assert.Equal("<img src='icons/fileicon.gif'>", FileHelper.SetIcon("a.c", site));
			Assert.Equal("<img src='icons/fileicon.gif'>", FileHelper.SetIcon("photo.png", site));
			Assert.Equal("<img src='icons/zip.gif'>", FileHelper.SetFolderIcon("backup.zip", site));
			// Although zip.gif exists, a.zip is expected to get the generic folder icon.
			Assert.Equal("<img src='icons/foldericon.gif'>", FileHelper.SetFolderIcon("a.zip", site));
			Assert.Equal("<img src='icons/foldericon.gif'>", FileHelper.SetFolderIcon("readme", site));
			Assert.Equal("<img src='icons/foldericon.gif'>", FileHelper.SetFolderIcon("old.tar", site));
		}
		finally
		{
			// Deletes the temp folder even when an assertion fails.
			Directory.Delete(site, true);
		}
	}
}
