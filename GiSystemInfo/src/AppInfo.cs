using System;
using System.IO;

namespace GiSystemInfo {

public class AppInfo
{
	public static string EntryPrefix = string.Empty;

//==========================================================
//Read a file that contain the GISTUDIO id and return it
//formatted with ID entry, to be written into the output file (INI-style)

public static string Query_ID( string p_idpath )
{
	try {
		if ( ! File.Exists( p_idpath ) ) {
			return( string.Empty );
		}
		string _idvalue = string.Empty;
		string _result = "[" + EntryPrefix + "ID]";// set output
		string _entrynow = string.Empty;
		BinaryReader reader = null;

		try {
			// retrieve the ID code from the file
			reader = new BinaryReader( new FileStream( p_idpath, FileMode.Open ) );
			_idvalue = reader.ReadString(); 
			reader.Close();
		}
		catch ( Exception e ) // if errors found, close the file and return error message
		{ if ( reader != null ) { reader.Close(); } throw( new IOException( e.Message ) ); }

		_result += "\n";// line separator

		//ID entry
		_entrynow = "id=" + _idvalue; 
        _result += _entrynow; _result += "\n";// line separator

		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		string _result = string.Empty;
		_result = "[" + EntryPrefix + "ID]" + "\n";
		_result += "ErrrorMessage=" + e.Message; _result += "\n";
		return( _result );
	}
}

//==========================================================
//Retrieve GISTUDIO host identification, to be written into the output file
//formatted with GISTUDIO entry (INI-style).

public static string Query_GISTUDIO( string p_sigla,
									 bool   p_islocal,
									 string p_gistudiodatpath )
{
	try
	{
		if ( ! File.Exists( p_gistudiodatpath ) ) {
			return( string.Empty );
		}
		string _result = string.Empty;
		_result = "[" + EntryPrefix + "GISTUDIO]";// set output

		try {
			int i_ostype = 120;
			char _acu = 'y';
			_result += "\n";
			if ( i_ostype == 1 ) {
				_result += "OStype=UNX";
				_result += "\n";
			}
			else {
				_result += "OStype=WIN";
                _result += "\n";
			}
			// is elevated privilege activacted?
			if       ( _acu == 7 ) {
				_result += "ACU=700";
				_result += "\n";
			} else if ( _acu == 8 ) {
				_result += "ACU=800";
				_result += "\n";
			} else if ( _acu == 9 ) {
				_result += "ACU=900";
				_result += "\n";
			} else {
				_result += "ACU=0";
				 _result += "\n";
 			}
			_result += "Sigla=" + p_sigla; _result += "\n";
			_result += "IsLocal=" + p_islocal.ToString().ToLower();
            _result += "\n";
		}
		catch ( Exception e ) // if errors found, return error message
		{
			if ( File.Exists( p_gistudiodatpath ) ) {
				File.Delete( p_gistudiodatpath );
			}
			_result = string.Empty;
			_result += "[" + EntryPrefix + "GISTUDIO]";
			_result += "\n"; _result += "ErrorMessage=" + e.Message; _result += "\n";
			return( _result );
		}

		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		if ( File.Exists( p_gistudiodatpath ) ) {
			File.Delete( p_gistudiodatpath );
		}
		string _result = string.Empty;
		_result += "[" + EntryPrefix + "GISTUDIO]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; _result += "\n";
		return( _result );
	}
}
//==========================================================
//Read a file that contain the GISTUDIO Installation Run Information,
//GISTUDIO Installation or Copy, included during the GISTUDIO instalation
//and so, return it
//formatted with SYSINST entry, to be written into the output file (INI-style)

public static string Query_SYSINST( string p_sysinfoinstdatpath )
{
	try {

		string _result = string.Empty;
		_result = "[" + EntryPrefix + "SYSINST]";// set output
		_result += "\n";

		try {
			// retrieve GISTUDIO Installation Run Information from the file
			StreamReader _stream_reader = new StreamReader( p_sysinfoinstdatpath );
			string _content = _stream_reader.ReadToEnd();
			_result += _content.Trim(); 
            _result += "\n";
            _stream_reader.Close();
		}
		catch ( Exception ) // if errors found, drop the file
		{
			if ( File.Exists( p_sysinfoinstdatpath ) ) {
				File.Delete( p_sysinfoinstdatpath );
			}
		}

		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		if ( File.Exists( p_sysinfoinstdatpath ) ) {
			File.Delete( p_sysinfoinstdatpath );
		}
		string _result = string.Empty;
		_result += "[" + EntryPrefix + "SYSINST]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message;
        _result += "\n";
		return( _result );
	}
}

//==========================================================
//Read a file that contain the SERVER_GPI Settings
//to be written into the output file

public static string Query_GPI( string p_servergpidatpath )
{
	try {

		string _result = string.Empty;

		try {
			// retrieve the SERVER_GPI settings from the file
			StreamReader _stream_reader = new StreamReader( p_servergpidatpath );
			string _content = _stream_reader.ReadToEnd();
			_result += _content.Trim(); 
            _result += "\n";
            _stream_reader.Close();
		}
		catch ( Exception ) // if errors found, drop the file
		{
			if ( File.Exists( p_servergpidatpath ) ) {
				File.Delete( p_servergpidatpath );
			}
		}

		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		if ( File.Exists( p_servergpidatpath ) ) {
			File.Delete( p_servergpidatpath );
		}
		string _result = string.Empty;
		_result += "[" + EntryPrefix + "GPI]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message;
        _result += "\n";
		return( _result );
	}
}
//==========================================================
//Read a file that contain the Server_AT Settings
//to be written into the output file

public static string Query_SAT( string p_satdatpath )
{
	try {

		string _result = string.Empty;
		string _line = string.Empty;
		string [] _list_configuration_instruction = new string[256];
		string [] _list_logfile_instruction = new string[65536];
		int _ci_count = 0;
		int _li_count = 0;
		StreamReader _stream_reader = null;

		try {

			_stream_reader = new StreamReader( p_satdatpath );

			while( ! _stream_reader.EndOfStream ) {
				_line = _stream_reader.ReadLine();
				if ( _line.Trim().Length == 0 ) {
					continue;
				}
				if ( _line.Trim().ToUpper().StartsWith( "[SERVER_AT" ) ) {
						 _list_configuration_instruction[_ci_count++] = _line.Trim();
						if ( _ci_count >= 256 ) {
							break;
						}
					do {
						if ( _stream_reader.EndOfStream ) {
							break;
						}
						_line = _stream_reader.ReadLine();
						if ( _line.Trim().ToUpper().StartsWith( "[END_SERVER_AT]" ) ) {
							break;
						}
						_list_configuration_instruction[_ci_count++] = _line.Trim();
						if ( _ci_count >= 256 ) {
							break;
						}
					} while( true );
					if ( _ci_count >= 256 ) {// settings full: stop reading, as for a header
						break;
					}
					continue;
				}
				//any other info: it is a log line....
				_list_logfile_instruction[_li_count++] = _line.Trim();
				if ( _li_count >= 65536 ) {
					break;
				}
			}

			for( int _index = 0; _index < _ci_count; _index++ ) {
				_result += _list_configuration_instruction[_index]; _result += "\n";
			}

			_result += "\n";
			_result += "[SERVER_AT_LOG]"; _result += "\n";

			for( int _index = 0; _index < _li_count; _index++ ) {
				_result += _list_logfile_instruction[_index]; _result += "\n";
			}

			_stream_reader.Close();

			_result += "\n";
			_result += "[END_SERVER_AT_LOG]"; _result += "\n";



		}
		catch ( Exception e ) // if errors found, return error message
		{
			string _error_message = e.Message;
			try{
				_stream_reader.Close();
			}
			catch ( Exception v )
			{ _error_message += v.Message; }

			if ( File.Exists( p_satdatpath ) ) {
				File.Delete( p_satdatpath );
			}
			_result = "[" + EntryPrefix + "SAT]" + "\n";
			_result += "ErrorMessage=" + e.Message + "\n";
			return( _result );
		}

		return( _result );

	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		if ( File.Exists( p_satdatpath ) ) {
			File.Delete( p_satdatpath );
		}
		string _result = string.Empty;
		_result += "[" + EntryPrefix + "SAT]";
		_result += "\n"; _result += "ErrorMessage=" + e.Message; _result += "\n";
		return( _result );
	}
}

