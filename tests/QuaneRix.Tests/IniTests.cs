/*
 * Tests the INI reader and writer, the configuration wrapper, the Environment class that resolves
 * catalogue folders, and string extensions for numbers, article codes and file encodings. Each
 * test works on files it writes itself. Fichero writes the given text to a fresh temporary file
 * and returns its path.
 */
using System.IO;
using QuaneRix.Application;
using QuaneRix.Utilities;
using Xunit;

namespace QuaneRix.Tests
{
    public class IniTests
    {
        private static string Fichero(string texto)
        {
            string ruta = Path.GetTempFileName();
            File.WriteAllText(ruta, texto);
            return ruta;
        }

        [Fact]
        public void IniDataLeeSeccionesYEscribe()
        {
            string ruta = Fichero("suelto=1\n[Main]\nA=1\nB=x=y\n\n[Otra]\nA=2\n");
            var ini = new IniData(ruta);

            // The "suelto" line comes before any header and belongs to no section, so only Main
            // and Otra are counted.
            Assert.Equal(2, ini.Count);
            Assert.Equal("1", ini["[Main]"]["A"]);
            // A section name is accepted with or without brackets. A value is split at the first
            // '=', so B keeps "x=y".
            Assert.Equal("x=y", ini["Main"]["B"]);
            Assert.Equal("2", ini["Otra"]["A"]);
            // A missing key gives "" and a missing section gives null.
            Assert.Equal("", ini["Main"]["Falta"]);
            Assert.Null(ini["Nada"]);

            ini["Main"]["A"] = "9";
            ini["Main"]["Nueva"] = "no";
            ini["Otra"].AddKeyValue("C=3");
            ini.WriteFile();
            // The file is written with no "suelto" line and no blank line. The key set through the
            // indexer on a name it lacked ("Nueva") is not written, while the one added with
            // AddKeyValue is.
            Assert.Equal(new[] { "[Main]", "A=9", "B=x=y", "[Otra]", "A=2", "C=3" }, File.ReadAllLines(ruta));
        }

        [Fact]
        public void IniConfigLeeYEscribe()
        {
            string ruta = Fichero("[Config]\nIdioma=es\n[Remote]\nCatalogsDir=\n");
            var config = new IniConfig(ruta);

            // With no section given, the value is read from [Config].
            Assert.Equal("es", config.GetConfigValue("Idioma"));
            Assert.True(config.UltimoValorRecuperadoOK);
            Assert.True(config.SetConfigValueWithEqReWrite("Config", "Idioma", "en"));
            Assert.Equal("en", new IniConfig(ruta).GetConfigValue("Config", "Idioma"));
            // Writing to a section the file lacks returns false. Reading from it gives "", and the
            // last-read flag becomes false.
            Assert.False(config.SetConfigValue("Falta", "X", "1"));
            Assert.Equal("", config.GetConfigValue("Falta", "X"));
            Assert.False(config.UltimoValorRecuperadoOK);

            // The plug-in's own file, in the working folder.
            File.WriteAllText("PluginConfig.ini", "[Config]\nIdioma=es\n");
            try
            {
                // The parameterless constructor works on PluginConfig.ini in the working folder,
                // as reading that path back shows.
                Assert.True(new IniConfig().SetConfigValueWithEqReWrite("Config", "Idioma", "en"));
                Assert.Equal("en", new IniConfig("PluginConfig.ini").GetConfigValue("Idioma"));
            }
            finally
            {
                File.Delete("PluginConfig.ini");
            }
        }

        [Fact]
        public void IniConfigRecurreALasLineasDeSuSeccion()
        {
            // "Clave = valor" is stored by IniData under "Clave ", so only the raw lines find it.
            string ruta = Fichero("[Otra]\nRuta = otra\n[Config]\nRuta = c:\\datos\nFalta = c\nClave = a=b\n");
            var config = new IniConfig(ruta);

            // With no section given, [Config] is used, not the earlier [Otra]. The space after '='
            // stays in the value.
            Assert.Equal(" c:\\datos", config.GetConfigValue("Ruta"));
            Assert.Equal(" a=b", config.GetConfigValue("Clave"));
            Assert.Equal(" otra", config.GetConfigValue("Otra", "Ruta"));
            // The scan ends at the next section's header.
            Assert.Equal("", config.GetConfigValue("Otra", "Falta"));
        }

        [Fact]
        public void EntornoResuelveCarpetaDeCatalogos()
        {
            string local = Path.Combine(Path.GetTempPath(), "local");
            string remota = Path.GetDirectoryName(Path.GetTempFileName());
            string nombre = Path.GetRandomFileName() + ".ini";
            File.WriteAllText(Environment.Location + nombre,
                "[VelleRel]\nCatalogsDir=" + local + "\n[Remote]\nCatalogsDir=" + remota + "\n");

            var entorno = new Environment(nombre);
            char sep = Path.DirectorySeparatorChar;
            Assert.EndsWith(sep.ToString(), Environment.Location);
            // Each folder comes back with a separator appended. The local one comes from
            // [VelleRel], the remote one from [Remote].
            Assert.Equal(local + sep, entorno.CatalogsLocalDir);
            Assert.Equal(remota + sep, entorno.CatalogsDir);

            File.WriteAllText(Environment.Location + nombre,
                "[VelleRel]\nCatalogsDir=" + local + "\n[Remote]\nCatalogsDir=/no/existe\n");
            // When the remote folder does not exist, CatalogsDir falls back to the local folder.
            Assert.Equal(local + sep, new Environment(nombre).CatalogsDir);
            File.Delete(Environment.Location + nombre);
        }

        [Fact]
        public void ExtensionesDeNumerosYCodigos()
        {
            var formato = System.Globalization.CultureInfo.CurrentCulture.NumberFormat;
            double valor;
            foreach (string texto in new[] { "-123", "-123456.25", "1234567.5", "12" })
            {
                // cultureNumberFormat rewrites invariant-format text into the current culture, so
                // parsing it back gives the same number, for example -123456.25.
                Assert.True(double.TryParse(texto.cultureNumberFormat(), System.Globalization.NumberStyles.Any, formato, out valor));
                Assert.Equal(double.Parse(texto, System.Globalization.CultureInfo.InvariantCulture), valor);
            }
            Assert.Equal("AB", "AB-12".formatearCodigoArticulo("-"));
            // The result is the part before the separator, or the part after it when nothing comes
            // before it.
            Assert.Equal("12", "-12".formatearCodigoArticulo("-"));

            string ruta = Path.GetTempFileName();
            File.WriteAllText(ruta, "ñ", new System.Text.UTF8Encoding(true));
            Assert.Equal(System.Text.Encoding.UTF8.WebName, ruta.GetEncoding().WebName);
            // A UTF-8 file with a BOM is recognised as UTF-8. A path with no file gives
            // Encoding.Default.
            Assert.Equal(System.Text.Encoding.Default, "/no/existe".GetEncoding());
            // A UTF-16 file that starts with "[", and a single-byte one that ends in "é".
            File.WriteAllText(ruta, "[Config]", new System.Text.UnicodeEncoding(false, true));
            Assert.Equal(System.Text.Encoding.Unicode, ruta.GetTypeEncoding());
            File.WriteAllBytes(ruta, new byte[] { 0x63, 0x61, 0x66, 0xE9 });
            // A four-byte file with no BOM gives Encoding.Default.
            Assert.Equal(System.Text.Encoding.Default, ruta.GetTypeEncoding());
        }
    }
}
