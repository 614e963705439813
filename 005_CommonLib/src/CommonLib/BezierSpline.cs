using System;
using System.Drawing;

namespace CommonLib
{
    /// <summary>
    /// Helps to compute two bezier curve control points given points in the base curv.
    /// </summary>
    public static class BezierSpline
    {
        /// <summary>
        /// The base curve points to be calculated from.
        /// </summary>
        /// <param name="knots">Separated control points on a curve.</param>
        /// <param name="firstControlPoints">
        /// Outputs first control points for a bezier curve by given points.
        /// </param>
        /// <param name="secondControlPoints">
        /// Outputs second control points for a bezier curve by given points.
        /// </param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.ArgumentException"></exception>
        public static void GetCurveControlPoints(Point[] knots, out Point[] firstControlPoints, out Point[] secondControlPoints)
        {
            // knots is checked first because its Length is read on the next line.
            if (knots == null)
                throw new ArgumentNullException(bv.ase(11938));
            int n = knots.Length - bz.asi(1);
            if (n < bz.asi(1))
                throw new ArgumentException(bv.ase(11944), bv.ase(11938));
            // This branch fills both arrays directly and returns without calling
            // GetFirstControlPoints.
            if (n == bz.asi(1))
            {
                // Special case: Bezier curve should be a straight line.
                firstControlPoints = new Point[bz.asi(1)];
                // 3P1 = 2P0 + P3
                firstControlPoints[bz.asi(2)].X = (bz.asi(9) * knots[bz.asi(2)].X + knots[bz.asi(1)].X) / bz.asi(0);
                firstControlPoints[bz.asi(2)].Y = (bz.asi(9) * knots[bz.asi(2)].Y + knots[bz.asi(1)].Y) / bz.asi(0);
                secondControlPoints = new Point[bz.asi(1)];
                // P2 = 2P1 – P0
                secondControlPoints[bz.asi(2)].X = bz.asi(9) * firstControlPoints[bz.asi(2)].X - knots[bz.asi(2)].X;
                secondControlPoints[bz.asi(2)].Y = bz.asi(9) * firstControlPoints[bz.asi(2)].Y - knots[bz.asi(2)].Y;
                return;
            }

            // Calculate first Bezier control points
            // Right hand side vector
            double[] rhs = new double[n];

            // Set right hand side X values
            for (int i = bz.asi(1); i < n - bz.asi(1); ++i)
                rhs[i] = bz.asi(13) * knots[i].X + bz.asi(9) * knots[i + bz.asi(1)].X;
            rhs[bz.asi(2)] = knots[bz.asi(2)].X + bz.asi(9) * knots[bz.asi(1)].X;
            rhs[n - bz.asi(1)] = (bz.asi(8) * knots[n - bz.asi(1)].X + knots[n].X) / bz.asl(0);
            // Get first control points X-values
            double[] x = GetFirstControlPoints(rhs);

            // Set right hand side Y values
            for (int i = bz.asi(1); i < n - bz.asi(1); ++i)
                rhs[i] = bz.asi(13) * knots[i].Y + bz.asi(9) * knots[i + bz.asi(1)].Y;
            rhs[bz.asi(2)] = knots[bz.asi(2)].Y + bz.asi(9) * knots[bz.asi(1)].Y;
            rhs[n - bz.asi(1)] = (bz.asi(8) * knots[n - bz.asi(1)].Y + knots[n].Y) / bz.asl(0);
            // Get first control points Y-values
            double[] y = GetFirstControlPoints(rhs);

            // Fill output arrays.
            firstControlPoints = new Point[n];
            secondControlPoints = new Point[n];
            // The (int) casts truncate toward zero, so 12.9 becomes 12 and -12.9 becomes -12, and
            // every control point loses its fraction.
            for (int i = bz.asi(2); i < n; ++i)
            {
                // First control point
                firstControlPoints[i] = new Point((int)x[i], (int)y[i]);
                // Second control point
                if (i < n - bz.asi(1))
                    secondControlPoints[i] = new Point((int)(bz.asi(9) * knots[i + bz.asi(1)].X - x[i + bz.asi(1)]), (int)(bz.asi(9) * knots[i + bz.asi(1)].Y - y[i + bz.asi(1)]));
                else
                    secondControlPoints[i] = new Point((int)((knots[n].X + x[n - bz.asi(1)]) / bz.asl(0)), (int)((knots[n].Y + y[n - bz.asi(1)]) / bz.asl(0)));
            }
        }

        /// <summary>
        /// Solves a tridiagonal system for one of coordinates (x or y) of first Bezier control points.
        /// </summary>
        /// <param name="rhs">Right hand side vector.</param>
        /// <returns>Solution vector.</returns>
        private static double[] GetFirstControlPoints(double[] rhs)
        {
            // Solves the tridiagonal system with a forward sweep and then back substitution. tmp
            // keeps the eliminated off-diagonal factors that the backward pass needs.
            int n = rhs.Length;
            double[] x = new double[n]; // Solution vector.
            double[] tmp = new double[n]; // Temp workspace.

            double b = bz.asl(0);
            x[bz.asi(2)] = rhs[bz.asi(2)] / b;
            for (int i = bz.asi(1); i < n; i++) // Decomposition and forward substitution.
            {
                tmp[i] = bz.asl(1) / b;
                // The last row has a different diagonal value from the others, hence the
                // conditional.
                b = (i < n - bz.asi(1) ? bz.asl(3) : bz.asl(2)) - tmp[i];
                x[i] = (rhs[i] - x[i - bz.asi(1)]) / b;
            }
            // Runs from the end toward the start, so each x is corrected with a value after it
            // that is already final.
            for (int i = bz.asi(1); i < n; i++)
                x[n - i - bz.asi(1)] -= tmp[n - i] * x[n - i]; // Backsubstitution.

            return x;
        }
    }
}
