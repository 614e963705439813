/*
 * Static helpers for WinForms and GDI+ code: rounded-rectangle paths, corner-rounding and circle
 * geometry, a registry check for installed .NET Framework versions, byte-array rotation, and
 * marshalling of control updates onto the UI thread. The drawing extensions build a path with
 * RoundedRect and dispose it after one fill or draw. RoundedCorner relies on the private angle,
 * distance and point-stepping helpers. FindCircle hands its two perpendicular bisectors to the
 * double-based FindIntersection. The nested Convert and BitConverter classes wrap UTF-8, hex and
 * Base64 conversions and fix uint and float encoding to an explicit byte order. No state is shared
 * between calls.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using Ionic.Zip;
using System.Security.Cryptography;
using Microsoft.Win32;


namespace CommonLib {
    public static class Utils {
        /// <summary>
        /// The Rectangle argument converts implicitly to RectangleF, so this goes through the
        /// double overload of RoundedRect. The path is disposed right after the fill, so the caller
        /// never owns it.
        /// </summary>
        public static void FillRoundedRectangle(this Graphics graphics, Brush brush, Rectangle bounds, double cornerRadius) {
            if (graphics == null) {
                throw new ArgumentNullException("graphics");
            }
            if (brush == null) {
                throw new ArgumentNullException("brush");
            }
            using (System.Drawing.Drawing2D.GraphicsPath path = RoundedRect(bounds, cornerRadius)) {
                graphics.FillPath(brush, path);
            }
        }

        /// <summary>
        /// Same flow as the fill, but it strokes the outline with the pen. The caller's pen is used
        /// but not disposed.
        /// </summary>
        public static void DrawRoundedRectangle(this Graphics graphics, Pen pen, Rectangle bounds, double cornerRadius) {
            if (graphics == null) {
                throw new ArgumentNullException("graphics");
            }
            if (pen == null) {
                throw new ArgumentNullException("pen");
            }
            using (System.Drawing.Drawing2D.GraphicsPath path = RoundedRect(bounds, cornerRadius)) {
                graphics.DrawPath(pen, path);
            }
        }

        /// <summary>
        /// The RectangleF overload keeps sub-pixel bounds instead of rounding them to integers
        /// first.
        /// </summary>
        public static void DrawRoundedRectangle(this Graphics graphics, Pen pen, RectangleF bounds, double cornerRadius) {
            if (graphics == null) {
                throw new ArgumentNullException("graphics");
            }
            if (pen == null) {
                throw new ArgumentNullException("pen");
            }
            using (System.Drawing.Drawing2D.GraphicsPath path = RoundedRect(bounds, cornerRadius)) {
                graphics.DrawPath(pen, path);
            }
        }

        /// <summary>
        /// Builds a closed figure from four 90-degree arcs that go round clockwise in screen
        /// coordinates, starting at the left edge. GraphicsPath adds the straight edges between
        /// consecutive arcs itself. For example, bounds (0,0,100,50) with radius 10 gives 20x20 arc
        /// boxes at (0,0), (80,0), (80,30) and (0,30). The caller owns the returned path and must
        /// dispose it.
        /// </summary>
        public static System.Drawing.Drawing2D.GraphicsPath RoundedRect(RectangleF bounds, double radius) {
            float diameter = (float)(radius * 2.0F);
            var size = new System.Drawing.SizeF(diameter, diameter);
            // The arc box starts in the top-left corner; it is then moved to each corner in turn
            // by changing only X or Y.
            var arc = new RectangleF(bounds.Location, size);
            var path = new System.Drawing.Drawing2D.GraphicsPath();

            // A zero radius would produce zero-size arcs, so a plain rectangle is added instead.
            if (radius == 0) {
                path.AddRectangle(bounds);
                return path;
            }

            // top left arc  
            path.AddArc(arc, 180, 90);

            // top right arc  
            arc.X = bounds.Right - diameter;
            path.AddArc(arc, 270, 90);

            // bottom right arc
            arc.Y = bounds.Bottom - diameter;
            path.AddArc(arc, 0, 90);

            // bottom left arc 
            arc.X = bounds.Left;
            path.AddArc(arc, 90, 90);

            // Closing the figure adds the left edge from the bottom-left arc back to the start of
            // the first arc.
            path.CloseFigure();
            return path;
        }

        /// <summary>
        /// Integer-radius twin of the method above. Its Size converts implicitly to SizeF for the
        /// arc box, and the arcs are laid out the same way.
        /// </summary>
        public static System.Drawing.Drawing2D.GraphicsPath RoundedRect(RectangleF bounds, int radius) {
            int diameter = radius * 2;
            var size = new System.Drawing.Size(diameter, diameter);
            var arc = new RectangleF(bounds.Location, size);
            var path = new System.Drawing.Drawing2D.GraphicsPath();

            if (radius == 0) {
                path.AddRectangle(bounds);
                return path;
            }

            // top left arc  
            path.AddArc(arc, 180, 90);

            // top right arc  
            arc.X = bounds.Right - diameter;
            path.AddArc(arc, 270, 90);

            // bottom right arc  
            arc.Y = bounds.Bottom - diameter;
            path.AddArc(arc, 0, 90);

            // bottom left arc 
            arc.X = bounds.Left;
            path.AddArc(arc, 90, 90);
            path.CloseFigure();

            return path;
        }

        // Return the length of the vector (dx, dy).
        private static double FindDistance(double dx, double dy) {
            return Math.Sqrt(dx * dx + dy * dy);
        }

        // Move from point a against the given vector by the fraction
        // b / c_minus_a of its length.
        private static PointF GetPointAtDistance(PointF a,
            double b, double c_minus_a,
            double c_x_minus_a_x, double c_y_minus_a_y) {
            // Because the vector runs from the other point to a, subtracting it moves from a back
            // toward that point. For example, a (10,0), vector (10,0), b 4 and length 10 give a
            // fraction of 0.4 and the point (6,0).
            double fraction = b / c_minus_a;
            return new PointF(
                (float)(a.X - c_x_minus_a_x * fraction),
                (float)(a.Y - c_y_minus_a_y * fraction));
        }

        /// <summary>
        /// Reports whether the turn from the direction p1-&gt;angularPoint to the direction
        /// angularPoint-&gt;p2 measures more than 180 degrees counter-clockwise in math
        /// orientation. For example, p1 (0,0), vertex (1,0), p2 (1,1) gives 90 degrees and false,
        /// while p2 (1,-1) gives 270 degrees and true.
        /// </summary>
        public static bool IsClockWise(PointF angularPoint,PointF p1,PointF p2) {
            // This vector runs from p1 to the angular point, the incoming direction.
            double p1_x = angularPoint.X - p1.X;
            double p1_y = angularPoint.Y - p1.Y;

            // Find the vector from the angular point to p2 = (c_x - b_x, c_y - b_y).
            double p2_x = p2.X - angularPoint.X;
            double p2_y = p2.Y - angularPoint.Y;

            // find the signed angles to the points
            double theta1 = Math.Atan2(p1_y, p1_x);
            double theta2 = Math.Atan2(p2_y, p2_x);

            // Both angles are shifted from Atan2's (-pi, pi] into [0, 2pi), so their difference
            // can be wrapped into one positive turn.
            if (theta1 < 0) theta1 += 2 * Math.PI;
            if (theta2 < 0) theta2 += 2 * Math.PI;

            // Find the angle from point1 to point 2.
            double dtheta = theta2 - theta1;
            if (dtheta < 0) dtheta = 2 * Math.PI + dtheta;

            // Converted to degrees only so it can be compared with 180. Exactly 180 counts as not
            // clockwise.
            double sweeping = dtheta / (2 * Math.PI) * 360;
            bool IsClockWise = false;

            if (sweeping > 180) {
                IsClockWise = true;
            }
            return IsClockWise;
        }

        /// <summary>
        /// Same turn measurement as IsClockWise, but it also outputs the turn in radians and the
        /// clockwise flag. It returns false when the outgoing direction reverses the incoming one
        /// to within epsilon.
        /// </summary>
        private static bool IsAngleBetweenClockWise(PointF p_vertex, PointF p1, PointF p2,
            out bool clockwise, out double sweep_angle) {

            // Find the vector from p1 to the angular point = (a_x - b_x, a_y - b_y)
            double p1_x = p_vertex.X - p1.X;
            double p1_y = p_vertex.Y - p1.Y;

            // Find the vector from the angular point to p2 = (c_x - b_x, c_y - b_y).
            double p2_x = p2.X - p_vertex.X;
            double p2_y = p2.Y - p_vertex.Y;

            // find the signed angles to the points
            double theta1 = Math.Atan2(p1_y, p1_x);
            double theta2 = Math.Atan2(p2_y, p2_x);

            if (theta1 < 0) theta1 += 2 * Math.PI;
            if (theta2 < 0) theta2 += 2 * Math.PI;

            // Find the angle from point1 to point 2.
            sweep_angle = theta2 - theta1;
            if (sweep_angle < 0) sweep_angle = 2 * Math.PI + sweep_angle;

            double sweeping = sweep_angle / (2 * Math.PI) * 360;
            // Epsilon is measured in degrees, because it is compared against the sweep after the
            // sweep is converted to degrees.
            double epsilon = 0.001F;
            clockwise = false;
            if (sweeping > 180) {
                clockwise = true;
            }
            // the three points are on a line
            if (sweeping >= (180 - epsilon) && sweeping <= (180 + epsilon)) {
                // For example, p1 (0,0), vertex (1,0), p2 (0,0) gives a 180-degree turn. A
                // straight run such as p2 (2,0) gives 0 degrees and still returns true.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Fits an arc tangent to both legs of the corner at angularPoint. On success it replaces
        /// p1 and p2 with the tangent points and outputs the arc's center, radius, midpoint, start
        /// angle and sweep in radians, with the sweep kept within [0, pi]. It returns false,
        /// leaving every output at zero and p1 and p2 unchanged, when the turn check rejects the
        /// points.
        /// </summary>
        public static bool RoundedCorner(PointF angularPoint, ref PointF p1, ref PointF p2, 
            out PointF arc_center,out PointF p_mid, out float arc_radius, 
            out bool clockwise, out double start_angle, out double sweep_angle, Graphics g) {
            // Every out value is set before the first return, so a false result yields zeros
            // rather than leftover data.
            arc_center = new PointF(0.0F,0.0F);
            p_mid = new PointF(0.0F, 0.0F);
            arc_radius = 0.0F;
            clockwise = false;
            start_angle = 0.0;
            sweep_angle = 0.0;

            // check the direction of p1, angular point and p2
            // or if they are in a line
            double angle_between;
            if (!IsAngleBetweenClockWise(angularPoint, p1, p2, out clockwise, out angle_between)) {
                return false;
            }

            // Find the vectors from the points to the angular point.
            double p1_dx = angularPoint.X - p1.X;
            double p1_dy = angularPoint.Y - p1.Y;
            double p2_dx = angularPoint.X - p2.X;
            double p2_dy = angularPoint.Y - p2.Y;

            // Find half of the angle between the two vectors.
            double theta1 = Math.Atan2(p1_dy, p1_dx);
            double theta2 = Math.Atan2(p2_dy, p2_dx);
            if (theta1 < 0) theta1 += 2 * Math.PI;
            if (theta2 < 0) theta2 += 2 * Math.PI;
            // The half angle is wrapped into [0, 2pi). Only the absolute value of its tangent is
            // used below, so the sign of the wrap does not matter.
            double half_angle = (theta2 - theta1) / 2.0;
            if (half_angle < 0) half_angle = 2 * Math.PI + half_angle;
            double tan_theta = Math.Abs(Math.Tan(half_angle));

            // Both leg lengths are measured from the vertex. The tangent points are then placed at
            // the shorter of the two distances, so the arc never reaches past the shorter leg.
            double len_1 = FindDistance(p1_dx, p1_dy);
            double len_2 = FindDistance(p2_dx, p2_dy);
            // For example, legs of length 10 and 6 give min_distance 6. With a quarter-turn half
            // angle of 45 degrees, tan is 1 and the radius is 6.
            double min_distance = Math.Min(len_1, len_2);

            // calculate the radius of the arc
            arc_radius = (float)(min_distance * tan_theta);

            // Calculate the tangent points.
            PointF tangent1 = GetPointAtDistance(angularPoint, min_distance, len_1, p1_dx, p1_dy);
            PointF tangent2 = GetPointAtDistance(angularPoint, min_distance, len_2, p2_dx, p2_dy);

            // Find the vector to the center.
            double center_v_x = angularPoint.X * 2 - tangent1.X - tangent2.X;
            double center_v_y = angularPoint.Y * 2 - tangent1.Y - tangent2.Y;
            // The sum of the two vertex-minus-tangent vectors points along the corner's bisector,
            // toward the vertex.
            double len_c = FindDistance(center_v_x, center_v_y);

            // Calculate the center.
            double len_center = FindDistance(min_distance, arc_radius);
            // The center lies sqrt(min_distance^2 + radius^2) from the vertex, which is the
            // hypotenuse of the right triangle formed by the vertex, a tangent point and the
            // center. The point is found by stepping back along the bisector.
            arc_center = GetPointAtDistance(angularPoint, len_center, len_c, center_v_x, center_v_y);

            // Calculate the start and sweep angles.
            start_angle = Math.Atan2(tangent1.Y - arc_center.Y, tangent1.X - arc_center.X);
            double finish_angle = Math.Atan2(tangent2.Y - arc_center.Y, tangent2.X - arc_center.X);

            // Both angles are brought into [0, 2pi) before they are subtracted.
            if (start_angle < 0) start_angle += 2 * Math.PI;
            if (finish_angle < 0) finish_angle += 2 * Math.PI;

            sweep_angle = finish_angle - start_angle;

            // Return the tangent points.
            p1 = tangent1;
            p2 = tangent2;
            // A negative sweep is made positive by swapping the ends, so the arc always runs from
            // start_angle in the positive direction.
            if (sweep_angle < 0) {
                double temp = start_angle;
                start_angle = finish_angle;
                finish_angle = temp;
                sweep_angle = -sweep_angle;
            }

            // A sweep over pi would trace the long way round, so the ends are swapped and the
            // complement is used. For example, 300 degrees becomes a 60-degree arc starting from
            // the other tangent point.
            if (sweep_angle > Math.PI) {
                double temp = start_angle;
                start_angle = finish_angle;
                finish_angle = temp;
                sweep_angle = 2 * Math.PI -  sweep_angle;
            }

            // The midpoint is taken half-way through the normalized sweep, so it lies on the drawn
            // arc between the two tangent points.
            float arc_mid_x = (float)(arc_center.X + arc_radius * Math.Cos(start_angle + sweep_angle / 2.0));
            float arc_mid_y = (float)(arc_center.Y + arc_radius * Math.Sin(start_angle + sweep_angle / 2.0));
            p_mid = new PointF(arc_mid_x, arc_mid_y);
            return true;
        }

        // https://stackoverflow.com/questions/13640931/how-to-determine-if-net-framework-4-5-is-installed
        public static bool IsDotNetInstalled(int majorVersion, int minorVersion, bool client) {
            // Opens the registry key for the .NET Framework entry.
            // Make sure that this is at least 4.
            if (majorVersion >= 4) {
                // For 4.x requests the answer depends on the NDP key listing a v4.0 subkey and on
                // the first subkey name under NDP\v4. If v4.0 is absent or v4 has no subkeys, the
                // result is false.
                var ndpKey = Registry.LocalMachine
                            .OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP");
                string[] subkeys = ndpKey.GetSubKeyNames();
                foreach (string p in subkeys) {
                    // Only the exact subkey name "v4.0" opens the 4.x checks; any other name is
                    // skipped.
                    if (p == "v4.0") {
                        string[] clients = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4").GetSubKeyNames();
                        // Every branch of this loop returns on the first v4 subkey name, except
                        // the 4.0 branch, which keeps looking until a "Client" or "Full" name
                        // matches the requested flavour.
                        foreach (string c in clients) {
                            if (majorVersion == 4 && minorVersion == 0) {
                                if (client == true && string.Equals(c, "Client", StringComparison.OrdinalIgnoreCase)) {
                                    return (int)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Client", "Install", null) == 1;
                                } else if (client == false && string.Equals(c, "Full", StringComparison.OrdinalIgnoreCase)) {
                                    return (int)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Full", "Install", null) == 1;
                                }
                            } else if (majorVersion == 4 && minorVersion == 5) {
                                // 4.5 and later write Release under Full; 4.5 itself is 378389.
                                object release = Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Full", "Release", null);
                                return !client && release != null && (int)release >= 378389;
                            } else if (majorVersion == 4 && minorVersion == 10) {
                                if (client) {
                                    return false;
                                } else {
                                    // For 4.10, any Version value under v4\Full counts as
                                    // installed, whatever it holds.
                                    return Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Full", "Version", null) != null;
                                }
                            } else {
                                // Any other 4.x minor version, or a major version above 4, returns
                                // false on the first subkey name.
                                return false;
                            }
                        }
                    }
                }
                // No .NET Framework version 4.0 found
                return false;
            }
            // Parse the registry to find the minimum version specified.
            string[] subkeyNames = Registry.LocalMachine
                        .OpenSubKey("SOFTWARE\\Microsoft\\.NETFramework\\Policy")
                        .GetSubKeyNames();
            // Policy subkeys are tried in registry order. The first one whose version meets the
            // request and has an Install value decides the result; the others are skipped.
            foreach (string s in subkeyNames) {
                int curMajorVersion = 0;
                int curMinorVersion = 0;

                if (s.Contains("v")) {
                    // For example, "v2.0" becomes ".2.0", which splits into ["2","0"], giving
                    // major 2 and minor 0. Names without a 'v' keep version 0.0.
                    string version = s.Replace('v', '.');
                    string[] str = version.Split(new Char[] { '.' }, StringSplitOptions.RemoveEmptyEntries);
                    if (str.Length >= 1) {
                        int res = 0;
                        if (Int32.TryParse(str[0], out res)) {
                            curMajorVersion = res;
                        }
                    }
                    if (str.Length >= 2) {
                        int res = 0;
                        if (Int32.TryParse(str[1], out res)) {
                            curMinorVersion = res;
                        }
                    }

                }

                // Any newer major version counts. Within the same major version, the minor version
                // must be at least the one requested.
                if (curMajorVersion > majorVersion ||
                    (curMajorVersion == majorVersion && curMinorVersion >= minorVersion)) {
                    string keyName = "HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\.NETFramework\\Policy\\" + s;
                    object v = Registry.GetValue(keyName, "Install", null);
                    if (v != null) {
                        return ((int)v == 1);
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Replaces dst with a new array holding src rotated left by shift bytes. For example,
        /// [1,2,3,4,5] with shift 2 gives [3,4,5,1,2]. The shift wraps modulo the length, and an
        /// empty src throws a DivideByZeroException there.
        /// </summary>
        public static void RotateLeft(byte[] src, ref byte[] dst, uint shift) {
            dst = new byte[src.Length];
            int pos = (int)shift % src.Length;
            System.Buffer.BlockCopy(src, pos, dst, 0, src.Length - pos);
            System.Buffer.BlockCopy(src, 0, dst, src.Length - pos, pos);
        }
        /// <summary>
        /// The right rotation is done as a left rotation by length minus the shift. For example,
        /// [1,2,3,4,5] with shift 2 gives pos 3 and [4,5,1,2,3]. A shift that is a multiple of the
        /// length gives pos equal to the length and an unchanged copy.
        /// </summary>
        public static void RotateRight(byte[] src, ref byte[] dst, uint shift) {
            dst = new byte[src.Length];
            int pos = src.Length - (int)shift % src.Length;
            System.Buffer.BlockCopy(src, pos, dst, 0, src.Length - pos);
            System.Buffer.BlockCopy(src, 0, dst, src.Length - pos, pos);
        }

        /// <summary>
        /// Delegate shape used to re-enter SetControlPropertyThreadSafe on the UI thread through
        /// Control.Invoke.
        /// </summary>
        public delegate void SetControlPropertyThreadSafeDelegate(Control control, string propertyName, object propertyValue);
        public static void SetControlPropertyThreadSafe(Control control, string propertyName, object propertyValue) {
            if (control.InvokeRequired) {
                // Invoke runs the same method synchronously on the control's owning thread. There
                // InvokeRequired is false, so the reflection branch runs.
                control.Invoke(new SetControlPropertyThreadSafeDelegate(SetControlPropertyThreadSafe), new object[] { control, propertyName, propertyValue });
            } else {
                // The property is set by name through reflection, so propertyName must match a
                // settable public property on the control's runtime type, or InvokeMember throws.
                control.GetType().InvokeMember(propertyName, BindingFlags.SetProperty, null, control, new object[] { propertyValue });
            }
        }
        public delegate void AppendTextThreadSafeDelegate(TextBox textBox, string text);
        /// <summary>
        /// Appends text and scrolls to the end, marshalling to the UI thread the same way as
        /// SetControlPropertyThreadSafe.
        /// </summary>
        public static void AppendTextThreadSafe(TextBox textBox, string text) {
            if (textBox.InvokeRequired) {
                textBox.Invoke(new AppendTextThreadSafeDelegate(AppendTextThreadSafe), new object[] { textBox, text });
            } else {
                textBox.AppendText(text);
                // Puts the caret on the last character; Math.Max keeps the index at 0 for an empty
                // box instead of -1.
                textBox.SelectionStart = Math.Max(0, textBox.TextLength - 1);
                textBox.SelectionLength = 0;
                textBox.ScrollToCaret();
            }
        }
        /// <summary>
        /// Thin wrappers over UTF-8 encoding, lowercase hex output and Base64 for strings.
        /// </summary>
        public class Convert {
            public static byte[] GetBytes(string str) {
                byte[] bytes = Encoding.UTF8.GetBytes(str);
                return bytes;
            }
            public static string GetString(byte[] bytes) {
                return Encoding.UTF8.GetString(bytes);
            }
            public static string ByteArrayToHexString(byte[] ba) {
                // Each byte becomes two lowercase hex digits, so {0x0A, 0xFF} gives "0aff". The
                // builder is sized to exactly that length.
                StringBuilder hex = new StringBuilder(ba.Length * 2);
                foreach (byte b in ba)
                    hex.AppendFormat("{0:x2}", b);
                return hex.ToString();
            }

            /// <summary>
            /// The text is encoded as UTF-8 before Base64, so "hi" becomes bytes 0x68 0x69 and then
            /// "aGk=".
            /// </summary>
            public static string Base64Encode(string plainText) {
                var plainTextBytes = Encoding.UTF8.GetBytes(plainText);
                return System.Convert.ToBase64String(plainTextBytes);
            }

            /// <summary>
            /// This expects Base64 made from UTF-8 text. Input that is not valid Base64 makes
            /// FromBase64String throw a FormatException.
            /// </summary>
            public static string Base64Decode(string base64EncodedData) {
                var base64EncodedBytes = System.Convert.FromBase64String(base64EncodedData);
                return Encoding.UTF8.GetString(base64EncodedBytes);
            }

        }
        /// <summary>
        /// Inside Utils this nested class shadows System.BitConverter. Its encoders always write
        /// the least significant byte first and reverse only when BigEndian is requested, whatever
        /// the machine's byte order.
        /// </summary>
        public static class BitConverter {
            // https://github.com/dotnet/runtime/blob/85af415ad915665f2dc7672bb2bbd9f7b4f27471/src/libraries/System.Runtime/src/System/BitConverter.cs#L389C1-L398C5
            public static byte[] GetBytes(uint value) {
                // Shifting and truncating gives little-endian order directly; for example,
                // 0x12345678 becomes [0x78,0x56,0x34,0x12].
                byte[] bytes = new byte[sizeof(uint)];
                bytes[0] = (byte)value;
                bytes[1] = (byte)(value >> 8);
                bytes[2] = (byte)(value >> 16);
                bytes[3] = (byte)(value >> 24);
                return bytes;
            }
            /// <summary>
            /// Intel is an alias with the same value as LittleEndian, so the two are
            /// indistinguishable at run time.
            /// </summary>
            public enum ByteOrder {
                LittleEndian = 0,
                BigEndian = 1,
                Intel = LittleEndian
            }
            public static byte[] GetBytes(uint value, ByteOrder order) {
                byte[] bytes = new byte[sizeof(uint)];
                bytes[0] = (byte)value;
                bytes[1] = (byte)(value >> 8);
                bytes[2] = (byte)(value >> 16);
                bytes[3] = (byte)(value >> 24);
                if (order == ByteOrder.BigEndian) {
                    Array.Reverse(bytes);
                }
                return bytes;
            }
            // https://stackoverflow.com/questions/7716204/c-sharp-float-to-bytes-and-vice-versa
            public static unsafe byte[] GetBytes(float value) {
                // Reinterprets the float's 32 bits as a uint without conversion, so 1.0f encodes
                // as the bits 0x3F800000, not the integer 1.
                return Utils.BitConverter.GetBytes(*(uint*)&value);
            }
            public static byte[] GetBytes(float value, ByteOrder order) {
                // The little-endian float bytes are reversed only for BigEndian; the enum has no
                // other value that triggers a reversal.
                byte[] bytes = Utils.BitConverter.GetBytes(value);
                if (order == ByteOrder.BigEndian) {
                    Array.Reverse(bytes);
                }
                return bytes;
            }
            /// <summary>
            /// Reads four bytes starting at index as little-endian; for example,
            /// [0x78,0x56,0x34,0x12] gives 0x12345678. It needs index+3 to be inside the array.
            /// </summary>
            public static uint ToUInt32(byte[] value, int index) {
                return (uint)(value[0 + index]
                           | value[1 + index] << 8
                           | value[2 + index] << 16
                           | value[3 + index] << 24);
            }
            /// <summary>
            /// For BigEndian the four bytes are reversed in the caller's array, which stays
            /// reversed after the call. Reading the same bytes twice with BigEndian therefore gives
            /// different results.
            /// </summary>
            public static uint ToUInt32(byte[] value, int index, ByteOrder order) {
                if (order == ByteOrder.BigEndian) {
                    Array.Reverse(value, index, 4);
                }
                return ToUInt32(value, index);
            }
            public static unsafe float ToSingle(byte[] value, int index) {
                uint num = ToUInt32(value, index);
                // Reinterprets the assembled bits as a float, mirroring the float encoder.
                return *(float*)&num;
            }
            /// <summary>
            /// Same in-place reversal of the caller's bytes as ToUInt32 with an order.
            /// </summary>
            public static float ToSingle(byte[] value, int index, ByteOrder order) {
                if (order == ByteOrder.BigEndian) {
                    Array.Reverse(value, index, 4);
                }
                return Utils.BitConverter.ToSingle(value, index);
            }
            // https://learn.microsoft.com/en-us/dotnet/api/system.bitconverter.islittleendian?view=net-6.0
            public static unsafe bool IsLittleEndian {
                // Reads the first two bytes of the int 1 as a char. On a little-endian machine
                // they are 0x01 0x00, so the char equals 1.
                get {
                    int i = 1;
                    char* p = (char*)&i;
                    return (*p == 1);
                }
            }
        }
        /// <summary>
        /// Circle through three points, found as the intersection of two perpendicular bisectors.
        /// </summary>
        public static class Circle {
            // Find the circle through these three points.
            // This method finds the intersection of the perpendicular bisectors
            // of the segments from ptA to ptB and from ptB to ptC.
            public static bool FindCircle(PointF a, PointF b, PointF c, out PointF center, out float radius) {
                // Find the first bisector.
                // Find the midpoint.
                float midAB_x = (b.X + a.X) / 2f;
                float midAB_y = (b.Y + a.Y) / 2f;

                // Get the AB vector.
                float vABx = b.X - a.X;
                // Negating the y difference lets the bisector direction be built as (vABy, vABx),
                // which equals (-dy, dx), a vector perpendicular to AB.
                float vABy = -(b.Y - a.Y);

                // Find the second bisector.

                // Find the midpoint of B and C.
                float midBC_x = (c.X + b.X) / 2f;
                float midBC_y = (c.Y + b.Y) / 2f;

                // Get the BC vector.
                float vBCx = c.X - b.X;
                float vBCy = -(c.Y - b.Y);

                // Each bisector runs from the midpoint along the vector perpendicular to its segment.
                FindIntersection(
                    midAB_x, midAB_y, midAB_x + vABy, midAB_y + vABx,
                    midBC_x, midBC_y, midBC_x + vBCy, midBC_y + vBCx,
                    out bool lines_intersect, out bool segments_intersect,
                out double intersectionX, out double intersectionY, out double close1X, out double close1Y, out double close2X, out double close2Y);


                // Collinear points give parallel bisectors, whose infinite intersection parameter
                // is reported here as no circle.
                if (lines_intersect == false) {
                    center = new PointF(0f, 0f);
                    radius = 0f;
                    return false;
                }
                // For example, a (0,0), b (2,0), c (2,2) give the bisectors x=1 and y=1, so the
                // center is (1,1) and the radius is sqrt(2).
                center = new PointF((float)intersectionX, (float)intersectionY);
                float dx = center.X - a.X;
                float dy = center.Y - a.Y;
                radius = (float)Math.Sqrt(dx * dx + dy * dy);
                return true;
            }
            // Find the point of intersection between
            // the lines p1 --> p2 and p3 --> p4.
            // https://stackoverflow.com/questions/563198/how-do-you-detect-where-two-line-segments-intersect
            public static void FindIntersection(
                PointF p1, PointF p2, PointF p3, PointF p4,
                out bool lines_intersect, out bool segments_intersect,
                out PointF intersection, out PointF close_p1, out PointF close_p2) {
                // The points are renamed into the p0..p3 scheme of the parametric formulas.
                // Segment one is p0 + t*s1 and segment two is p2 + s*s2.
                float p0_x = p1.X;
                float p1_x = p2.X;
                float p2_x = p3.X;
                float p3_x = p4.X;

                float p0_y = p1.Y;
                float p1_y = p2.Y;
                float p2_y = p3.Y;
                float p3_y = p4.Y;
                float s1_x, s1_y, s2_x, s2_y;
                s1_x = p1_x - p0_x; s1_y = p1_y - p0_y;
                s2_x = p3_x - p2_x; s2_y = p3_y - p2_y;

                float s, t;
                // The denominator is the cross product of the two direction vectors; it is zero
                // when the lines are parallel.
                float denominator = (-s2_x * s1_y + s1_x * s2_y);
                float numeratorS = (-s1_y * (p0_x - p2_x) + s1_x * (p0_y - p2_y));
                float numeratorT = (s2_x * (p0_y - p2_y) - s2_y * (p0_x - p2_x));
                t = numeratorT / denominator;
                // Parallel lines give a division by zero, so t is infinite and every output is set
                // to zero.
                if (float.IsInfinity(t)) {
                    lines_intersect = false;
                    segments_intersect = false;
                    intersection = new PointF(0,0);
                    close_p1 = new PointF(0, 0);
                    close_p2 = new PointF(0,0);
                    return;
                }
                lines_intersect = true;
                s = numeratorS / denominator;
                // The intersection is evaluated on the first line, even when t falls outside
                // [0,1].
                intersection = new PointF(p0_x + (t * s1_x),p0_y + (t * s1_y));

                // For example, (0,0)->(2,0) and (1,-1)->(1,1) give a denominator of 4 and both s
                // and t equal to 0.5, so the segments meet at (1,0).
                segments_intersect = (s >= 0 && s <= 1 && t >= 0 && t <= 1);

                // Each parameter is clamped into [0,1] separately, and each segment is evaluated
                // at its clamped value to give close_p1 and close_p2.
                if (t < 0) { t = 0; } else if (t > 1) { t = 1; }
                if (s < 0) { s = 0; } else if (s > 1) { s = 1; }
                close_p1 = new PointF(p0_x + (t * s1_x), p0_y + (t * s1_y));
                close_p2 = new PointF(p2_x + (s * s2_x), p2_y + (s * s2_y));
            }

            /// <summary>
            /// Double-precision version of the intersection with separate coordinates, used by
            /// FindCircle. The formulas and outputs are the same, with p1 as the origin of segment
            /// one.
            /// </summary>
            public static void FindIntersection(
                double p1_x, double p1_y, double p2_x, double p2_y,
                double p3_x, double p3_y, double p4_x, double p4_y,
                out bool lines_intersect, out bool segments_intersect,
                out double intersection_x, out double intersection_y, out double close_p1_x, out double close_p1_y, out double close_p2_x, out double close_p2_y) {

                // https://stackoverflow.com/questions/563198/how-do-you-detect-where-two-line-segments-intersect
                double s1_x, s1_y, s2_x, s2_y;
                s1_x = p2_x - p1_x; s1_y = p2_y - p1_y;
                s2_x = p4_x - p3_x; s2_y = p4_y - p3_y;

                double s, t;
                double denominator = (-s2_x * s1_y + s1_x * s2_y);
                double numeratorS = (-s1_y * (p1_x - p3_x) + s1_x * (p1_y - p3_y));
                double numeratorT = (s2_x * (p1_y - p3_y) - s2_y * (p1_x - p3_x));
                // A zero denominator makes t infinite, which is the parallel-lines exit.
                t = numeratorT / denominator;
                if (Double.IsInfinity(t)) {
                    lines_intersect = false;
                    segments_intersect = false;
                    intersection_x = 0; intersection_y = 0;
                    close_p1_x = 0; close_p1_y = 0; close_p2_x = 0; close_p2_y = 0;
                    return;
                }
                lines_intersect = true;
                s = numeratorS / denominator;
                intersection_x = p1_x + (t * s1_x); intersection_y = p1_y + (t * s1_y);

                // True only if the crossing lies within both segments, endpoints included.
                segments_intersect = (s >= 0 && s <= 1 && t >= 0 && t <= 1);

                // The clamped t and s pick points on the segments themselves rather than on the
                // extended lines.
                if (t < 0) { t = 0; } else if (t > 1) { t = 1; }
                if (s < 0) { s = 0; } else if (s > 1) { s = 1; }
                close_p1_x = p1_x + (t * s1_x); close_p1_y = p1_y + (t * s1_y);
                close_p2_x = p3_x + (s * s2_x); close_p2_y = p3_y + (s * s2_y);
            }
        }
    }
}
