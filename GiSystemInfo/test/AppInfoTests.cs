/*
 * Checks the text AppInfo builds from files in a temporary folder, which every test instance
 * creates fresh and deletes on disposal. Tests assert whole outputs for normal input and the empty
 * or error results for missing and unreadable files. The assembly attribute turns off parallel
 * runs because EntryPrefix is static and changed by one test, and Dispose restores it.
 */
using System;
using System.IO;
using System.Linq;
using GiSystemInfo;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class AppInfoTests : IDisposable
{
	/// <summary>
	/// A GUID in N format gives every test instance its own folder, so leftover files cannot leak
	/// between tests.
	/// </summary>
	private readonly string dir = Path.Combine(Path.GetTempPath(), "gisi-" + Guid.NewGuid().ToString("N"));

	public AppInfoTests() { Directory.CreateDirectory(dir); }

	public void Dispose()
	{
		// Both prefixes are reset here, so a test that sets them cannot change the section names
		// seen by later tests.
		AppInfo.EntryPrefix = string.Empty;
		WinOSinfo.EntryPrefix = string.Empty;
		Directory.Delete(dir, true);
	}

	private string Write(string name, string text)
	{
		string path = Path.Combine(dir, name);
		File.WriteAllText(path, text);
		return path;
	}

	[Fact]
	public void Query_ID_ReadsTheStoredString_EmptyWhenMissing_ErrorWhenUnreadable()
	{
		string path = Path.Combine(dir, "id.bin");
		// BinaryWriter.Write(string) writes a length prefix before the text, which is the layout
		// BinaryReader.ReadString in Query_ID expects.
		using (BinaryWriter writer = new BinaryWriter(File.Create(path))) { writer.Write("GIS-42"); }

		Assert.Equal("[ID]\nid=GIS-42\n", AppInfo.Query_ID(path));
		Assert.Equal(string.Empty, AppInfo.Query_ID(Path.Combine(dir, "none.bin")));
		// An empty file makes ReadString throw. The error key is spelled as Query_ID writes it.
		Assert.StartsWith("[ID]\nErrrorMessage=", AppInfo.Query_ID(Write("empty.bin", "")));
	}

	[Fact]
	public void Query_GISTUDIO_IdentifiesTheHost_EmptyWhenTheDatFileIsMissing()
	{
		// Only the existence of the dat file matters, not its content.
		Assert.Equal("[GISTUDIO]\nOStype=WIN\nACU=0\nSigla=S01\nIsLocal=true\n", AppInfo.Query_GISTUDIO("S01", true, Write("gistudio.dat", "x")));
		Assert.Equal(string.Empty, AppInfo.Query_GISTUDIO("S01", false, Path.Combine(dir, "none.dat")));
	}

	[Fact]
	public void Query_SYSINST_And_GPI_GiveTheTrimmedContent_SectionOnlyForSYSINST()
	{
		Assert.Equal("[SYSINST]\nInstallazione=Copia\n", AppInfo.Query_SYSINST(Write("sysinst.txt", "\n Installazione=Copia \n\n")));
		Assert.Equal("[SERVER_GPI]\nHost=gpi01\n", AppInfo.Query_GPI(Write("gpi.txt", "[SERVER_GPI]\nHost=gpi01\n\n")));

		// A missing SYSINST file leaves just the header, because the read error is swallowed.
		// Query_GPI writes no header of its own, so it returns an empty string.
		Assert.Equal("[SYSINST]\n", AppInfo.Query_SYSINST(Path.Combine(dir, "none.txt")));
		Assert.Equal(string.Empty, AppInfo.Query_GPI(Path.Combine(dir, "none.txt")));
	}

	[Fact]
	public void Query_SAT_SplitsSettingsFromLogLines()
	{
		// Log one is a log line. The first block runs to [END_SERVER_AT]; the blank line is
		// skipped; log two is trimmed. The lower-case header still opens a block, which then runs
		// to the end of the file.
		string sat = Write("sat.txt", "log one\n[SERVER_AT_1]\nHost=at01\n[END_SERVER_AT]\n\n  log two  \n[server_at_2]\nQueue=5\n");

		Assert.Equal("[SERVER_AT_1]\nHost=at01\n[server_at_2]\nQueue=5\n\n[SERVER_AT_LOG]\nlog one\nlog two\n\n[END_SERVER_AT_LOG]\n", AppInfo.Query_SAT(sat));
	}

	[Fact]
	public void Query_SAT_StopsReadingWhenTheSettingsAreFull()
	{
		// One header plus 255 keys makes 256 settings lines, which fills the list. Reading stops
		// there, so the later block and the log line never appear, and the file is not deleted.
		string sat = Write("sat.txt", "[SERVER_AT_1]\n" + string.Concat(Enumerable.Range(0, 255).Select(i => "Key" + i + "=v\n")) + "[END_SERVER_AT]\n[SERVER_AT_2]\nQueue=5\nlog after\n");

		string result = AppInfo.Query_SAT(sat);
		Assert.StartsWith("[SERVER_AT_1]\nKey0=v\n", result);
		Assert.EndsWith("\nKey254=v\n\n[SERVER_AT_LOG]\n\n[END_SERVER_AT_LOG]\n", result);
		Assert.True(File.Exists(sat));
	}

	[Fact]
	public void Query_SAT_MissingFileGivesAnErrorSection()
	{
		Assert.StartsWith("[SAT]\nErrorMessage=", AppInfo.Query_SAT(Path.Combine(dir, "none.txt")));
	}

	[Fact]
	public void Query_AppliSize_CountsSubfoldersInWholeMegabytes()
	{
		Directory.CreateDirectory(Path.Combine(dir, "app", "sub"));
		// The two files hold 1048576 and 2096128 bytes, 3144704 in all. That is just under 3 MiB,
		// so the truncated result is 2.
		File.WriteAllBytes(Path.Combine(dir, "app", "a.bin"), new byte[1024 * 1024]);
		File.WriteAllBytes(Path.Combine(dir, "app", "sub", "b.bin"), new byte[1024 * 1024 + 1024 * 1023]);

		Assert.Equal("[LOCSIZE]\nDirectoryPath=" + Path.Combine(dir, "app") + "\nDirectorySizeMB=2\n", AppInfo.Query_AppliSize(Path.Combine(dir, "app")));
		// A missing folder gives 0 MB rather than an error, because the size walk catches its own
		// exception.
		Assert.EndsWith("DirectorySizeMB=0\n", AppInfo.Query_AppliSize(Path.Combine(dir, "none")));
	}

	[Fact]
	public void EntryPrefix_PrefixesEverySectionName()
	{
		AppInfo.EntryPrefix = "HOST1_";
		WinOSinfo.EntryPrefix = "HOST1_";

		Assert.StartsWith("[HOST1_GISTUDIO]\n", AppInfo.Query_GISTUDIO("S01", true, Write("gistudio.dat", "x")));
		Assert.StartsWith("[HOST1_LOCSIZE]\n", AppInfo.Query_AppliSize(dir));
		// This expects the WMI query to fail here, so that the unnumbered error header shows the
		// prefix.
		Assert.StartsWith("[HOST1_MEMORY]\nErrorMessage=", WinOSinfo.Query_Memory());
	}
}
