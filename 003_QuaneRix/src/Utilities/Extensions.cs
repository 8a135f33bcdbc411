/*
 * Converts numeric text between separator styles of the current culture, cuts an article code at a
 * separator, writes an object as indented XML, and guesses a file's text encoding. GetEncoding
 * relies on StreamReader's byte-order-mark detection. GetTypeEncoding reads the whole file and
 * passes the bytes to GetFileEncoding, which first tries IsUTF8Bytes and then the UTF-16
 * byte-order marks.
 */
using System;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using System.IO;

namespace QuaneRix.Utilities
{
  public static class Extensions
  {
    /// <summary>
    /// Swaps separators that are used the other way round from the current culture. With decimal
    /// "." and group ",", "1.234,56" has its group mark after its decimal mark, so every "." is
    /// removed and "," becomes ".", giving "1234.56"; "1,5" becomes "1.5". A string like "1,234.56"
    /// is returned unchanged.
    /// </summary>
    public static string cambiarPuntoDecimal(this string strModifica)
    {
        string puntoDecimal =System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        string puntoSeparadorDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator;
        string strText = "";

        int posdp = strModifica.IndexOf(puntoDecimal);
        int posdsp = strModifica.IndexOf(puntoSeparadorDecimal);
        // A separator found at index 0 counts as absent, because both tests need a position above
        // 0.
        if (posdp>0 && posdsp>0)
        {
            if (posdsp>posdp)
            {
                strText = strModifica.Replace(puntoDecimal, "");
                strText = strText.Replace(puntoSeparadorDecimal, puntoDecimal);
            }
            else
            {
                strText = strModifica;
            }
        }
        else if (posdsp>0)
        {
            strText = strModifica.Replace(puntoDecimal, "");
            strText = strText.Replace(puntoSeparadorDecimal, puntoDecimal);
        }
        else
        {
            strText = strModifica;
        }
        return strText;
    }

    /// <summary>
    /// Each "." becomes the culture's decimal separator. The fraction is then copied as is, and a
    /// group separator goes before every third integer character counted from the right.
    /// </summary>
    public static string cultureNumberFormat(this string strModifica)
    {
        string punto_decimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        string punto_separador_decimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator;
        string strText = "";
        strText = strModifica.Replace(".", punto_decimal);
        bool encontro = false;
        string num_ret = "";
        int cntr = 0;
        // With decimal "," and group ".", "1234567.89" becomes "1234567,89". Walking from the end
        // builds ",89", then "567", ".", "234", ".", "1", giving "1.234.567,89".
        for (int i = strText.Length - 1; i >= 0; i--)
        {
            if (!encontro)
            {
                if (strText.Contains(punto_decimal))
                {
                    num_ret = strText[i].ToString() + num_ret;
                    if (strText[i].ToString() == punto_decimal)
                        encontro = true;
                }
                else
                    encontro = true;
            }
            // The decimal separator was already copied by the first branch on this same pass, so
            // it is excluded here.
            if (encontro && strText[i].ToString() != punto_decimal)
            {
                num_ret = strText[i].ToString() + num_ret;
                cntr++;
                if (cntr == 3)
                {
                    if (!string.IsNullOrEmpty(punto_separador_decimal))
                    {
                        num_ret = punto_separador_decimal + num_ret;
                    }
                    cntr = 0;
                }
            }
        }
        // A digit count that is a multiple of three leaves a leading group separator; "123456"
        // gives ".123.456" before this cut.
        if (num_ret.StartsWith(punto_separador_decimal))
        {
            num_ret = num_ret.Substring(1, num_ret.Length - 1);
        }
        // A minus sign counts as a character for grouping, so "-123" first yields "-.123", which
        // this replace turns back into "-123".
        num_ret = num_ret.Replace("-" + punto_separador_decimal, "-");
        strText = num_ret;

        return strText;
    }

    /// <summary>
    /// Keeps the text before the first patron. The split drops empty pieces, so "ABC-01" with "-"
    /// gives "ABC" and "-ABC" also gives "ABC".
    /// </summary>
    public static string formatearCodigoArticulo(this string code, string patron)
    {
        if (code.Contains(patron)) 
        { 
            string[] codArr = code.Split(new string[] { patron }, StringSplitOptions.RemoveEmptyEntries);
            code = codArr[0];
        }
        return code;
    }

