/*
 * Builds polygon approximations of an axis-aligned ellipse as lists of PointF. The public
 * overloads reduce every input form to a bounding rectangle. Most of them route to
 * CreatePolygon_Both_NormAndMinGranularity, which picks a point count from the ellipse size using
 * the defaults 29 and 30, while the (rect, granularity) overload uses a fixed count. Both private
 * builders walk four quadrants with the same per-quadrant angle mapping, and CreateEllipsePoints2
 * is a separate builder that steps the ellipse parameter evenly. No state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace CommonLib
{
    public static class EllipsePolygonCreator2
    {
        public static List<PointF> CreateEllipsePoints(PointF p_center, float w, float h)
        {
            // Converts the centre to the rectangle's top-left corner, so centre (50,40) with w=20
            // and h=10 gives a rectangle at (40,35).
            double cx = p_center.X - w/2;
            double cy = p_center.Y - h/2;
            return CreatePolygon_Both_NormAndMinGranularity(new RectangleF((float)cx, (float)cy, w, h), 29, 30);
        }

        public static List<PointF> CreateEllipsePoints(float x, float y, float w, float h)
        {
            return CreatePolygon_Both_NormAndMinGranularity(new RectangleF(x, y, w, h), 29, 30);
        }

        public static List<PointF> CreateEllipsePoints(RectangleF r)
        {
            return CreatePolygon_Both_NormAndMinGranularity(r, 29, 30);
        }

        public static List<PointF> CreateEllipsePoints(RectangleF r, int granularity)
        {
            return CreatePolygon_Granularity(r, granularity);
        }

        public static List<PointF> CreateEllipsePoints(RectangleF r, int norm_granularity, int min_granularity)
        {
            return CreatePolygon_Both_NormAndMinGranularity(r, norm_granularity, min_granularity);
        }

        /// <summary>
        /// Sizes the point count from the ellipse's half-diagonal and then emits 4·granularity + 2
        /// points around the centre (x1,y1) with semi-axes x2 and y2.
        /// </summary>
        private static List<PointF> CreatePolygon_Both_NormAndMinGranularity(RectangleF r, int norm_granularity, int min_granularity)
        {
            List<PointF> pointList = new List<PointF>();

            double x1 = r.X + r.Width / 2.0f;
            double y1 = r.Y + r.Height / 2.0f;
            double x2 = r.Width / 2.0f;
            double y2 = r.Height / 2.0f;

            double r2 = Math.Sqrt(x2 * x2 + y2 * y2);
            // intervals is 2π√2 ≈ 8.886, so with norm 29 the granularity is about round(3.264·r2).
            // For a 200×100 rectangle, r2 ≈ 111.8 gives 365. For 10×10, r2 ≈ 7.07 gives 23, which
            // is then raised to the minimum of 30.
            double intervals = 2.0*Math.PI*Math.Sqrt(2.0);
            int granularity = (int)Math.Round((norm_granularity / intervals) * r2);
            if (granularity < min_granularity)
                granularity = min_granularity;
            // t = π/2·i/g stays in [0, π/2). The atan expression turns t into the ellipse
            // parameter mathx, which is π/2 at i=0 and approaches 0 as i nears g, so the points
            // run from (x1, y1+y2) toward (x1+x2, y1).
            for (int mathinteg = 0; mathinteg < granularity; mathinteg++)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);

                double xx = x1 + x2 * Math.Cos(mathx);
                double yy = y1 + y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));

            }
            // Adds the parameter-0 point (x1+x2, y1) explicitly, because the loop's t never
            // reaches π/2.
            pointList.Add(new PointF((float)(x1 + x2 * Math.Cos(0)),
                                    (float)(y1 + y2 * Math.Sin(0))));
            // With the index reversed and y mirrored, this quadrant runs from near (x1+x2, y1) to
            // (x1, y1−y2).
            for (int mathinteg = (granularity - 1); mathinteg >= 0; mathinteg--)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);
                double xx = x1 + x2 * Math.Cos(mathx);
                double yy = y1 - y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));
            }
            // With x mirrored as well, this quadrant runs from (x1, y1−y2) toward (x1−x2, y1).
            for (int mathinteg = 0; mathinteg < granularity; mathinteg++)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);
                double xx = x1 - x2 * Math.Cos(mathx);
                double yy = y1 - y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));
            }

            // This is the point (x1−x2, y1), opposite the one added after the first loop.
            pointList.Add(new PointF((float)(x1 - x2 * Math.Cos(0)),
                                    (float)(y1 - y2 * Math.Sin(0))));
            // At i=0 the last quadrant ends at (x1, y1+y2), which repeats the list's first point
            // and closes the polygon. With g=30 the list holds 122 points.
            for (int mathinteg = (granularity - 1); mathinteg >= 0; mathinteg--)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);
                double xx = x1 - x2 * Math.Cos(mathx);
                double yy = y1 + y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));
            }
            return pointList;
        }

        /// <summary>
        /// Performs the same four-quadrant walk with the caller's granularity used unchanged. A
        /// granularity of 0 or less skips every loop and leaves only the two points (x1+x2, y1) and
        /// (x1−x2, y1).
        /// </summary>
        private static List<PointF> CreatePolygon_Granularity(RectangleF r, int granularity)
        {
            List<PointF> pointList = new List<PointF>();

            double x1 = r.X + r.Width / 2.0f;
            double y1 = r.Y + r.Height / 2.0f;
            double x2 = r.Width / 2.0f;
            double y2 = r.Height / 2.0f;

            for (int mathinteg = 0; mathinteg < granularity; mathinteg++)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);
                double xx = x1 + x2 * Math.Cos(mathx);
                double yy = y1 + y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));
            }
            pointList.Add(new PointF((float)(x1 + x2 * Math.Cos(0)),
                                    (float)(y1 + y2 * Math.Sin(0))));
            for (int mathinteg = (granularity - 1); mathinteg >= 0; mathinteg--)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);
                double xx = x1 + x2 * Math.Cos(mathx);
                double yy = y1 - y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));
            }
            for (int mathinteg = 0; mathinteg < granularity; mathinteg++)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);
                double xx = x1 - x2 * Math.Cos(mathx);
                double yy = y1 - y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));
            }
            pointList.Add(new PointF((float)(x1 - x2 * Math.Cos(0)),
                                    (float)(y1 - y2 * Math.Sin(0))));
            for (int mathinteg = (granularity - 1); mathinteg >= 0; mathinteg--)
            {
                double mathExpr = Math.PI / 2 * mathinteg / granularity;
                double mathx = Math.PI / 2 - Math.Atan((Math.Tan(mathExpr) * x2) / y2);
                double xx = x1 - x2 * Math.Cos(mathx);
                double yy = y1 + y2 * Math.Sin(mathx);
                pointList.Add(new PointF((float)xx, (float)yy));
            }
            return pointList;
        }

    /// <summary>
    /// Steps the ellipse parameter evenly by π/(2·granularity) without the atan mapping and returns
    /// exactly 4·granularity points with none repeated. Granularity 1 gives the diamond (x1,
    /// y1+y2), (x1−x2, y1), (x1, y1−y2), (x1+x2, y1), and 0 or less gives an empty list.
    /// </summary>
    public static List<PointF> CreateEllipsePoints2(RectangleF r, int granularity)
    {
        List<PointF> pointList = new List<PointF>();

        double x1 = r.X + r.Width / 2.0f;
        double y1 = r.Y + r.Height / 2.0f;
        double x2 = r.Width / 2.0f;
        double y2 = r.Height / 2.0f;

        // Starting at i=1, with the reversed loops stopping at 0, means each quadrant's end point
        // is emitted once and not again by the next quadrant.
        for (int mathinteg = 1; mathinteg <= granularity; mathinteg++)
        {
            double mathExpr = Math.PI / 2 * mathinteg / granularity;
            double xx = x1 + x2 * Math.Cos(mathExpr);
            double yy = y1 + y2 * Math.Sin(mathExpr);
            pointList.Add(new PointF((float)xx, (float)yy));
        }
        for (int mathinteg = (granularity - 1); mathinteg >= 0; mathinteg--)
        {
            double mathExpr = Math.PI / 2 * mathinteg / granularity;
            double xx = x1 - x2 * Math.Cos(mathExpr);
            double yy = y1 + y2 * Math.Sin(mathExpr);
            pointList.Add(new PointF((float)xx, (float)yy));
        }
        for (int mathinteg = 1; mathinteg <= granularity; mathinteg++)
        {
            double mathExpr = Math.PI / 2 * mathinteg / granularity;
            double xx = x1 - x2 * Math.Cos(mathExpr);
            double yy = y1 - y2 * Math.Sin(mathExpr);
            pointList.Add(new PointF((float)xx, (float)yy));
        }
        for (int mathinteg = (granularity - 1); mathinteg >= 0; mathinteg--)
        {
            double mathExpr = Math.PI / 2 * mathinteg / granularity;
            double xx = x1 + x2 * Math.Cos(mathExpr);
            double yy = y1 - y2 * Math.Sin(mathExpr);
            pointList.Add(new PointF((float)xx, (float)yy));
        }
        // The list ends at (x1+x2, y1), one step before its first point.
        return pointList;
    }
    }
}
