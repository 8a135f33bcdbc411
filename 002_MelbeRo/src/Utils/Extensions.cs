/*
 * String helpers for splitting, quote trimming, capitalizing and whole-word matching, plus a modal
 * Windows Forms text prompt. MySplit returns one field, or an empty string when the index is out
 * of range. ContainsWord matches only whole words produced by ExtractWords, never substrings.
 */
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Windows.Forms;

namespace MelbeRo.Utils {
    public static class Extensions {

        /// <summary>
        /// Empty pieces are dropped by default, unlike MySplit, so "a;;b" gives two entries.
        /// </summary>
        public static string[] MySplitAll( this String lineaStr, string separador = ";", StringSplitOptions options = StringSplitOptions.RemoveEmptyEntries )
        {
            return lineaStr.Split( new string[] { separador }, options );
        }

        /// <summary>
        /// Función para devolver un el texto de un split en un cierto indice
        /// </summary>
        /// <param name="lineaStr">String origen</param>
        /// <param name="indiceSplit">La posición que debe devolver</param>
        /// <param name="separador">El separador</param>
        /// <returns>El string en la posición establecida</returns>
        public static string MySplit( this String lineaStr, int indiceSplit, string separador = ";", StringSplitOptions options = StringSplitOptions.None )
        {
            string[] values = lineaStr.Split( new string[] { separador }, options );
            // Empty entries are kept by default so positions stay stable: "a;;b" with index 2
            // gives "b", while index 5 or -1 gives an empty string.
            if ( indiceSplit >= 0 && values.Count() > indiceSplit )
            {
                return values[indiceSplit];
            }

            return "";
        }

        /// <summary>
        /// Removes at most one quote from each end, checked separately. A value with only a leading
        /// quote loses just that one, and a lone quote character becomes empty.
        /// </summary>
        public static string QuitarComillas( this string quitarComillas )
        {
            string returnQuitarComillas = quitarComillas;
            if ( returnQuitarComillas.StartsWith( "\"" ) )
            {
                returnQuitarComillas = returnQuitarComillas.Substring( 1 );
            }
            if ( returnQuitarComillas.EndsWith( "\"" ) )
            {
                returnQuitarComillas = returnQuitarComillas.Substring( 0, returnQuitarComillas.Length - 1 );
            }
            return returnQuitarComillas;
        }

        public static string QuitarPrimerEspacioYCapitalizaPrimeraLetra( this string input )
        {
            switch ( input )
            {
                case null: return input;
                case "": return input;
                // Both ends are trimmed before the first character is uppercased, and the rest
                // keeps its case: "  hola mundo " gives "Hola mundo".
                default: input = input.Trim();
                    if ( !string.IsNullOrEmpty( input ) )
                    {
                        return input.First().ToString().ToUpper() + input.Substring( 1 );
                    }
                    else
                    {
                        return input;
                    }
            }
        }

        public static bool ContainsWord( this string contains, string contained, bool caseSensitive = false )
        {
            if ( caseSensitive )
            {
                return ( contains.ExtractWords().Contains( contained ) );
            }
            else
            {
                // Both sides are lowercased, so "Size(LMIN=5)" contains "lmin": the default
                // separators split it into Size, LMIN and 5.
                return ( contains.ExtractWords().Where( x => x.ToLower() == contained.ToLower() ).Any() );
            }
        }

        public static string[] ExtractWords( this string extract, string separators = ",()=[] " )
        {
            return extract.Split( separators.ToCharArray(), StringSplitOptions.RemoveEmptyEntries );
        }

        public static string[] ExtractWords( this string extract, string[] separators )
        {
            return extract.Split( separators, StringSplitOptions.RemoveEmptyEntries );
        }

        /// <summary>
        /// Crear un cuadro de dialogo
        /// </summary>
        /// <param name="text">Texto del mensaje</param>
        /// <param name="caption">Texto del cuadro de diálogo</param>
        /// <returns>El texto que introduzca el usuario</returns>
        public static string PromptDialog( this Form prompt, string text, string caption, char passwordChar = ' ' )
        {
            // The Form the method is called on is replaced by a new one, so only text, caption and
            // passwordChar shape the dialog.
            prompt = new Form()
            {
                Width = 500,
                Height = 150,
                FormBorderStyle = FormBorderStyle.FixedDialog,
                Text = caption,
                StartPosition = FormStartPosition.CenterScreen
            };

            Label textLbl = new Label() { Left = 50, Top = 20, Text = text, AutoSize = false, Width = 400 };

            TextBox textInputTB = new TextBox() { Left = 50, Top = 50, Width = 400 };
            // A space means no masking; any other character hides what is typed.
            if ( passwordChar != (char)' ' )
                textInputTB.PasswordChar = passwordChar;

            Button confirmationBtn = new Button()
            {
                Text = "Ok",
                Left = 350,
                Width = 100,
                Top = 70,
                DialogResult = DialogResult.OK
            };

            // The button's DialogResult of OK makes ShowDialog return OK once the click closes the
            // form.
            confirmationBtn.Click += ( sender, e ) => { prompt.Close(); };

            prompt.Controls.Add( textInputTB );
            prompt.Controls.Add( confirmationBtn );
            prompt.Controls.Add( textLbl );
            prompt.AcceptButton = confirmationBtn;

            // Closing the window any other way gives an empty string, just like an empty entry.
            if ( prompt.ShowDialog() != DialogResult.OK )
            {
                return "";
            }

            return textInputTB.Text;
        }
    }
}
