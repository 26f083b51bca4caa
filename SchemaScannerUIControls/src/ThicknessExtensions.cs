/*
 * Scales all four sides of a WPF Thickness by one factor, returning a new Thickness and leaving
 * the input untouched.
 */
using System;
using System.Windows;

namespace SchemaScannerUIControls
{
    public static class ThicknessExtensions
    {
        public static Thickness Multiply(this Thickness thickness, double scale)
        {
            return new Thickness(
                thickness.Left * scale,
                thickness.Top * scale,
                thickness.Right * scale,
                thickness.Bottom * scale
            );
        }

        public static Thickness Divide(this Thickness thickness, double divisor)
        {
            // Double division by zero would quietly give Infinity or NaN sides (2.0 / 0 is
            // Infinity), so zero is rejected with an exception instead.
            if (divisor == 0)
            {
                throw new DivideByZeroException("Cannot divide Thickness by zero.");
            }
            return new Thickness(
                thickness.Left / divisor,
                thickness.Top / divisor,
                thickness.Right / divisor,
                thickness.Bottom / divisor
            );
        }
    }
}
