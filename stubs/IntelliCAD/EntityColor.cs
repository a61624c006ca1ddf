// Stand-in for the host's Teigha colour class (Teigha.Colors.EntityColor, part of the host that is
// not rebuilt): only LookUpAci, the nearest index in the AutoCAD Color Index palette.
using System;
using System.Linq;

namespace Teigha.Colors
{
    public class EntityColor
    {
        /// <summary>The index 1..255 whose palette colour is nearest to r, g, b; on a tie the lower
        /// index wins, so pure red gives 1, not 10.</summary>
        public static short LookUpAci(byte r, byte g, byte b)
        {
            short best = 1;
            int bestDistance = int.MaxValue;
            for (short i = 1; i < 256; i++)
            {
                int[] c = Aci(i);
                int d = (c[0] - r) * (c[0] - r) + (c[1] - g) * (c[1] - g) + (c[2] - b) * (c[2] - b);
                if (d < bestDistance) { best = i; bestDistance = d; }
            }
            return best;
        }

        /// <summary>The palette by its rule: 1-6 the hues 0, 60 .. 300 degrees, 7 white, 8 and 9
        /// greys; 10-249 the hues in 15 degree steps, each at brightness 100, 80, 60, 50 and 30 %,
        /// even indexes fully saturated and odd ones half; 250-255 a grey ramp up to white.</summary>
        static int[] Aci(int i)
        {
            if (i >= 7 && i <= 9 || i >= 250)
            {
                int grey = i == 7 ? 255 : i == 8 ? 128 : i == 9 ? 192 : 51 + (i - 250) * 204 / 5;
                return new[] { grey, grey, grey };
            }
            double hue = i < 7 ? (i - 1) * 60 : (i / 10 - 1) * 15;
            double value = i < 7 ? 255 : 255 * new[] { 10, 8, 6, 5, 3 }[i % 10 / 2] / 10;
            double saturation = i >= 10 && i % 2 == 1 ? 0.5 : 1;
            // HSV to RGB: channel n (5 red, 3 green, 1 blue) falls off as the hue moves away.
            return new[] { 5, 3, 1 }.Select(n =>
            {
                double k = (n + hue / 60) % 6;
                return (int)(value * (1 - saturation * Math.Max(0, Math.Min(Math.Min(k, 4 - k), 1))));
            }).ToArray();
        }
    }
}
