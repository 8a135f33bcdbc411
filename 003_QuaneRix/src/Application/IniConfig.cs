/*
 * Reads and writes key values in an INI configuration file. IniConfig loads the file through
 * IniData and looks keys up there; when IniData yields an empty value, GetConfigValue scans the
 * raw lines of the same file. Writes go through IniData.WriteFile in the encoding that GetEncoding
 * detects from the file's byte order mark, and SetConfigValueWithEqReWrite then strips the spaces
 * around "=". ListIniRegister separately parses a file into a flat list of IniRegister records
 * holding section, key and value.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using QuaneRix.Utilities;

namespace QuaneRix.Application
{
	public class IniConfig
	{
        private IniData _DatosConfig;
        private ListIniRegister _ParserAux = null;
		private bool _ParserAuxRead;
        /// <summary>
        /// True after a lookup whose IniData access didn't throw. It is set false when a lookup
        /// throws, and by the raw scan for lines in the section that have no "=".
        /// </summary>
        public bool UltimoValorRecuperadoOK { get; set; }

        private string _RutaConfig;
        /// <summary>
        /// Detected again on each read, since GetEncoding opens the file every time.
        /// </summary>
        private Encoding CurrentEncoding
        {
            get
            {
                return GetEncoding(_RutaConfig);
            }
         }

        /// <summary>
        /// Both constructors record _RutaConfig, which the write and raw-read paths use.
        /// </summary>
        public IniConfig()
        {
            _RutaConfig = "PluginConfig.ini";
            _Ctor("PluginConfig.ini");
        }
        public IniConfig(string rutaConfig)
		{
            _RutaConfig = rutaConfig;
            _Ctor(rutaConfig);
		}
        /// <summary>
        /// If IniData can't load the file, _DatosConfig stays null, so later calls end in their
        /// catch blocks: GetConfigValue returns an empty string and SetConfigValue returns false.
        /// </summary>
        private void _Ctor(string rutaConfig)
		{
            try
            {
                _DatosConfig = new IniData(rutaConfig);
                _ParserAuxRead = false;
            }
            catch (Exception)
            {
                _ParserAuxRead = true;
                ReadAllLines(rutaConfig);

            }
        }
        public string GetConfigValue(string valueConfig)
        {
            return GetConfigValue("Config", valueConfig);
        }
        /// <summary>
        /// When IniData gives an empty value, the raw lines are scanned instead. A line is split at
        /// the first "=", and the untrimmed rest is taken, so "Ruta=a=b" gives "a=b".
        /// </summary>
        public string GetConfigValue(string section, string valueConfig)
        {
            try
            {
                string valor = _DatosConfig[section][valueConfig];
                UltimoValorRecuperadoOK = true;

                if (String.IsNullOrEmpty(valor))
                {
                    var lines = File.ReadAllLines(_RutaConfig).ToList();
                    bool reset = false;
                    foreach (var line in lines)
                    {
                        // The section name matches with or without brackets, so "Config" and
                        // "[Config]" both match a line "[Config]".
                        if (line.Trim() == "[" + section.Trim('[', ']') + "]")
                        {
                            reset = true;
                        }
                        else if (reset && line.Trim().StartsWith("["))
                        {
                            // Reaching the next section header ends the scan, so keys of later
                            // sections are not taken.
                            break;
                        }

                        if (reset)
                        {
                            string[] arr = line.Split(new[] {"="}, 2, StringSplitOptions.None);
                            if (arr.Count() > 1)
                            {
                                // Keys compare after trimming but case-sensitively: " Ruta =x"
                                // matches "Ruta", while "ruta=x" doesn't.
                                if (arr[0].Trim() == valueConfig)
                                {
                                    valor = arr[1];
                                    break;
                                }
                            }
                            else
                                UltimoValorRecuperadoOK = false;
                        }
                    }
                }
                return valor;
            }
            catch (Exception)
            {
                UltimoValorRecuperadoOK = false;
                return string.Empty;
            }
        }

        public bool SetConfigValue(string valueConfig, string value)
        {
            return SetConfigValue("Config", valueConfig, value);
        }
        public bool SetConfigValue(string section, string valueConfig, string value)
        {
            try
            {
                _DatosConfig[section][valueConfig] = value;
                // The whole file is rewritten from IniData, keeping the encoding found from the
                // file's current byte order mark.
                _DatosConfig.WriteFile(_RutaConfig, CurrentEncoding);
                return true;
            }
            catch
            {
                return false;
            }
        }

        public bool SetConfigValueWithEqReWrite(string section, string valueConfig, string value)
        {
            // The rewrite below runs even if this write failed, and the result is false if either
            // step fails.
            var setConfigResult = SetConfigValue(section, valueConfig, value);

            // El IniParser escribe el signo igual con espacios ("Clave = Valor"); se reescriben las líneas sin ellos ("Clave=Valor").
            try
            {
                var lines = File.ReadAllLines(_RutaConfig, CurrentEncoding).ToList();
                if (lines.Count > 0)
                {
                    for (int i = 0; i < lines.Count; i++)
                    {
                        // Every " = " in the line is replaced, values included, so "a = b = c"
                        // becomes "a=b=c".
                        lines[i] = lines[i].Replace(" = ", "=");
                    }

                    File.WriteAllLines(_RutaConfig, lines.ToArray(), CurrentEncoding);
                }
                    
            }
            catch
            {
                setConfigResult = false;
            }
            return setConfigResult;
        }

        
        private void ReadAllLines(string fileName)
        {

        }
        
        /// <summary>
        /// Returns the file's encoding as detected from its byte order mark. It returns
        /// Encoding.Default when the name is null or empty, when the file doesn't exist, or when no
        /// byte order mark is found.
        /// </summary>
        public static Encoding GetEncoding(string filename)
        {
            Encoding result = null;
            if (!String.IsNullOrEmpty(filename))
            {
                if (File.Exists(filename))
                {

                    // Read the BOM
                    using (var file = new System.IO.StreamReader(filename, Encoding.Default, true))
                    {
                        // Peek es como "Siguiente()"... si devuelve un negativo es que el stream está vacío...
                        if (file.Peek() >= 0)
                            file.Read();

                        // The StreamReader only detects the byte order mark once it reads, so
                        // CurrentEncoding is taken after the first character; an empty file keeps
                        // Encoding.Default.
                        result = file.CurrentEncoding;
                    }
                }
            }

            return result != null ? result : Encoding.Default;
        }
	}

    /// <summary>
    /// Flat list of every key line of a file, in file order; a missing file gives an empty list.
    /// </summary>
    public class ListIniRegister : System.Collections.Generic.List<IniRegister>
    {
        private string _FileName;

        public ListIniRegister(string fileName)
        {
            _FileName = fileName;

            if (File.Exists(_FileName))
            {
                var lines = File.ReadAllLines(_FileName, IniConfig.GetEncoding(_FileName)).ToList();
                // Current section, kept trimmed and with its brackets (for example "[Config]");
                // lines before any header get an empty section.
                string sec = "";
                foreach (string l in lines)
                {
                    // Blank and whitespace-only lines are skipped.
                    if (!String.IsNullOrEmpty(l.Trim()))
                    {
                        string lineaLimpia = l.Trim();
                        if (lineaLimpia.StartsWith("["))
                        {
                            sec = lineaLimpia;
                        }
                        else
                        {
                            string key = "";
                            string value = "";

                            // A line without "=" gives an empty key and value. What follows the
                            // first "=" is kept, trimmed, so "a=b=c" gives value "b=c".
                            string[] arr = lineaLimpia.Split(new[] {"="}, 2, StringSplitOptions.None);
                            if (arr.Count() > 1)
                            {
                                key = arr[0].Trim();
                                value = arr[1].Trim();
                            }

                            Add(sec, key, value);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Each record gets this list as its parent.
        /// </summary>
        private IniRegister Add(string seccion, string key, string value)
        {
            var registro = new IniRegister(seccion, key, value, this);
            this.Add(registro);

            return registro;
        }
    }

    /// <summary>
    /// One key line of an INI file with its section, key and value, as built by ListIniRegister.
    /// </summary>
    public class IniRegister
    {
        private ListIniRegister _Parent;

        private string _Section;
        private string _Key;
        private string _Value;
        private bool _Valid;

        public IniRegister(string Section, string Key, string Value, ListIniRegister parent)
        {
            _Section = Section;
            _Key = Key;
            _Value = Value;
            _Valid = string.IsNullOrEmpty(_Key);

            _Parent = parent;
        }
        
        public string Section
        {
            get { return _Section; }
            set { _Section = value; }
        }
        public string Key
        {
            get { return _Key; }
            set { _Key = value; }
        }
        public string Value
        {
            get { return _Value; }
            set { _Value = value; }
        }

        /// <summary>
        /// Two records are equal when section, key and value all match by ordinal string
        /// comparison; the parent list is not compared.
        /// </summary>
        public override bool Equals(object obj)
        {
            var otro = obj as IniRegister;
            if (otro != null)
            {
                return _Section == otro._Section
                    && _Key == otro._Key
                    && _Value == otro._Value;
            }
            return false;
        }

    }
}
