/*
 * Builds a smooth polyline through control points using Catmull-Rom interpolation. For each
 * consecutive pair, granularity samples are computed from that pair and its two neighbours,
 * repeating the first or last point where a neighbour is missing. One overload reads boxed Point
 * values from an ArrayList, the other reads PointF values, and the one-argument form uses 20
 * samples.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace CommonLib
{
	public static class SplinePolygonCreator
	{
		public static List<PointF> CreateSplinePoints(ArrayList pointArray, int granularity)
		{
			// Fewer than two points returns null, not an empty list.
			if (pointArray.Count < 2) return null;

			var pts = new List<PointF>();
			// The start point is added once, and each segment then adds only samples j =
			// 1..granularity, so segments join without repeats; e.g. 3 points at granularity 20
			// give 1 + 2*20 = 41 points.
			pts.Add((PointF)(Point)pointArray[0]);
			for (var i = 0; i < pointArray.Count - 1; i++)
			{
				PointF p1 = (i == 0) ? (Point)pointArray[i] : (Point)pointArray[i - 1];
				PointF p2 = (Point)pointArray[i], p3 = (Point)pointArray[i + 1];
				PointF p4 = (i == pointArray.Count - 2) ? (Point)pointArray[i + 1] : (Point)pointArray[i + 2];
				for (var j = 1; j <= granularity; j++)
				{
					// At j = granularity, t is 1 and the formula yields exactly p3, so each
					// segment ends on its control point; granularity of zero or less returns only
					// the start point.
					var t = j * (1.0f / granularity);
					var tt = t * t;
					var ttt = tt * t;

					var point = new PointF
					{
						X = 0.5f * (2.0f * p2.X + (p3.X - p1.X) * t + (2.0f * p1.X - 5.0f * p2.X + 4.0f * p3.X - p4.X) * tt + (3.0f * p2.X - p1.X - 3.0f * p3.X + p4.X) * ttt),
						Y = 0.5f * (2.0f * p2.Y + (p3.Y - p1.Y) * t + (2.0f * p1.Y - 5.0f * p2.Y + 4.0f * p3.Y - p4.Y) * tt + (3.0f * p2.Y - p1.Y - 3.0f * p3.Y + p4.Y) * ttt)
					};
					pts.Add(point);
				}
			}
			return pts;
		}
		
		public static List<PointF> CreateSplinePoints(ArrayList pointArray)
		{
			return CreateSplinePoints(pointArray, 20);
		}

		public static List<PointF> CreateSplinePoints(List<PointF> pointArray, int granularity)
		{
			if (pointArray.Count < 2) return null;

			var pts = new List<PointF>();
			pts.Add(pointArray[0]);
			for (var i = 0; i < pointArray.Count - 1; i++)
			{
				PointF p1 = (i == 0) ? pointArray[i] : pointArray[i - 1];
				PointF p2 = pointArray[i], p3 = pointArray[i + 1];
				PointF p4 = (i == pointArray.Count - 2) ? pointArray[i + 1] : pointArray[i + 2];
				for (var j = 1; j <= granularity; j++)
				{
					var t = j * (1.0f / granularity);
					var tt = t * t;
					var ttt = tt * t;

					var point = new PointF
					{
						X = 0.5f * (2.0f * p2.X + (p3.X - p1.X) * t + (2.0f * p1.X - 5.0f * p2.X + 4.0f * p3.X - p4.X) * tt + (3.0f * p2.X - p1.X - 3.0f * p3.X + p4.X) * ttt),
						Y = 0.5f * (2.0f * p2.Y + (p3.Y - p1.Y) * t + (2.0f * p1.Y - 5.0f * p2.Y + 4.0f * p3.Y - p4.Y) * tt + (3.0f * p2.Y - p1.Y - 3.0f * p3.Y + p4.Y) * ttt)
					};
					pts.Add(point);
				}
			}
			return pts;
		}
	}
}
