/*
 * Plugin type with an Appli field that the empty constructor leaves unset.
 */
using KD.SDK;

namespace MelbeRo
{
    public class Plugin
    {
        private Appli _Appli;

        public Plugin()
        {
        }
    }
}
