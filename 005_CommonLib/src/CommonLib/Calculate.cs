/*
 * Scales an angle by factors from bz; PointAtAngle passes the DegreesToRadians result to Math.Cos
 * and Math.Sin.
 */
using System;

namespace CommonLib
{
    internal static class Calculate
    {
        public static Double DegreesToRadians(Double angle)
        {
            return bz.asl(32) * angle;
        }

        public static Double RadiansToDegrees(Double angle)
        {
            return angle * bz.asl(7) / bz.asl(6);
        }
    }
}
