/*
 * Appends dated lines to a text file. When the file is missing it creates the directory and the
 * file; otherwise it loads the existing lines into memory. Each EscribirEnLog call adds the text
 * to that list and appends " - date --> text" plus a newline to the file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Security.Cryptography;

namespace MelbeRo.Utils
{
    public class Log
    {
        public const int SIMPLE_FORMAT = 0;
        private const string SIMPLE_FORMAT_TEXT = " - {0} --> {1}{2}";

        private string              _Fichero;
        private List<string>        _LineasLog;

        public Log( string fichero )
        {
            _Fichero    = fichero;
            FileInfo file = string.IsNullOrEmpty( fichero ) ? null : new FileInfo( fichero );

            if ( !string.IsNullOrEmpty( _Fichero ) )
            {
                if ( !file.Exists )
                {
                    if ( !Directory.Exists( file.DirectoryName ) )
                    {
                        Directory.CreateDirectory( file.DirectoryName );
                    }
                    // File.Create returns an open stream; disposing it at once releases the file
                    // so later appends can open it.
                    File.Create( _Fichero ).Dispose();
                    _LineasLog = new List<string>();
                }
                else
                {
                    _LineasLog = File.ReadAllLines( _Fichero ).ToList();
                }
            }
        }

        public string Fichero
        {
            get
            {
                return _Fichero;
            }
            set
            {
                // A new path only redirects later appends; it neither creates the file nor reloads
                // lines.
                _Fichero = value;
            }
        }

        public void EscribirEnLog( string log )
        {
            _LineasLog.Add( log );
            File.AppendAllText( _Fichero, string.Format( SIMPLE_FORMAT_TEXT, DateTime.Now.ToShortDateString(), _LineasLog[_LineasLog.Count - 1], Environment.NewLine ) );
        }
    }


}
