/*
 * Loads an INI-style text file into a list of sections with their key/value lines, and writes them
 * back. The constructor reads each line once: a bracketed line opens a new Section, and a line
 * holding "=" is added to the latest section. Such lines that come before any section are dropped,
 * and so are lines of any other kind, such as comments and blanks. WriteFile emits only section
 * headers and KeyValueProp texts. A KeyValue keeps its raw line in step with its Key and Value, so
 * edits made through the indexers change what gets written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

namespace QuaneRix.Utilities
{
    #region IniData
    public class IniData : List<Section>
    {
        #region Properties

        private string _FileName;
        private KeyValueList _KeyValues;

        /// <summary>
        /// Looks a section up by its bracketed form first, then by the bare name with brackets
        /// stripped and whitespace trimmed. "[Main]", "Main" and " [Main] " all find the section
        /// Main. When names repeat, the first match wins, and an unknown name gives null.
        /// </summary>
        public Section this[string index]
        {
            get
            {
                Section sec = this.Where(x => x.SectionFileValue == index).FirstOrDefault();
                if (sec == null)
                {
                    sec = this.Where(x => x.SectionValue == index.Replace("[", "").Replace("]", "").Trim()).FirstOrDefault();
                }
                return sec;
            }
        }

        /// <summary>
        /// Created on first access. Neither the constructor nor WriteFile reads or fills this list.
        /// </summary>
        public KeyValueList KeyValues
        {
            get
            {
                if (_KeyValues == null)
                    _KeyValues = new KeyValueList();
                return _KeyValues;
            }
            set
            {
                _KeyValues = value;
            }
        }

        #endregion

        #region Constructor

        public IniData(string fileName)
        {
            _FileName = fileName;
            Section section = null;

            List<string> fileData = File.ReadAllLines(fileName).ToList();
            for (int i = 0; i < fileData.Count; i++)
            {
                string newLine = fileData[i];
                if (CheckSection(newLine))
                {
                    section = new Section(newLine);
                    this.Add(section);
                }
                // A line like "[a=b]" passes both tests. It opens a section and is also stored in
                // it, with key "[a" and value "b]".
                if (CheckKeyValuePair(newLine))
                {
                    if (section != null)
                        section.AddKeyValue(newLine);
                }
            }
        }

        #endregion

        #region Method

        /// <summary>
        /// Writes to file when one is given, otherwise back to the loaded file. With no encoding,
        /// File.WriteAllLines uses its default, UTF-8 without a byte-order mark.
        /// </summary>
        public void WriteFile(String file = "", Encoding enc=null)
        {

            List<string> strFileData = new List<string>();

            foreach (Section section in this)
            {
                // The header is rebuilt from the stored name, so spacing inside the original
                // brackets is not kept.
                strFileData.Add(section.SectionFileValue);
                foreach (KeyValue keyVal in section.KeyValues)
                {
                    strFileData.Add(keyVal.KeyValueProp);
                }
            }
            if (enc == null)
                File.WriteAllLines((!String.IsNullOrEmpty(file)) ? file : _FileName, strFileData.ToArray());
            else
                File.WriteAllLines((!String.IsNullOrEmpty(file)) ? file : _FileName, strFileData.ToArray(), enc);

        }
        #endregion

        #region Helpers

        private bool CheckSection(string newLine)
        {
            // Surrounding whitespace is ignored, so "  [Main]  " counts as a section line.
            return newLine.Trim().StartsWith("[") && newLine.Trim().EndsWith("]");
            
        }

        private bool CheckKeyValuePair(string newLine)
        {
            return newLine.Trim().Contains("=");
        }

        #endregion
    }

    #endregion
    #region Section
    public class Section
    {
        #region Properties

        private string _Section;
        private KeyValueList _KeyValues;
        
        public string SectionValue
        {
            get
            {
                return _Section;
            }
            set
            {
                _Section = value;
            }
        }

        /// <summary>
        /// The getter adds brackets around the stored name. The setter strips every "[" and "]" and
        /// trims, so " [Main] " stores "Main".
        /// </summary>
        public string SectionFileValue
        {
            get
            {
                return "[" + _Section + "]";
            }
            set
            {
                _Section = value.Replace("[", "").Replace("]", "").Trim();
            }
        }

        public KeyValueList KeyValues
        {
            get
            {
                return _KeyValues;
            }
            set
            {
                _KeyValues = value;
            }
        }

        /// <summary>
        /// Keys match exactly, case-sensitively and untrimmed, so a line "Port = 80" is found only
        /// as "Port ". A missing key reads as "", and setting a missing key is ignored rather than
        /// adding it.
        /// </summary>
        public string this[string key]
        {
            get
            {
                KeyValue kv = _KeyValues.Where(x => x.Key == key).FirstOrDefault();
                string val="";
                if (kv!=null)
                    val= kv.Value;
                return val;
            }
            set
            {
                KeyValue kv = _KeyValues.Where(x => x.Key == key).FirstOrDefault();
                if (kv != null)
                    kv.Value = value;

            }
        }

        #endregion

        #region Constructor

        public Section(string section)
        {
            _KeyValues = new KeyValueList();
            _Section = section.Replace("[", "").Replace("]", "").Trim();
        }

        #endregion

        #region Method

        /// <summary>
        /// Returns null, and adds nothing, when the text holds no "=".
        /// </summary>
        public KeyValue AddKeyValue(string keyValue)
        {
            KeyValue kv = new KeyValue(keyValue);
            if (kv.Parse)
            {
                _KeyValues.Add(kv);
            }
            else
                kv = null;
            return kv;
        }
        #endregion
    }
    #endregion
    #region KeyValueList
    /// <summary>
    /// When keys repeat, the first match wins; a missing key gives "".
    /// </summary>
    public class KeyValueList : List<KeyValue>
    {
        public string this[string key]
        {
            get
            {
                KeyValue kv = this.Where(x => x.Key == key).FirstOrDefault();
                string val = "";
                if (kv != null)
                    val = kv.Value;
                return val;
            }
        }
    }
    #endregion
    #region KeyValue
    public class KeyValue
    {
        #region Properties

        private string _KeyValueProp;
        private string _Key;
        private string _Value;
        
        public string KeyValueProp
        {
            get
            {
                return _KeyValueProp;
            }
            set
            {
                _KeyValueProp = value;
                SplitKeyValueProp();
            }
        }

        public string Key
        {
            get
            {
                return _Key;
            }
            set
            {
                _Key = value;
                // Changing Key or Value rebuilds the raw line as "Key=Value", which is the text
                // WriteFile emits. A line read as "a = b" that is then given the value "c" is
                // written as "a =c".
                _KeyValueProp = String.Format("{0}={1}", _Key,_Value);
            }
        }

        public string Value
        {
            get
            {
                return _Value;
            }
            set
            {
                _Value = value;
                _KeyValueProp = String.Format("{0}={1}", _Key, _Value);

            }
        }

        /// <summary>
        /// Only lines holding "=" count as parsed; the empty default constructor gives false.
        /// </summary>
        public Boolean Parse
        {
            get
            {
                return _KeyValueProp == null ? false : _KeyValueProp.Contains('=');
            }
        }

        #endregion

        #region Constructor
        public KeyValue()
        {
            _KeyValueProp = "";
            _Key = "";
            _Value = "";
        }

        public KeyValue(string keyValue)
        {
            _KeyValueProp = keyValue;
            SplitKeyValueProp();
        }
        #endregion

        #region Helper
        /// <summary>
        /// The text is split at the first "=" and is not trimmed. "a = b=c" gives the key "a " and
        /// the value " b=c". Without an "=", Key and Value keep their earlier contents.
        /// </summary>
        private void SplitKeyValueProp()
        {
            string[] keyValuePair = _KeyValueProp.Split(new[] { '=' }, 2);
            if (keyValuePair.Count() > 1)
            {
                _Key = keyValuePair[0];
                _Value = keyValuePair[1];
            }
        }
        #endregion

    }
    #endregion
}
