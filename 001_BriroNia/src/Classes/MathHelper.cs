using System;

namespace BriroNia.Classes
{
    public static class MathHelper
    {
        /// <summary>
        /// Ángulo en grados (un decimal) entre los lados li y ld, opuesto a la diagonal d (teorema
        /// del coseno); 0 si falta alguna medida.
        /// </summary>
        public static double CalcularAG(int li, int ld, int d)
        {
            double constRad = 180 / Math.PI;
            if (li <= 0 || ld <= 0 || d <= 0)
                return 0;
            return Math.Round(constRad * Math.Acos(
                    (Math.Pow(li, 2) + Math.Pow(ld, 2) - Math.Pow(d, 2)) /
                    (2 * (double)li * (double)ld)), 1);
        }

        /// <summary>
        /// Ángulo en grados (un decimal) del frente de un chaflán cuyos costados miden ci y cd en
        /// un mueble de ese ancho; 0 si falta alguna medida.
        /// </summary>
        public static double CalcularAGChaflan(int ci, int cd, int ancho)
        {
            if (ci <= 0 || cd <= 0 || ancho <= 0)
                return 0;
            return Math.Round(180 / Math.PI * Math.Atan2(Math.Abs(ci - cd), ancho), 1);
        }
    }
}
