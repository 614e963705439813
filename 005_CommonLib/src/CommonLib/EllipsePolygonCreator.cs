using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;


namespace CommonLib
{
    public static class EllipsePolygonCreator
    {
        /// <summary>
        /// Create an enumerable of points describing an ellipse 
        /// </summary>
        /// <param name="maxAngleErrorRadians">The maximimum angle of the produced polygon</param>
        /// <param name="width">Width of the ellipse</param>
        /// <param name="height">Height of the ellipse</param>
        /// <returns>An enumerable of points describing an ellipse</returns>
        public static IEnumerable<PointF> CreateEllipsePoints(double maxAngleErrorRadians, double width, double height)
        {
            return CreateEllipseAngles(maxAngleErrorRadians, width, height).Select(a => CreatePoint(a, width, height));
        }

        /// <summary>
        /// Create the recursively angles describing the polygon points
        /// </summary>
        private static IEnumerable<double> CreateEllipseAngles(double maxAngle, double width, double height)
        {
            var angles = CreateAngleSelectRangeRec(0, Math.PI / 2, maxAngle, width / height, Math.PI / 2, 0).ToArray();
            var mirrored = new double[angles.Length];
            for (int i = 0; i < angles.Length; i++)
            {
                mirrored[i] = Math.PI - angles[angles.Length - i - 1];
            }
            var halfAngles = angles.Concat(mirrored);
            return halfAngles.Concat(from a in halfAngles select a + Math.PI);
        }

        /// <summary>
        /// Create Recursive method to walk along the ellipse until the error distance is reached
        /// </summary>
        private static IEnumerable<double> CreateAngleSelectRangeRec(double startAngle, double endAngle, double maxAngle, double ratioHeightToWidth, double mAngle, double halfMAngle)
        {
            //Gets the angle of the line between this point and the next
            var lineAngle = CalcPartDistance(startAngle, endAngle, ratioHeightToWidth);
            var distance = Math.Abs(lineAngle - mAngle);

            //If the line stays within the error at both ends only the end point is needed
            if (distance < maxAngle && Math.Abs(lineAngle - halfMAngle) < maxAngle)
            {
                return new[] { endAngle };
            }

            //else select a point between these to ensure the error is not exceeded
            var partAngle = (startAngle + endAngle) / 2;
            var partAngle2 = CalcMidAngle(partAngle, ratioHeightToWidth);
            return CreateAngleSelectRangeRec(startAngle, partAngle, maxAngle, ratioHeightToWidth, mAngle, partAngle2)
                //Also recurse to the next sections of the ellipse
                .Concat(CreateAngleSelectRangeRec(partAngle, endAngle, maxAngle, ratioHeightToWidth, partAngle2, halfMAngle));
        }

        /// <summary>
        /// Calculates the angle between 2 points on the ellipse given by angles where the ellipse is made in to lines
        /// </summary>
        private static double CalcPartDistance(double a, double b, double ratioHeightToWidth)
        {
            var ry = Math.Sin(b) - Math.Sin(a);
            var rx = Math.Cos(a) - Math.Cos(b);
            return Math.Atan2(ry, rx*ratioHeightToWidth);
        }

        /// <summary>
        /// Calculate the angle of the tangent to the ellipse at angle c
        /// </summary>
        private static double CalcMidAngle(double c, double ratioHeightToWidth)
        {
            return Math.Atan(1.0 / (Math.Tan(c) * ratioHeightToWidth));
        }

        /// <summary>
        /// Calculates the point on the ellipse given by angle a  where w and h are doubles the with and height of the ellipse
        /// </summary>
        private static PointF CreatePoint(double a, double w, double h)
        {
            double y = w * Math.Cos(a);
            double x = h * Math.Sin(a);
            return new PointF((float)y, (float)x);
        }

    }
}