    /// <summary>
    /// The serializer uses the runtime type of obj, and Encoding.Default is used when enc is null.
    /// </summary>
    public static void SerializeObject<T>(this String path, T obj, Encoding enc = null)
    {
        Encoding _enc = enc == null ? Encoding.Default : enc;
        XmlSerializer serializer = new XmlSerializer(obj.GetType());
        using (XmlTextWriter wr = new XmlTextWriter(path, _enc))
        {
            wr.Formatting = System.Xml.Formatting.Indented;
            serializer.Serialize(wr, obj);
        }
    }    	

    /// <summary>
    /// Returns the encoding named by a byte-order mark, or ISO-8859-1 for an existing file without
    /// one. An empty name or a missing file gives Encoding.Default.
    /// </summary>
    public static Encoding GetEncoding(this string filename)
    {
        // Read the BOM
        Encoding _eng = null;
        if (!string.IsNullOrEmpty(filename))
        {
            if (File.Exists(filename))
            {
                using (StreamReader r = new StreamReader(filename, Encoding.GetEncoding("ISO-8859-1"), true))
                {
                    // StreamReader checks the byte-order mark only on its first read, so
                    // CurrentEncoding is meaningful only after one character has been read.
                    if (r.Peek() >= 0) r.Read();
                    _eng = r.CurrentEncoding;
                }
            }
        }
        return _eng == null ? Encoding.Default : _eng;
    }

    public static Encoding GetTypeEncoding(this string fileName)
    {
        FileStream filer = new FileStream(fileName, FileMode.Open, FileAccess.Read);
        Encoding encoding = GetFileEncoding(filer);
        filer.Close();
        return encoding;
    }
    
    /// <summary>
    /// Bytes that form valid UTF-8 give UTF8; this includes plain ASCII, an empty file and a UTF-8
    /// byte-order mark. Otherwise FE FF gives big-endian UTF-16 and FF FE gives little-endian
    /// UTF-16, and anything else keeps Encoding.Default.
    /// </summary>
    private static Encoding GetFileEncoding(FileStream fs)
    {
        Encoding reVal = Encoding.Default;

        BinaryReader r = new BinaryReader(fs, Encoding.Default);
        int longitud;
        int.TryParse(fs.Length.ToString(), out longitud);
        byte[] ss = r.ReadBytes(longitud);
        if (IsUTF8Bytes(ss) || (ss[0] == 0xEF && ss[1] == 0xBB && ss[2] == 0xBF))
        {
            reVal = Encoding.UTF8;
        }
        else if (ss[0] == 0xFE && ss[1] == 0xFF)
        {
            reVal = Encoding.BigEndianUnicode;
        }
        else if (ss[0] == 0xFF && ss[1] == 0xFE)
        {
            reVal = Encoding.Unicode;
        }
        r.Close();
        return reVal;

    }

    private static bool IsUTF8Bytes(byte[] data)
    {

        int charByteCounter = 1;
        byte curByte;
        for (int i = 0; i < data.Length; i++)
        {
            curByte = data[i];
            if (charByteCounter == 1)
            {
                if (curByte >= 0x80)
                {
                    // Counts the leading 1 bits of a lead byte. 0xC3 gives 2, so one continuation
                    // byte must follow. A stray continuation byte such as 0xA9 leaves the count at
                    // 1 and is rejected, and so are 0xFE and 0xFF, which count more than six.
                    while (((curByte <<= 1) & 0x80) != 0)
                    {
                        charByteCounter++;
                    }
                    if (charByteCounter == 1 || charByteCounter > 6)
                    {
                        return false;
                    }
                }
            }
            else
            {
                // Each continuation byte must match 10xxxxxx.
                if ((curByte & 0xC0) != 0x80)
                {
                    return false;
                }
                charByteCounter--;
            }
        }
        // Data that ends in the middle of a multi-byte sequence is not UTF-8.
        if (charByteCounter > 1)
        {
            return false;
        }
        return true;
    }
  }
}
