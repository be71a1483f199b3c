/*
 * Builds INI-style text about the host, one section per source, from WMI classes queried through
 * System.Management and from registry keys under HKLM. Every method reads the shared static
 * EntryPrefix and puts it in front of each section name, so it must be set before the calls. The
 * WMI methods write one numbered section per instance that has a Caption, and return an empty
 * string when there is none. On an exception, most methods drop their partial text and return a
 * single unnumbered section holding ErrorMessage. Query_OSINFO instead keeps its header and
 * appends the message under it. The methods share no other state and can be called in any order.
 */
using System;
using System.IO;
using System.Management;
using System.Reflection;// to retrieve INI-STYLE file (and informations) version
using Microsoft.Win32;

namespace GiSystemInfo {

public class WinOSinfo
{
	/// <summary>
	/// Prefix for every section name written by this class. It is static and separate from
	/// AppInfo.EntryPrefix, so a caller that wants uniform names sets both.
	/// </summary>
	public static string EntryPrefix = string.Empty;

///////////////////////////////////////////////////////////////
public static string GetProductVersion() 
{
	try {
		return( Assembly.GetExecutingAssembly().GetName().Version.ToString()
				+ "\n" );
	}
	catch {
		return( "0.0.0.0" + "\n");
	}
}

//==========================================================
//////////////////////////////////////////////////////////////////////
//Retrieve host operating system information, to be written into the output file
//formatted with INFO entry (INI-style).
public static string Query_OSINFO()
{
	string _result = string.Empty;

	// The header is written before the try, so a failing query still leaves this header and puts
	// the ErrorMessage line beneath it, after any lines already added.
	_result += "[" + EntryPrefix + "INFO]"; _result += "\n";

	//query the os install info
    try
	{
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_OperatingSystem" ) );
        object o;
		foreach ( ManagementObject m in s.Get() )
		{
			if( m != null )
			{
				o = m["InstallDate"];
				if( o != null )
				{
					// The WMI value is written as given, with no date parsing.
					string _ns_installdate = Convert.ToString( o );
					_result += "InstallDate=" + _ns_installdate; 
					_result += "\n";
				}
				o = m["TotalVisibleMemorySize"];
				if( o != null )
				{
					ulong _installed_mem = Convert.ToUInt64(o);
					// Win32_OperatingSystem reports this size in kilobytes, and integer division
					// turns it into whole megabytes: 2097152 becomes 2048.
					_installed_mem = _installed_mem / (1024);
					_result += "TotalVisibleMemorySizeMB=" + _installed_mem.ToString(); 
					_result += "\n";
				}
			}
		}
	}
	catch ( Exception e )
	{ //if any error occurs, add the message
		_result += "ErrorMessage=" + e.Message; _result += "\n";
	}
	return( _result );
}
//==========================================================
public static string Query_OSMODEL()
{
	string _result = string.Empty;
	string _oserrormessage = string.Empty;
	// Each field starts as no, and that is what the output shows when the registry key or value is
	// missing.
	string _csdversion_nm = "no";
	string _currentbuildnumber_nm = "no";
	string _currentmajorversionnumber_nm = "no";
	string _currentminorversionnumber_nm = "no";
	string _currentversion_nm = "no";
	string _editionid_nm = "no";
	string _installationtype_nm = "no";
	string _productname_nm = "no";
	string _architecture_nm = "no";
	string _producttype_nm = "no";
	string _releaseid_nm = "no";

	// identify the version
	try
	{
		// The header is built inside the try, so an exception discards it and returns the separate
		// error section instead.
		_result += "[" + EntryPrefix + "MODEL]";

		Microsoft.Win32.RegistryKey key;
		Object o;
	
		// OpenSubKey returns null when the key does not exist. Every value read from it is then
		// skipped.
		key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey( "SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion" );
    
		if( key != null ) {

			o = key.GetValue( "CSDVersion" );
			// The casts expect the registry types used here, strings and, for the two version
			// numbers, DWORD. A value of another type throws, and the whole method falls to the
			// error section.
			if( o != null ) { _csdversion_nm = (string)o; }

			o = key.GetValue( "CurrentBuildNumber" ) ;
			if( o != null ) { _currentbuildnumber_nm = (string)o; }

			o = key.GetValue( "CurrentMajorVersionNumber" );
			if( o != null ) { _currentmajorversionnumber_nm = ((Int32)o).ToString(); }

			o = key.GetValue( "CurrentMinorVersionNumber" );
			if( o != null ) { _currentminorversionnumber_nm = ((Int32)o).ToString(); }

			o = key.GetValue( "CurrentVersion" );
			if( o != null ) { _currentversion_nm = (string)o; }

			o = key.GetValue( "EditionID" );
			if( o != null ) { _editionid_nm = (string)o; }

			o = key.GetValue( "InstallationType" );
			if( o != null ) { _installationtype_nm = (string)o; }

			o = key.GetValue( "ProductName" );
			// The service pack from Environment.OSVersion is appended after a space. An empty
			// service pack leaves a trailing space, as in Windows 10 Pro followed by a space.
			if( o != null ) { _productname_nm = (string)o + " " + Environment.OSVersion.ServicePack; }

			o = key.GetValue( "ReleaseId" );
			if( o != null ) { _releaseid_nm = (string)o; }

			key.Close();
		}

		key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey( "SYSTEM\\CurrentControlSet\\Control\\Session Manager\\Environment" );
		if( key != null ) {
			// This value has no null check. A missing value sets the field to null, which prints
			// as an empty Architecture= rather than no.
			_architecture_nm = (string)key.GetValue( "PROCESSOR_ARCHITECTURE" );
			key.Close();
		}

		key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey( "SYSTEM\\CurrentControlSet\\Control\\ProductOptions" );
		if( key != null ) {
			o = key.GetValue( "ProductType" );
			if( o != null ) {
				_producttype_nm = (string)o;
			}
			key.Close();
		}

		// join all information retrieved from registry

		_result += "\n";

		// The keys are written in this fixed order whatever order they were read in, for example
		// ProductType before Architecture.
		_result += "CSDVersion=";
		_result += _csdversion_nm;
		_result += "\n";

		_result += "CurrentBuildNumber=";
		_result += _currentbuildnumber_nm;
		_result += "\n";

		_result += "CurrentMajorVersionNumber=";
		_result += _currentmajorversionnumber_nm;
		_result += "\n";

		_result += "CurrentMinorVersionNumber=";
		_result += _currentminorversionnumber_nm;
		_result += "\n";

		_result += "CurrentVersion=";
		_result += _currentversion_nm;
		_result += "\n";

		_result += "EditionID=";
		_result += _editionid_nm;
		_result += "\n";

		_result += "InstallationType=";
		_result += _installationtype_nm;
		_result += "\n";

		_result += "ProductName="; 
		_result += _productname_nm; 
		_result += "\n";

		_result += "ProductType=";
		_result += _producttype_nm;
		_result += "\n";

		_result += "Architecture=";
		_result += _architecture_nm; 
		_result += "\n";
		_result += "ReleaseId=";
		_result += _releaseid_nm; 
		_result += "\n";
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		_oserrormessage += "[" + EntryPrefix + "MODEL]";
		_oserrormessage += "\n"; _oserrormessage += "ErrorMessage=" + e.Message;
		_oserrormessage += "\n";
		return( _oserrormessage );
	}

	return( _result );
}

//==== BIOS

//==========================================================
//Retrieve host BIOS information, to be written into the output file
//formatted with BIOS entry (INI-style)

public static string Query_BIOS()
{
	string _result = string.Empty;

	try
	{
	    int _count = 0;// objects counter
		// Each WMI query is a full SELECT * on one class, and instances are returned in the order
		// the provider gives them.
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_BIOS" ) );
		foreach ( ManagementObject m in s.Get() )
		{
			// Instances without a Caption are skipped and take no number, so section numbers stay
			// consecutive.
			if( m != null && m["Caption"] != null )
			{
				_count += 1;
				string _biosCaption = m["Caption"].ToString();
				// Convert.ToString turns a null ReleaseDate into an empty string instead of
				// throwing.
				string _biosReleaseDate = Convert.ToString(m["ReleaseDate"]);
				_result += "[" + EntryPrefix + "BIOS_" + _count.ToString() + "]"; 
				_result += "\n";
				_result += "Caption=" + _biosCaption; 
				_result += "\n";
				_result += "ReleaseDate=" + _biosReleaseDate; 
				_result += "\n";
			}
		}
		// With no matching instance this returns an empty string, with no header at all.
		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		// Sections already built for earlier instances are dropped, and only the unnumbered error
		// section is returned.
		_result = string.Empty;
		_result += "[" + EntryPrefix + "BIOS]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; 
		_result += "\n";
		return( _result );
	}
}

//==========================================================
//Retrieve host Processor/CPU information, to be written into the output file
//formatted with PROCESSOR entry (INI-style).
public static string Query_Processor()
{
	string _result = string.Empty;

	try
	{
		string _procCaption = string.Empty;
		ushort _procArchitecture;
		ushort _procFamily;
		string _procSocket = string.Empty;
		uint _procNumberOfCores;
		uint _procNumberOfLogicalProcessors;
		uint _procMaxClockSpeed;
		ushort _procRevision;

	    int _count = 0;// objects counter
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_Processor" ) );
		foreach ( ManagementObject m in s.Get() )
		{
			if( m != null && m["Caption"] != null )
			{
				_count += 1;
				_procCaption = m["Caption"].ToString();
				// Convert.ToUInt16 and Convert.ToUInt32 turn a null property into 0 rather than
				// throwing.
				_procArchitecture = Convert.ToUInt16(m["Architecture"]);
				_procFamily = Convert.ToUInt16(m["Family"]);
				_procMaxClockSpeed = Convert.ToUInt32(m["MaxClockSpeed"]);
				_procRevision = Convert.ToUInt16(m["Revision"]);
				// A null SocketDesignation makes ToString throw, which sends the whole method to
				// the error section, earlier processors included.
				_procSocket = m["SocketDesignation"].ToString();


				// The count falls back to 1 only when reading or converting the property throws; a
				// null value still gives 0.
				try
				{
					_procNumberOfCores = Convert.ToUInt32(m["NumberOfCores"]);
				}
				catch ( Exception )
				{ _procNumberOfCores = 1; }

				try
				{
					_procNumberOfLogicalProcessors = Convert.ToUInt32(m["NumberOfLogicalProcessors"]);
				}
				catch ( Exception )
				{ _procNumberOfLogicalProcessors = 1; }


				_result += "[" + EntryPrefix + "PROCESSOR_" + _count.ToString() + "]"; 
				_result += "\n";
				_result += "Caption=" + _procCaption; 
				_result += "\n";
				_result += "\n";
				_result += "Socket=" + _procSocket; 
				_result += "\n";
				_result += "Architecture=" + _procArchitecture.ToString(); 
				_result += "\n";
				_result += "Family=" + _procFamily.ToString(); 
				_result += "\n";
				_result += "MaxClockSpeedMHz=" + _procMaxClockSpeed.ToString(); 
				_result += "\n";
				_result += "NumberOfCores=" + _procNumberOfCores.ToString(); 
				_result += "\n";
				_result += "NumberOfLogicalProcessors=" + _procNumberOfLogicalProcessors.ToString(); 
				_result += "\n";
				// Revision is split into its high and low bytes: 40458, which is 0x9E0A, gives 158
				// and 10.
				_result += "RevisionByte1=" + (_procRevision >> 8).ToString(); 
				_result += "\n";
				_result += "RevisionByte2=" + (_procRevision & 0xFF).ToString(); 
				_result += "\n";
			}
		}
		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		_result = string.Empty;
		_result += "[" + EntryPrefix + "PROCESSOR]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; 
		_result += "\n";
		return( _result );
	}
}
//==========================================================
//Retrieve host main memory information, to be written into the output file
//formatted with MEMORY entry (INI-style).
public static string Query_Memory()
{
	string _result = string.Empty;

	try
	{
		ulong _totalPhysicalMemory;

	    int _count = 0;// objects counter
		// Memory comes from Win32_ComputerSystem, one section per computer-system instance.
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_ComputerSystem" ) );
		foreach ( ManagementObject m in s.Get() )
		{
			if( m != null && m["Caption"] != null )
			{
				_count += 1;
				_totalPhysicalMemory = Convert.ToUInt64(m["TotalPhysicalMemory"]);
				// TotalPhysicalMemory is in bytes, and dividing by 1048576 gives whole megabytes:
				// 8589934592 becomes 8192. The EndingAddressMB key written below carries this
				// value.
				_totalPhysicalMemory = ( _totalPhysicalMemory / (1024*1024) );

				_result += "[" + EntryPrefix + "MEMORY_" + _count.ToString() + "]"; 
				_result += "\n";
				_result += "EndingAddressMB=" + _totalPhysicalMemory.ToString(); 
				_result += "\n";
			}
		}
		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		_result = string.Empty;
		_result += "[" + EntryPrefix + "MEMORY]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; 
		_result += "\n";
		return( _result );
	}
}
//==========================================================
//Retrieve host hard disk drive(s) information, to be written into the output file
//formatted with DISKDRIVE entry (INI-style).
public static string Query_DiskDrive()
{
	string _result = string.Empty;

	try
	{
		string _diskCaption = string.Empty;
		string _diskInterfaceType = string.Empty;
		ulong _diskSize;

	    int _count = 0;// objects counter
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_DiskDrive" ) );
		foreach ( ManagementObject m in s.Get() )
		{
			if( m != null && m["Caption"] != null )
			{
				_count += 1;
				_diskCaption = m["Caption"].ToString();

				// A null InterfaceType throws here and turns the whole result into the error
				// section.
				_diskInterfaceType = m["InterfaceType"].ToString();

				_diskSize = Convert.ToUInt64(m["Size"]);
				// Bytes become whole gigabytes of 1073741824, rounded down: 536870912000 gives
				// 500, and anything under 1073741824 gives 0.
				_diskSize = ( _diskSize / (1024*1024*1024) );

				_result += "[" + EntryPrefix + "DISKDRIVE_" + _count.ToString() + "]"; 
				_result += "\n";
				_result += "Caption=" + _diskCaption; 
				_result += "\n";
				_result += "InterfaceType=" + _diskInterfaceType;
				_result += "\n";
				_result += "SizeGB=" + _diskSize.ToString(); 
				_result += "\n";
			}
		}
		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		_result = string.Empty;
		_result += "[" + EntryPrefix + "DISKDRIVE]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; 
		_result += "\n";
		return( _result );
	}
}
//==========================================================
//Retrieve host logical disk(s) information, to be written into the output file
//formatted with LOGICALDISK entry (INI-style).
public static string Query_LogicalDisk()
{
	string _result = string.Empty;

	try
	{
		string _diskCaption = string.Empty;
		uint _diskDriveType;
		ulong _diskFreeSpace;
		ulong _diskSize;

	    int _count = 0;// objects counter
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_LogicalDisk" ) );
		foreach ( ManagementObject m in s.Get() )
		{
			if( m != null && m["Caption"] != null )
			{
				_count += 1;
				_diskCaption = m["Caption"].ToString();

				_diskDriveType = Convert.ToUInt32(m["DriveType"]);

				// A null FreeSpace or Size converts to 0, so such a drive reports 0 GB. Sizes are
				// scaled as in Query_DiskDrive: 10737418240 gives 10 and 53687091200 gives 50.
				_diskFreeSpace = Convert.ToUInt64(m["FreeSpace"]);
				_diskFreeSpace = ( _diskFreeSpace / (1024*1024*1024) );

				_diskSize = Convert.ToUInt64(m["Size"]);
				_diskSize = ( _diskSize / (1024*1024*1024) );

				_result += "[" + EntryPrefix + "LOGICALDISK_" + _count.ToString() + "]"; 
				_result += "\n";
				_result += "Caption=" + _diskCaption; 
				_result += "\n";
				_result += "DriveType=" + _diskDriveType.ToString(); 
				_result += "\n";
				_result += "FreeSpaceGB=" + _diskFreeSpace.ToString(); 
				_result += "\n";
				_result += "SizeGB=" + _diskSize.ToString(); 
				_result += "\n";
			}
		}
		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		_result = string.Empty;
		_result += "[" + EntryPrefix + "LOGICALDISK]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; 
		_result += "\n";
		return( _result );
	}
}
//==========================================================
//Retrieve host video controller(s) information, to be written into the output file
//formatted with VIDEOCONTROLLER entry (INI-style).
public static string Query_VideoController()
{
	string _result = string.Empty;
    
	try
	{
		string _disp_caption = string.Empty;

		int _count = 0;// objects counter
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_VideoController" ) );
		foreach ( ManagementObject m in s.Get() )
		{
			if( m != null && m["Caption"] != null )
			{
				_count += 1;
				_disp_caption = m["Caption"].ToString();

				_result += "[" + EntryPrefix + "VIDEOCONTROLLER_" + _count.ToString() + "]"; 
				_result += "\n";
				_result += "Caption=" + _disp_caption; 
				_result += "\n";
				// A null resolution prints as 0.
				_result += "Hres=" + Convert.ToUInt32(m["CurrentHorizontalResolution"]).ToString(); 
				_result += "\n";
				_result += "Vres=" + Convert.ToUInt32(m["CurrentVerticalResolution"]).ToString(); 
				_result += "\n";
			}
		}
		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		_result = string.Empty;
		_result += "[" + EntryPrefix + "VIDEOCONTROLLER]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; 
		_result += "\n";
		return( _result );
	}
}
//==========================================================
//Retrieve host ethernet network adapter(s) information, to be written into the output file
//formatted with NETWORKADAPTER entry (INI-style).
public static string Query_NetworkAdapter()
{
	string _result = string.Empty;
    
	try
	{
		string _eth_caption = string.Empty;
		ulong _eth_speed;


		int _count = 0;// objects counter
		ManagementObjectSearcher s = new ManagementObjectSearcher( new System.Management.SelectQuery( "SELECT * FROM Win32_NetworkAdapter" ) );
		foreach ( ManagementObject m in s.Get() )
		{
			// Adapters with no AdapterType are skipped without taking a number.
			if( m != null && m["Caption"] != null && m["AdapterType"] != null )
			{
				_eth_caption = m["Caption"].ToString();
				// A case-sensitive substring match: any adapter type containing Ethernet is kept,
				// as in Ethernet 802.3. The counter rises only for kept adapters, so the numbering
				// has no gaps.
				if ( m["AdapterType"].ToString().IndexOf("Ethernet") >= 0 )
				{
					_count += 1;
					// Speed is written unscaled; a null value gives 0.
					_eth_speed = Convert.ToUInt64(m["Speed"]);

					_result += "[" + EntryPrefix + "NETWORKADAPTER_" + _count.ToString() + "]"; 
					_result += "\n";
					_result += "Caption=" + _eth_caption; 
					_result += "\n";
					_result += "Speed=" + _eth_speed.ToString(); 
					_result += "\n";
				}
			}
		}
		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		_result = string.Empty;
		_result += "[" + EntryPrefix + "NETWORKADAPTER]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; 
		_result += "\n";
		return( _result );
	}
}

//==========================================================

} // end of class WinOSinfo
}
