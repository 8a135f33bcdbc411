using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BriroNia.Tests
{
    /// <summary>
    /// Answers the modal dialogs the plug-in opens during a test: each MessageBox is noted and
    /// accepted, and any other form is handed to Responde.
    /// </summary>
    public sealed class Dialogos : IDisposable
    {
        public readonly List<string> Mensajes = new List<string>();
        public Action<Form> Responde;
        private readonly HashSet<Form> _Atendidos = new HashSet<Form>();
        private readonly Timer _Timer = new Timer { Interval = 100 };

        public Dialogos()
        {
            _Timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    // Answered from the message loop, so that a dialog that opens another one
                    // leaves the timer free to answer that one too.
                    if (f.Modal && f.Visible && _Atendidos.Add(f))
                        f.BeginInvoke(new Action<Form>(Atiende), f);
                }
            };
            _Timer.Start();
        }

        private void Atiende(Form f)
        {
            if (f.GetType().Name == "MessageBoxForm")
            {
                Mensajes.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                f.Controls.OfType<Button>().First().PerformClick();
            }
            else
            {
                Responde(f);
            }
        }

        public static T Control<T>(Control padre, string nombre) where T : Control
        {
            return (T)padre.Controls.Find(nombre, true)[0];
        }

        public void Dispose()
        {
            _Timer.Stop();
            _Timer.Dispose();
        }
    }
}