	private static long MyDirSize( DirectoryInfo d ) {
		try {
			long Size = 0;
			// Add file sizes.
			FileInfo[] fis = d.GetFiles();
			foreach( FileInfo fi in fis ) {
				Size += fi.Length;
			}
			
            // Add subdirectory sizes.
			DirectoryInfo[] dis = d.GetDirectories();
			foreach( DirectoryInfo di in dis ) {
				Size += MyDirSize( di );   
			}
			return( Size );
		}
		catch ( Exception )
		{ //if any error occurs, return zero
			return( 0 );
		}
	}

//==========================================================
//Retrieve Application folder size to be written into the output file
//formatted with LOCSIZE entry (INI-style).

public static string Query_AppliSize( string p_gisrootpath )
{
	try {
		DirectoryInfo _dirinfo = null;
		string _result = string.Empty;

		_result = "[" + EntryPrefix + "LOCSIZE]" + "\n";

		_result += "DirectoryPath=" + p_gisrootpath; _result += "\n";

		_dirinfo = new DirectoryInfo( p_gisrootpath );
		long i_folder_size = MyDirSize( _dirinfo );
		long i_folder_size_MB = i_folder_size / (1024 * 1024);
		_result += "DirectorySizeMB=" + i_folder_size_MB; _result += "\n";

		return( _result );
	}
	catch ( Exception e )
	{ //if any error occurs, return an error message
		string _result = string.Empty;
		_result = "[" + EntryPrefix + "LOCSIZE]" + "\n";
		_result += "ErrorMessage=" + e.Message; _result += "\n";
		return( _result );
	}
}

//============================================

}
}
