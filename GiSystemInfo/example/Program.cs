/*
 * Runs each GiSystemInfo query once and writes the INI-style text they return to standard output,
 * in a fixed order: the version line, the application-file sections, then the operating-system and
 * hardware sections. Each query method catches its own exceptions, so a failing source yields an
 * error section and the run still continues.
 */
using System;
using GiSystemInfo;

// Prints the INI text of every GiSystemInfo query for the files given on the command line.
class Program
{
	static int Main( string[] args )
	{
		// All eight paths and flags are positional and required; fewer arguments print the usage
		// text and exit with code 2.
		if ( args.Length < 8 ) {
			Console.Error.WriteLine( "usage: GiSystemInfoExample <id file> <gistudio dat> <sigla> <islocal> <sysinst file> <gpi file> <sat file> <folder>" );
			return( 2 );
		}
		Console.Write( "version=" + WinOSinfo.GetProductVersion() );
		Console.Write( AppInfo.Query_ID( args[0] ) );
		// The argument order differs from the usage text here, because Query_GISTUDIO takes the
		// sigla first. bool.Parse accepts only true or false in any letter case; any other value
		// throws before any output is written.
		Console.Write( AppInfo.Query_GISTUDIO( args[2], bool.Parse( args[3] ), args[1] ) );
		Console.Write( AppInfo.Query_SYSINST( args[4] ) );
		Console.Write( AppInfo.Query_GPI( args[5] ) );
		Console.Write( AppInfo.Query_SAT( args[6] ) );
		Console.Write( AppInfo.Query_AppliSize( args[7] ) );
		Console.Write( WinOSinfo.Query_OSMODEL() );
		Console.Write( WinOSinfo.Query_OSINFO() );
		Console.Write( WinOSinfo.Query_BIOS() );
		Console.Write( WinOSinfo.Query_Processor() );
		Console.Write( WinOSinfo.Query_Memory() );
		Console.Write( WinOSinfo.Query_DiskDrive() );
		Console.Write( WinOSinfo.Query_LogicalDisk() );
		Console.Write( WinOSinfo.Query_VideoController() );
		Console.Write( WinOSinfo.Query_NetworkAdapter() );
		return( 0 );
	}
}
