/*
 * Checks WinOSinfo against a registry and WMI data the tests control. The registry is redirected
 * to a folder under the temp path, and each WMI test writes INI text naming classes and properties
 * into a temporary file, then points WMI_DATA_FILE at it. The asserts fix the exact section text,
 * the unit conversions and the numbering. Dispose clears the variable, so a later query finds no
 * data and takes its error path.
 */
using System;
using System.IO;
using GiSystemInfo;
using Microsoft.Win32;
using Xunit;

public class WinOSinfoTests : IDisposable
{
	/// <summary>
	/// GetTempFileName creates an empty file for each test instance; Dispose deletes it.
	/// </summary>
	private readonly string dataFile = Path.GetTempFileName();

	static WinOSinfoTests()
	{
		// Mono keeps the machine registry in files: point it at a folder of the test's own.
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "gisi-registry"));
	}

	public void Dispose()
	{
		Environment.SetEnvironmentVariable("WMI_DATA_FILE", null);
		File.Delete(dataFile);
	}

	/// <summary>
	/// Each bracketed class name starts one instance; repeating a name adds another instance of the
	/// same class.
	/// </summary>
	private void Wmi(string text)
	{
		File.WriteAllText(dataFile, text);
		Environment.SetEnvironmentVariable("WMI_DATA_FILE", dataFile);
	}

	[Fact]
	public void GetProductVersion_IsTheAssemblyVersion()
	{
		// GetExecutingAssembly inside GetProductVersion is the assembly holding WinOSinfo, so both
		// sides name the same version.
		Assert.Equal(typeof(WinOSinfo).Assembly.GetName().Version + "\n", WinOSinfo.GetProductVersion());
	}

	[Fact]
	public void Query_OSMODEL_ReadsTheWindowsVersionFromTheRegistry()
	{
		// CreateSubKey opens the key if it already exists. DeleteValue with false does not throw
		// when the value is absent, so EditionID is sure to be missing and must print as no.
		using (RegistryKey key = Registry.LocalMachine.CreateSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion")) {
			key.SetValue("CurrentBuildNumber", "19045");
			key.SetValue("CurrentMajorVersionNumber", 10, RegistryValueKind.DWord);
			key.SetValue("ProductName", "Windows 10 Pro");
			key.DeleteValue("EditionID", false);
		}
		using (RegistryKey key = Registry.LocalMachine.CreateSubKey("SYSTEM\\CurrentControlSet\\Control\\Session Manager\\Environment")) {
			key.SetValue("PROCESSOR_ARCHITECTURE", "AMD64");
		}

		string model = WinOSinfo.Query_OSMODEL();

		Assert.Contains("\nCurrentBuildNumber=19045\n", model);
		Assert.Contains("\nCurrentMajorVersionNumber=10\n", model);
		Assert.Contains("\nProductName=Windows 10 Pro " + Environment.OSVersion.ServicePack + "\n", model);
		Assert.Contains("\nArchitecture=AMD64\n", model);
		Assert.Contains("\nEditionID=no\n", model);
	}

	[Fact]
	public void WmiQueries_WriteOneSectionPerInstance()
	{
		// Expected conversions: 2097152 KB gives 2048 MB; 8589934592 bytes gives 8192 MB;
		// 536870912000 bytes gives 500 GB and 1073741824 bytes gives 1 GB; revision 40458 gives
		// bytes 158 and 10.
		Wmi("[Win32_OperatingSystem]\nInstallDate=20240115\nTotalVisibleMemorySize=2097152\n" +
			"[Win32_BIOS]\nCaption=BIOS 1\nReleaseDate=20230301\n" +
			"[Win32_Processor]\nCaption=CPU A\nArchitecture=9\nFamily=198\nMaxClockSpeed=3600\nRevision=40458\nSocketDesignation=S0\nNumberOfCores=6\nNumberOfLogicalProcessors=12\n" +
			"[Win32_Processor]\nCaption=CPU B\nArchitecture=9\nFamily=198\nMaxClockSpeed=3600\nRevision=0\nSocketDesignation=S1\nNumberOfCores=4\nNumberOfLogicalProcessors=8\n" +
			"[Win32_ComputerSystem]\nCaption=HOST\nTotalPhysicalMemory=8589934592\n" +
			"[Win32_DiskDrive]\nCaption=Disk 1\nInterfaceType=SCSI\nSize=536870912000\n" +
			"[Win32_DiskDrive]\nCaption=Disk 2\nInterfaceType=IDE\nSize=1073741824\n" +
			"[Win32_LogicalDisk]\nCaption=C:\nDriveType=3\nFreeSpace=10737418240\nSize=53687091200\n" +
			"[Win32_VideoController]\nCaption=Display\nCurrentHorizontalResolution=1920\nCurrentVerticalResolution=1080\n" +
			"[Win32_NetworkAdapter]\nCaption=Eth0\nAdapterType=Ethernet 802.3\nSpeed=1000000000\n");

		Assert.Equal("[INFO]\nInstallDate=20240115\nTotalVisibleMemorySizeMB=2048\n", WinOSinfo.Query_OSINFO());
		Assert.Equal("[BIOS_1]\nCaption=BIOS 1\nReleaseDate=20230301\n", WinOSinfo.Query_BIOS());
		string processors = WinOSinfo.Query_Processor();
		// Only the start is checked, so the lines for CPU B beyond its Caption are not compared.
		Assert.StartsWith("[PROCESSOR_1]\nCaption=CPU A\n\nSocket=S0\nArchitecture=9\nFamily=198\nMaxClockSpeedMHz=3600\nNumberOfCores=6\nNumberOfLogicalProcessors=12\nRevisionByte1=158\nRevisionByte2=10\n[PROCESSOR_2]\nCaption=CPU B\n", processors);
		Assert.Equal("[MEMORY_1]\nEndingAddressMB=8192\n", WinOSinfo.Query_Memory());
		Assert.Equal("[DISKDRIVE_1]\nCaption=Disk 1\nInterfaceType=SCSI\nSizeGB=500\n[DISKDRIVE_2]\nCaption=Disk 2\nInterfaceType=IDE\nSizeGB=1\n", WinOSinfo.Query_DiskDrive());
		Assert.Equal("[LOGICALDISK_1]\nCaption=C:\nDriveType=3\nFreeSpaceGB=10\nSizeGB=50\n", WinOSinfo.Query_LogicalDisk());
		Assert.Equal("[VIDEOCONTROLLER_1]\nCaption=Display\nHres=1920\nVres=1080\n", WinOSinfo.Query_VideoController());
		Assert.Equal("[NETWORKADAPTER_1]\nCaption=Eth0\nSpeed=1000000000\n", WinOSinfo.Query_NetworkAdapter());
	}

	[Fact]
	public void Query_NetworkAdapter_KeepsEthernetAdaptersOnly()
	{
		// The WAN adapter fails the Ethernet match and the second adapter has no AdapterType, so
		// Eth1 is the only section and is numbered 1.
		Wmi("[Win32_NetworkAdapter]\nCaption=WAN\nAdapterType=Wide Area Network (WAN)\n" +
			"[Win32_NetworkAdapter]\nCaption=No type\n" +
			"[Win32_NetworkAdapter]\nCaption=Eth1\nAdapterType=Ethernet 802.3\nSpeed=100\n");

		Assert.Equal("[NETWORKADAPTER_1]\nCaption=Eth1\nSpeed=100\n", WinOSinfo.Query_NetworkAdapter());
	}

	[Fact]
	public void WmiQueries_FailingQueryGivesAnErrorSection()
	{
		// With no SocketDesignation, its ToString throws and the whole processor result becomes
		// the unnumbered error section.
		Wmi("[Win32_Processor]\nCaption=CPU without socket\n");
		Assert.StartsWith("[PROCESSOR]\nErrorMessage=", WinOSinfo.Query_Processor());

		// With no data file set, the queries fail. Query_OSINFO keeps its own header, so it starts
		// the same way as the others.
		Environment.SetEnvironmentVariable("WMI_DATA_FILE", null);
		Assert.StartsWith("[DISKDRIVE]\nErrorMessage=", WinOSinfo.Query_DiskDrive());
		Assert.StartsWith("[INFO]\nErrorMessage=", WinOSinfo.Query_OSINFO());
	}
}
