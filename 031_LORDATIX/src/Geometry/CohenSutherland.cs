using System;


namespace LORDATIX.Geometry
{
    /// <summary>
    /// Clips a segment against an axis-aligned rectangle and returns only the length of the part
    /// inside. Top is the larger y and Bottom the smaller, because y above Top sets TOP and y below
    /// Bottom sets BOTTOM.
    /// </summary>
    public static class CohenSutherland
    {
        /// <summary>
        /// Outcode bits. A point can hold one horizontal and one vertical bit at once, for example
        /// LEFT|TOP = 9.
        /// </summary>
        private const byte INSIDE = 0;
        private const byte TOP = 1;
        private const byte BOTTOM = 2;
        private const byte RIGHT = 4;
        private const byte LEFT = 8;

        /// <summary>
        /// The tests are strict, so a point lying on an edge counts as inside.
        /// </summary>
        private static byte ComputeOutCode(RectangleD extents, double x, double y)
        {
            byte iCode = INSIDE;

            if (x < extents.Left)
            {
                iCode |= LEFT;
            }
            else if (x > extents.Right)
            {
                iCode |= RIGHT;
            }

            if (y < extents.Bottom)
            {
                iCode |= BOTTOM;
            }
            else if (y > extents.Top)
            {
                iCode |= TOP;
            }

            return iCode;

        } // ComputeOutCode()

        public static double IntersectionLength(RectangleD aoRectangle, PointD p0, PointD p1)
        {
            double x0 = p0.X;
            double y0 = p0.Y;

            double x1 = p1.X;
            double y1 = p1.Y;

            byte oc0 = ComputeOutCode(aoRectangle, x0, y0); //outcode of point0
            byte oc1 = ComputeOutCode(aoRectangle, x1, y1); //outcode of point1

            // If accept is true, there is a line (or part thereof) in the rectangular area.
            // To find that part, we find a point on the edge of the rectangular area.
            bool accept = false;

            // Each pass moves one outside endpoint onto an edge line and clears at least one of
            // its bits.
            while (true) //This loop will run max 4 times (there can not be more intersections)
            {
                //If this is true both points are inside the rectangular area. We're done.
                if ((oc0 | oc1) == 0)
                {
                    accept = true;
                    break;
                }
                else if ((oc0 & oc1) != 0)
                {
                    //If this is true both points share an outside zone (LEFT, RIGHT, TOP,
                    //or BOTTOM), so both must be outside the window, and there is no line
                    //to draw (AKA return 0.0).
                    break;
                }
                else
                {
                    //Failed both tests, so calculate the line segment to clip
                    double x, y;

                    //At least one endpoint is outside the clip rectangle; pick it.
                    byte outcodeOut = (oc0 != 0) ? oc0 : oc1;



                    // A point with TOP is above Top while the other point is not, since the two
                    // share no bit. So y1 - y0 is never zero here, and the same holds for each
                    // branch below. Corner points are first moved onto the horizontal edge, and
                    // any bit left over is handled on a later pass.
                    if ((outcodeOut & TOP) != 0)
                    {
                        //point is above the clip window
                        x = x0 + (x1 - x0) * (aoRectangle.Top - y0) / (y1 - y0);
                        y = aoRectangle.Top;
                    }
                    else if ((outcodeOut & BOTTOM) != 0)
                    {
                        //point is below the clip window
                        x = x0 + (x1 - x0) * (aoRectangle.Bottom - y0) / (y1 - y0);
                        y = aoRectangle.Bottom;
                    }
                    else if ((outcodeOut & RIGHT) != 0)
                    {
                        //point is to the right of clip window
                        y = y0 + (y1 - y0) * (aoRectangle.Right - x0) / (x1 - x0);
                        x = aoRectangle.Right;
                    }
                    else if ((outcodeOut & LEFT) != 0)
                    {
                        //point is to the left of clip window
                        y = y0 + (y1 - y0) * (aoRectangle.Left - x0) / (x1 - x0);
                        x = aoRectangle.Left;
                    }
                    else
                    {
                        x = double.NaN;
                        y = double.NaN;
                    }


                    //Now we move outside point to intersection point to clip
                    //and get ready for next pass.

                    if (outcodeOut == oc0)
                    {
                        x0 = x;
                        y0 = y;
                        oc0 = ComputeOutCode(aoRectangle, x0, y0);
                    }
                    else
                    {
                        x1 = x;
                        y1 = y;
                        oc1 = ComputeOutCode(aoRectangle, x1, y1);
                    }
                }
            }
            // Example: with the rectangle 0..10 by 0..10, the segment (-5,5)-(15,5) is clipped to
            // (0,5)-(10,5), giving length 10.
            if (accept)
                return Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0));
            else
                return 0.0;
        }




    }
}
