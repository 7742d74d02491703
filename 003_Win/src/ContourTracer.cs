/// <summary>
/// Computes the polygons that fill part of one four-cornered grid cell. Trace fills the region at
/// or above a single level, and ClassifyCell fills the region between a lower and an upper
/// threshold. Each method rates every corner value against its threshold or thresholds, packs the
/// ratings into a case key and branches on that key to emit a fixed polygon shape. Saddle-like
/// cells are resolved with the mean of the four corner values. Every crossing point comes from one
/// of the two Interpolate overloads, which share GetFraction, and crossings are only taken along
/// the cell edges A-B, B-C, C-D and D-A, never along a diagonal. Nothing is stored between calls:
/// each call builds and returns a new result object.
/// </summary>
internal class ContourTracer {

        /// <summary>
        /// Fills the part of the cell whose values are at or above level. Segments receives one
        /// polygon per separate filled region, which is none, one, or two for a split saddle.
        /// Points receives every edge crossing computed: two for an ordinary cut and four for a
        /// saddle. Case 15 adds the whole cell and no Points, and case 0 adds nothing, so the
        /// returned geometry can be empty.
        /// </summary>
        public static ContourGeometry Trace(System.Drawing.PointF pointA, System.Drawing.PointF pointB, System.Drawing.PointF pointC, System.Drawing.PointF pointD, double valueA, double valueB, double valueC, double valueD, double level) {
            ContourGeometry geometry = new ContourGeometry();
            // The comparisons use >=, so a corner exactly equal to level counts as filled. An edge
            // between two such corners is therefore never crossed.
            bool aboveA = valueA >= level;
            int bitB = valueB >= level ? 2 : 0;
            int bitC = valueC >= level ? 4 : 0;
            int bitD = valueD >= level ? 8 : 0;
            // Each corner contributes one bit (A=1, B=2, C=4, D=8), giving a key from 0 to 15.
            // Example: A=5, B=1, C=6, D=1 with level 3 gives 1|0|4|0 = 5, the saddle in which
            // diagonal corners A and C are filled.
            int caseIndex = (aboveA ? 1 : 0) | bitB | bitC | bitD;
            // Set only when a saddle is remapped below. It tells the target case to emit two
            // separate pieces instead of one joined hexagon.
            bool split = false;
            // Cases 5 and 10 are saddles: opposite corners are filled and the other two are not,
            // so the four crossings can be joined in two ways. The mean of the four corners stands
            // in for the value at the cell centre and picks the joining.
            if (caseIndex == 5 || caseIndex == 10) {
                double average = (valueA + valueB + valueD + valueC) * 0.25;
                // A case-5 saddle whose centre is below level must not join A and C. The key
                // switches to 10 with split set, and case 10's split branch then emits separate
                // triangles at C and at A. With the example above, the mean is (5+1+6+1)/4 = 3.25,
                // which is not below 3, so case 5 stays unsplit and yields one hexagon.
                if (caseIndex == 5 && average < level) {
                    caseIndex = 10;
                    split = true;
                }
                else if (caseIndex == 10 && average < level) {
                    // Mirror of the branch above: a case-10 saddle (B and D filled) with a centre
                    // below level jumps to case 5's split branch, which emits separate triangles
                    // at D and B. A centre at or above level leaves case 10 unsplit, joining B and
                    // D.
                    caseIndex = 5;
                    split = true;
                }
            }
            // Every key from 0 to 15 has a label. Each polygon lists its filled corners and
            // crossing points in order around the cell boundary, with one straight jump across the
            // interior where the contour runs.
            switch (caseIndex) {
                case 15:
                    // All four corners are filled. No edge is crossed, so the whole cell is one
                    // polygon and Points stays empty.
                    geometry.Segments.Add(new System.Drawing.PointF[] { pointA, pointB, pointC, pointD });
                    break;
                case 1:
                    // Only A is filled. The contour cuts edges AD and AB, leaving a triangle at
                    // corner A. The same crossing objects go both into Points and into the
                    // polygon.
                    System.Drawing.PointF adCross1 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF abCross1 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    geometry.Points.Add(adCross1);
                    geometry.Points.Add(abCross1);
                    geometry.Segments.Add(new System.Drawing.PointF[] { adCross1, abCross1, pointA });
                    break;
                case 14:
                    // Complement of case 1. The same two crossings are used, but the filled
                    // pentagon is the rest of the cell, running through B, C and D.
                    System.Drawing.PointF adCross14 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF abCross14 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    geometry.Points.Add(adCross14);
                    geometry.Points.Add(abCross14);
                    geometry.Segments.Add(new System.Drawing.PointF[] { adCross14, abCross14, pointB, pointC, pointD });
                    break;
                case 2:
                    // Only B is filled. Crossings on AB and BC enclose a triangle at B.
                    System.Drawing.PointF abCross2 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    System.Drawing.PointF bcCross2 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(abCross2);
                    geometry.Points.Add(bcCross2);
                    geometry.Segments.Add(new System.Drawing.PointF[] { abCross2, bcCross2, pointB });
                    break;
                case 13:
                    // Everything except B is filled. The pentagon runs from A round through D and
                    // C to the BC and AB crossings, the complement of case 2's triangle.
                    System.Drawing.PointF abCross13 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    System.Drawing.PointF bcCross13 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(abCross13);
                    geometry.Points.Add(bcCross13);
                    geometry.Segments.Add(new System.Drawing.PointF[] { pointA, pointD, pointC, bcCross13, abCross13 });
                    break;
                case 3:
                    // A and B are filled. The contour runs across the cell from edge AD to edge
                    // BC, and the filled quadrilateral lies on the AB side of it.
                    System.Drawing.PointF adCross3 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF bcCross3 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(adCross3);
                    geometry.Points.Add(bcCross3);
                    geometry.Segments.Add(new System.Drawing.PointF[] { adCross3, bcCross3, pointB, pointA });
                    break;
                case 12:
                    // C and D are filled. This uses the same crossing line as case 3, filled on
                    // the CD side.
                    System.Drawing.PointF adCross12 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF bcCross12 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(adCross12);
                    geometry.Points.Add(bcCross12);
                    geometry.Segments.Add(new System.Drawing.PointF[] { adCross12, bcCross12, pointC, pointD });
                    break;
                case 4:
                    // Only C is filled, giving a triangle at C. The DC crossing is computed
                    // starting from D, which gives the same point as starting from C because
                    // GetFraction measures from whichever end is passed first.
                    System.Drawing.PointF dcCross4 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    System.Drawing.PointF bcCross4 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(dcCross4);
                    geometry.Points.Add(bcCross4);
                    geometry.Segments.Add(new System.Drawing.PointF[] { bcCross4, dcCross4, pointC });
                    break;
                case 11:
                    // A, B and D are filled. The pentagon leaves out corner C and is the
                    // complement of case 4.
                    System.Drawing.PointF dcCross11 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    System.Drawing.PointF bcCross11 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(dcCross11);
                    geometry.Points.Add(bcCross11);
                    geometry.Segments.Add(new System.Drawing.PointF[] { bcCross11, dcCross11, pointD, pointA, pointB });
                    break;
                case 5:
                    // Saddle with A and C on the filled side. It is reached directly when the
                    // centre is at or above level (split false), or from a remapped case 10 (split
                    // true). All four edges are crossed, so four points are added to Points in
                    // both paths.
                    System.Drawing.PointF adCross5 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF dcCross5 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    geometry.Points.Add(adCross5);
                    geometry.Points.Add(dcCross5);
                    System.Drawing.PointF abCross5 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    System.Drawing.PointF bcCross5 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(abCross5);
                    geometry.Points.Add(bcCross5);
                    // Unsplit: one hexagon that joins A and C through the middle of the cell,
                    // cutting off only corners B and D.
                    if (!split) {
                        geometry.Segments.Add(new System.Drawing.PointF[] { pointA, adCross5, dcCross5, pointC, bcCross5, abCross5 });
                    } else {
                        // Split, which means the key started as 10 with a centre below level. The
                        // filled corners are D and B, so two unconnected triangles are emitted and
                        // A and C stay unfilled.
                        geometry.Segments.Add(new System.Drawing.PointF[] { pointD, adCross5, dcCross5 });
                        geometry.Segments.Add(new System.Drawing.PointF[] { pointB, bcCross5, abCross5 });
                    }
                    break;
                case 6:
                    // B and C are filled. The contour runs from edge AB to edge DC, and the filled
                    // quadrilateral lies on the BC side.
                    System.Drawing.PointF abCross6 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    System.Drawing.PointF dcCross6 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    geometry.Points.Add(abCross6);
                    geometry.Points.Add(dcCross6);
                    geometry.Segments.Add(new System.Drawing.PointF[] { abCross6, dcCross6, pointC, pointB });
                    break;
                case 9:
                    // A and D are filled. This uses the same crossing line as case 6, filled on
                    // the AD side.
                    System.Drawing.PointF abCross9 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    System.Drawing.PointF dcCross9 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    geometry.Points.Add(abCross9);
                    geometry.Points.Add(dcCross9);
                    geometry.Segments.Add(new System.Drawing.PointF[] { abCross9, dcCross9, pointD, pointA });
                    break;
                case 7:
                    // A, B and C are filled and only D is not. The pentagon cuts off corner D
                    // between the DC and AD crossings.
                    System.Drawing.PointF adCross7 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF dcCross7 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    geometry.Points.Add(adCross7);
                    geometry.Points.Add(dcCross7);
                    geometry.Segments.Add(new System.Drawing.PointF[] { dcCross7, adCross7, pointA, pointB, pointC });
                    break;
                case 8:
                    // Only D is filled: a triangle at D between the AD and DC crossings, the
                    // complement of case 7.
                    System.Drawing.PointF adCross8 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF dcCross8 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    geometry.Points.Add(adCross8);
                    geometry.Points.Add(dcCross8);
                    geometry.Segments.Add(new System.Drawing.PointF[] { adCross8, dcCross8, pointD });
                    break;
                case 10:
                    // Saddle with B and D on the filled side. As with case 5, it serves both its
                    // own unsplit form and a remapped case 5 whose centre lies below level.
                    System.Drawing.PointF dcCross10 = ContourTracer.Interpolate(pointD, pointC, valueD, valueC, level);
                    System.Drawing.PointF bcCross10 = ContourTracer.Interpolate(pointB, pointC, valueB, valueC, level);
                    geometry.Points.Add(dcCross10);
                    geometry.Points.Add(bcCross10);
                    System.Drawing.PointF adCross10 = ContourTracer.Interpolate(pointA, pointD, valueA, valueD, level);
                    System.Drawing.PointF abCross10 = ContourTracer.Interpolate(pointA, pointB, valueA, valueB, level);
                    geometry.Points.Add(adCross10);
                    geometry.Points.Add(abCross10);
                    // Unsplit: one hexagon joining D and B through the middle, cutting off corners
                    // A and C.
                    if (!split) {
                        geometry.Segments.Add(new System.Drawing.PointF[] { pointD, dcCross10, bcCross10, pointB, abCross10, adCross10 });
                    } else {
                        // Split, which means the key started as 5 with a centre below level. Only
                        // the triangles at C and A are emitted, and B and D stay unfilled.
                        geometry.Segments.Add(new System.Drawing.PointF[] { pointC, dcCross10, bcCross10 });
                        geometry.Segments.Add(new System.Drawing.PointF[] { pointA, abCross10, adCross10 });
                    }
                    break;
                // All corners are below level. Nothing is added, and the geometry is returned
                // empty.
                case 0:
                    break;
            }
            return geometry;
        }
        /// <summary>
        /// Returns where value lies between start and end as a fraction measured from start. It is
        /// 0 at start and 1 at end, and falls outside 0..1 when value is outside the range.
        /// Example: start 10, end 20, value 15 gives 0.5. Equal start and end make the divisor
        /// zero, which in double arithmetic gives infinity or NaN rather than an exception.
        /// </summary>
        private static double GetFraction(double start, double end, double value) {
            // When end < start the bounds are swapped so the divisor is positive, and the result
            // is flipped with 1 - x to measure from the original start again. This equals the
            // plain formula: start 20, end 10, value 12 swaps to 10..20 and gives 1 - 2/10 = 0.8,
            // and (12-20)/(10-20) is also 0.8.
            if (end < start) {
                double temp = start;
                start = end;
                end = temp;
                return 1.0 - (value - start) / (end - start);
            }
            return (value - start) / (end - start);
        }
        /// <summary>
        /// Places the level crossing on the segment from start to end by linear interpolation of
        /// the two corner values. Example: start (0,0) with value 1, end (10,0) with value 5, level
        /// 2 gives fraction 0.25 and the point (2.5, 0). In Trace each call is on an edge whose
        /// ends lie on opposite sides of level, so the values differ and the fraction stays within
        /// 0..1.
        /// </summary>
        private static System.Drawing.PointF Interpolate(System.Drawing.PointF start, System.Drawing.PointF end, double startValue, double endValue, double level) {
            double fraction = ContourTracer.GetFraction(startValue, endValue, level);
            // The arithmetic runs in double and is narrowed to float only when the PointF is
            // built.
            return new System.Drawing.PointF((float)(start.X + fraction * (end.X - start.X)), (float)(start.Y + fraction * (end.Y - start.Y)));
        }
        /// <summary>
        /// Three-dimensional version used by ClassifyCell. The same fraction is applied to X, Y and
        /// Z, so a crossing also gets a third coordinate lying between the two corners' values.
        /// </summary>
        private static Point3D Interpolate(Point3D start, Point3D end, double startValue, double endValue, double level) {
            double fraction = ContourTracer.GetFraction(startValue, endValue, level);
            return new Point3D(start.X + fraction * (end.X - start.X), start.Y + fraction * (end.Y - start.Y), start.Z + fraction * (end.Z - start.Z));
        }
        /// <summary>
        /// Builds the polygons covering the part of the cell whose values lie in the closed band
        /// from lower to upper. Each ContourPolygon gets a vertex array in order around the cell
        /// boundary and an index array. Taken in pairs, the index array names two vertices
        /// interpolated at the same threshold, which mark the polygon edges that run along the
        /// lower or upper contour line. The returned collection is never null, but it can be empty.
        /// </summary>
        public static PolygonCollection ClassifyCell(GridPoint pointA, GridPoint pointB, GridPoint pointC, GridPoint pointD, double valueA, double valueB, double valueC, double valueD, double lower, double upper) {
            // Each corner is coded 0 below lower, 2 above upper, and 1 otherwise. Both bounds
            // count as inside the band, so a value equal to lower or upper codes as 1.
            char codeA = valueA < lower ? '0' : (valueA > upper ? '2' : '1');
            char codeB = valueB < lower ? '0' : (valueB > upper ? '2' : '1');
            char codeC = valueC < lower ? '0' : (valueC > upper ? '2' : '1');
            char codeD = valueD < lower ? '0' : (valueD > upper ? '2' : '1');
            // The key lists the four codes in A, B, C, D order. Example: lower 3, upper 10 and
            // values A=5, B=12, C=0, D=7 give codes 1, 2, 0, 1 and the key 1201.
            string key = string.Format("{0}{1}{2}{3}", new object[] {
            codeA,
            codeB,
            codeC,
            codeD
        });
            // The corner grid points become Point3D so that each crossing can carry an
            // interpolated third coordinate.
            Point3D cornerA = new Point3D(pointA);
            Point3D cornerB = new Point3D(pointB);
            Point3D cornerC = new Point3D(pointC);
            Point3D cornerD = new Point3D(pointD);
            PolygonCollection polygons = new PolygonCollection();
            // The mean of the corners, coded like a corner, stands in for the cell centre. Only
            // the branches from 0101 through 2010 consult it. In those keys the same corner codes
            // allow either one joined band region or two separate ones. Example: values 5, 12, 0,
            // 7 have mean 6, which codes as 1.
            double average = (valueA + valueB + valueC + valueD) / 4d;
            char centerCode = average < lower ? '0' : (average > upper ? '2' : '1');
            string text = key;
            // B and D are in the band and A and C are below. Each of A and C is cut off by a piece
            // of the lower line. With an in-band centre, one hexagon joins B and D, and its pairs
            // (0,5) and (2,3) are the line pieces near A and near C.
            if (text == "0101") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                if (centerCode == '1') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, cornerD, p4 }, new int[] { 0, 5, 2, 3 }));
                }
                else {
                    // Any other centre leaves the band as two triangles, one at B and one at D,
                    // each bounded by one lower-line piece.
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2 }, new int[] { 0, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, cornerD, p4 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            // A and C are in the band and B and D are below, so the lower line cuts off B and D.
            // An in-band centre joins A and C in one hexagon with pairs (1,2) near B and (4,5)
            // near D. Otherwise there are two triangles, at A and at C.
            if (text == "1010") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                if (centerCode == '1') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerC, p3, p4 }, new int[] { 1, 2, 4, 5 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p4 }, new int[] { 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p2, cornerC, p3 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            // Same shape and index pairs as 1010, but B and D are above upper, so the crossings
            // are taken at upper instead of lower.
            if (text == "1212") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                if (centerCode == '1') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerC, p3, p4 }, new int[] { 1, 2, 4, 5 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p4 }, new int[] { 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p2, cornerC, p3 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            // Mirror of 0101 with A and C above upper. The same vertex and pair layout is used,
            // with crossings on the upper line.
            if (text == "2121") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                if (centerCode == '1') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, cornerD, p4 }, new int[] { 0, 5, 2, 3 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2 }, new int[] { 0, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, cornerD, p4 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            // Below and above corners alternate, so every edge is crossed by both lines, giving
            // eight crossings numbered around the boundary from A towards B, C and D. An in-band
            // centre gives one octagon whose pairs (0,7), (1,2), (3,4) and (5,6) are the four line
            // pieces near A, B, C and D.
            if (text == "0202") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, lower);
                Point3D p5 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p6 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p7 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p8 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                if (centerCode == '1') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4, p5, p6, p7, p8 }, new int[] { 0, 7, 1, 2, 3, 4, 5, 6 }));
                }
                else {
                    // Centre above upper: the above region of B and D joins across the middle, so
                    // the band falls into a strip around A (p1, p2, p7, p8) and a strip around C
                    // (p3 to p6).
                    if (centerCode == '2') {
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p7, p8 }, new int[] { 0, 3, 1, 2 }));
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, p4, p5, p6 }, new int[] { 0, 3, 1, 2 }));
                    }
                    else {
                        // Centre below lower: A and C join instead, leaving the strips around B
                        // and around D.
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p5, p6, p7, p8 }, new int[] { 0, 3, 1, 2 }));
                    }
                }
                return polygons;
            }
            // Mirror of 0202 with A and C above and B and D below. Each edge's upper crossing is
            // now listed before its lower one. A centre below lower yields the strips around A and
            // C, and one above upper yields the strips around B and D.
            if (text == "2020") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, upper);
                Point3D p5 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p6 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p7 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p8 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                if (centerCode == '1') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4, p5, p6, p7, p8 }, new int[] { 0, 7, 1, 2, 3, 4, 5, 6 }));
                }
                else {
                    if (centerCode == '0') {
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p7, p8 }, new int[] { 0, 3, 1, 2 }));
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, p4, p5, p6 }, new int[] { 0, 3, 1, 2 }));
                    }
                    else {
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                        polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p5, p6, p7, p8 }, new int[] { 0, 3, 1, 2 }));
                    }
                }
                return polygons;
            }
            // A and C are above, B is in the band and D is below. An in-band or below-lower centre
            // gives one heptagon: pair (0,6) is the upper line near A, (2,3) the upper line near
            // C, and (4,5) the lower line near D. A centre above upper joins A and C over the
            // middle, leaving a triangle at B and a separate strip near D.
            if (text == "2120") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p5 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                if (centerCode == '1' || centerCode == '0') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, p4, p5, p6 }, new int[] { 0, 6, 2, 3, 4, 5 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2 }, new int[] { 0, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, p4, p5, p6 }, new int[] { 0, 3, 1, 2 }));
                }
                return polygons;
            }
            // Lower-side twin of 2120: A and C are below, B is in the band and D is above. Here a
            // centre below lower separates the triangle at B from the strip near D, while an
            // in-band or above-upper centre keeps them joined.
            if (text == "0102") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p5 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                if (centerCode == '1' || centerCode == '2') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, p4, p5, p6 }, new int[] { 0, 6, 2, 3, 4, 5 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2 }, new int[] { 0, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, p4, p5, p6 }, new int[] { 0, 3, 1, 2 }));
                }
                return polygons;
            }
            // A and C are above, B is below and D is in the band. The heptagon joins the strip
            // near B (pairs (0,6) and (1,2)) with the triangle at D (pair (3,4)). A centre above
            // upper splits these into two polygons.
            if (text == "2021") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p5 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                if (centerCode == '1' || centerCode == '0') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4, p5, cornerD, p6 }, new int[] { 0, 6, 1, 2, 3, 4 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p5, cornerD, p6 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            // Mirror of 2021 with above and below swapped. A centre below lower splits the strip
            // near B from the triangle at D.
            if (text == "0201") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p5 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                if (centerCode == '1' || centerCode == '2') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4, p5, cornerD, p6 }, new int[] { 0, 6, 1, 2, 3, 4 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p5, cornerD, p6 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            // A is in the band, B and D are above and C is below. The heptagon runs from A through
            // the strip near C. A centre above upper splits it into a triangle at A (upper
            // crossings on AB and AD) and a four-sided strip near C.
            if (text == "1202") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p5 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                if (centerCode == '1' || centerCode == '0') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4, p5, p6 }, new int[] { 1, 2, 3, 4, 5, 6 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p6 }, new int[] { 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p2, p3, p4, p5 }, new int[] { 0, 3, 1, 2 }));
                }
                return polygons;
            }
            // Below-lower counterpart of 1202. A centre below lower yields the separate triangle
            // at A and the strip near C.
            if (text == "1020") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p5 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                if (centerCode == '1' || centerCode == '2') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4, p5, p6 }, new int[] { 1, 2, 3, 4, 5, 6 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p6 }, new int[] { 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p2, p3, p4, p5 }, new int[] { 0, 3, 1, 2 }));
                }
                return polygons;
            }
            // C is in the band, A is below and B and D are above. The heptagon's pairs are (0,6),
            // the lower line near A, plus (1,2) and (4,5), the upper lines near B and D. A centre
            // above upper separates the strip near A from the triangle at C.
            if (text == "0212") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                Point3D p5 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                if (centerCode == '1' || centerCode == '0') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerC, p4, p5, p6 }, new int[] { 0, 6, 1, 2, 4, 5 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p5, p6 }, new int[] { 0, 3, 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, cornerC, p4 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            // Above and below swapped from 0212. A centre below lower gives the separate strip
            // near A and triangle at C.
            if (text == "2010") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p5 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p6 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                if (centerCode == '1' || centerCode == '2') {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerC, p4, p5, p6 }, new int[] { 0, 6, 1, 2, 4, 5 }));
                }
                else {
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p5, p6 }, new int[] { 0, 3, 1, 2 }));
                    polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p3, cornerC, p4 }, new int[] { 0, 2 }));
                }
                return polygons;
            }
            text = key;
            // No corner lies outside the band, so the whole cell is one polygon. Its empty index
            // array means no edge lies on a contour line.
            if (text == "1111") {
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, cornerC, cornerD }, new int[0]));
                return polygons;
            }
            // Only D is in the band and the rest are above. A triangle at D is cut off by the
            // upper line through the AD and CD crossings, which form the pair (0,1).
            if (text == "2221") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, cornerD }, new int[] { 0, 1 }));
                return polygons;
            }
            // Only C is in the band, with the rest above: a triangle at C bounded by the upper
            // line, pair (0,2).
            if (text == "2212") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerC, p2 }, new int[] { 0, 2 }));
                return polygons;
            }
            // Only B is in the band, with the rest above: a triangle at B on the upper line.
            if (text == "2122") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2 }, new int[] { 0, 2 }));
                return polygons;
            }
            // Only A is in the band. The crossings are computed from B and from D towards A, which
            // gives the same points as the other direction.
            if (text == "1222") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerA, valueB, valueA, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerA, valueD, valueA, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2 }, new int[] { 1, 2 }));
                return polygons;
            }
            // Below-lower counterparts of the four single-corner triangles above follow, for D, C,
            // B and A in turn. Each triangle is cut off by the lower line.
            if (text == "0001") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, cornerD }, new int[] { 0, 1 }));
                return polygons;
            }
            if (text == "0010") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerC, p2 }, new int[] { 0, 2 }));
                return polygons;
            }
            if (text == "0100") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2 }, new int[] { 0, 2 }));
                return polygons;
            }
            if (text == "1000") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerA, valueB, valueA, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerA, valueD, valueA, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2 }, new int[] { 1, 2 }));
                return polygons;
            }
            // One corner lies on the far side of the band from the other three. The band is a
            // strip around that corner (D here) between the two lines: pair (0,3) is the upper
            // piece and (1,2) the lower. One branch serves both keys because the four crossings
            // still form a ring whichever side D lies on.
            if (text == "2220" || text == "0002") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerD, valueC, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                return polygons;
            }
            // Same strip shape around C. Pair (0,3) is the lower piece through p1 and p4, and
            // (1,2) is the upper piece.
            if (text == "2202" || text == "0020") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                return polygons;
            }
            // Strip around B, built from the AB and CB crossings at both thresholds.
            if (text == "2022" || text == "0200") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerC, cornerB, valueC, valueB, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                return polygons;
            }
            // Strip around A. The crossings are computed from B and from D towards A, with pair
            // (0,3) on the lower line and (1,2) on the upper line.
            if (text == "0222" || text == "2000") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerA, valueB, valueA, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerA, valueB, valueA, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerA, valueD, valueA, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerA, valueD, valueA, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                return polygons;
            }
            // Two neighbouring corners are below and two are in the band, so the lower line runs
            // straight across the cell. For 0011 the band quadrilateral lies on the CD side, and
            // pair (0,1) is that line.
            if (text == "0011") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, cornerC, cornerD }, new int[] { 0, 1 }));
                return polygons;
            }
            // 0110: the lower line runs from AB to DC and the band lies on the BC side. Pair (0,3)
            // joins the first and last vertices.
            if (text == "0110") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, cornerC, p2 }, new int[] { 0, 3 }));
                return polygons;
            }
            // 1100: the band lies on the AB side, with the line pieces at indices 2 and 3.
            if (text == "1100") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, p1, p2 }, new int[] { 2, 3 }));
                return polygons;
            }
            // 1001: the band lies on the AD side, with the line pieces at indices 1 and 2.
            if (text == "1001") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerD }, new int[] { 1, 2 }));
                return polygons;
            }
            // The above-upper versions of the four half-cell cases follow, with the same vertex
            // layouts but cut by the upper line.
            if (text == "2211") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, cornerC, cornerD }, new int[] { 0, 1 }));
                return polygons;
            }
            if (text == "2112") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, cornerC, p2 }, new int[] { 0, 3 }));
                return polygons;
            }
            if (text == "1122") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, p1, p2 }, new int[] { 2, 3 }));
                return polygons;
            }
            if (text == "1221") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerD }, new int[] { 1, 2 }));
                return polygons;
            }
            // Two neighbouring corners are above and two below, so the band crosses the whole cell
            // between the two lines. For 2200, pair (0,1) is the upper piece and (2,3) the lower.
            if (text == "2200") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 1, 2, 3 }));
                return polygons;
            }
            // Same crossing strip running from AB to DC. The vertex order puts both AB crossings
            // first, so the pairs become (0,3) for upper and (1,2) for lower.
            if (text == "2002") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                return polygons;
            }
            // Mirror of 2200 with the below side at A and B. Pair (0,1) is now the lower line and
            // (2,3) the upper.
            if (text == "0022") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 1, 2, 3 }));
                return polygons;
            }
            // Mirror of 2002: pair (0,3) is the lower line and (1,2) the upper.
            if (text == "0220") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4 }, new int[] { 0, 3, 1, 2 }));
                return polygons;
            }
            // The keys from here to 1210 each have one corner below, one above and two in the
            // band, giving a hexagon with one lower and one upper line piece. For 0211, pair (0,5)
            // is the lower line near A and (1,2) the upper line near B.
            if (text == "0211") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerC, cornerD, p4 }, new int[] { 0, 5, 1, 2 }));
                return polygons;
            }
            // A is above and D is below. Pair (0,5) is the upper line near A and (3,4) the lower
            // line near D.
            if (text == "2110") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, cornerC, p2, p3, p4 }, new int[] { 0, 5, 3, 4 }));
                return polygons;
            }
            // C is above and D is below. Pair (2,3) is the lower line near C, through the BC and
            // DC crossings, and (4,5) is the upper line near D.
            if (text == "1102") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, p1, p2, p3, p4 }, new int[] { 2, 3, 4, 5 }));
                return polygons;
            }
            // B is below and C is above. Pair (1,2) is the lower line near B and (3,4) the upper
            // line near C.
            if (text == "1021") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4, cornerD }, new int[] { 1, 2, 3, 4 }));
                return polygons;
            }
            // A is above and B is below. Pair (0,5) is the upper line near A and (1,2) the lower
            // line near B.
            if (text == "2011") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerC, cornerD, p4 }, new int[] { 0, 5, 1, 2 }));
                return polygons;
            }
            // A is below and D is above. Pair (0,5) is the lower line near A and (3,4) the upper
            // line near D.
            if (text == "0112") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, cornerC, p2, p3, p4 }, new int[] { 0, 5, 3, 4 }));
                return polygons;
            }
            // C is above and D is below. Pair (2,3) is the upper line near C and (4,5) the lower
            // line near D.
            if (text == "1120") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, p1, p2, p3, p4 }, new int[] { 2, 3, 4, 5 }));
                return polygons;
            }
            // B is above and C is below, matching the 1201 example: p1 on AB sits at fraction
            // (10-5)/(12-5) = 5/7 from A. Pair (1,2) is the upper line near B and (3,4) the lower
            // line near C.
            if (text == "1201") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4, cornerD }, new int[] { 1, 2, 3, 4 }));
                return polygons;
            }
            // Diagonal layout: A is above and C is below, with B and D in the band. Pair (0,5) is
            // the upper line near A and (2,3) the lower line near C.
            if (text == "2101") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, cornerD, p4 }, new int[] { 0, 5, 2, 3 }));
                return polygons;
            }
            // A is below and C is above. Pair (0,5) is the lower line near A and (2,3) the upper
            // line near C.
            if (text == "0121") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, cornerD, p4 }, new int[] { 0, 5, 2, 3 }));
                return polygons;
            }
            // B is below and D is above. Pair (1,2) is the lower line near B and (4,5) the upper
            // line near D.
            if (text == "1012") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerC, p3, p4 }, new int[] { 1, 2, 4, 5 }));
                return polygons;
            }
            // B is above and D is below. Pair (1,2) is the upper line near B and (4,5) the lower
            // line near D.
            if (text == "1210") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerC, p3, p4 }, new int[] { 1, 2, 4, 5 }));
                return polygons;
            }
            // One corner is above and the other three are in the band, giving a pentagon that cuts
            // off that corner with the upper line. For 1211 the corner is B, and the pair is
            // (1,2).
            if (text == "1211") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerC, cornerD }, new int[] { 1, 2 }));
                return polygons;
            }
            // Corner A is cut off. The two AB and AD upper crossings sit at the ends of the vertex
            // array, so the pair is (0,4).
            if (text == "2111") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, cornerC, cornerD, p2 }, new int[] { 0, 4 }));
                return polygons;
            }
            // Corner D is cut off, with the upper line at indices 3 and 4.
            if (text == "1112") {
                Point3D p1 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, cornerC, p1, p2 }, new int[] { 3, 4 }));
                return polygons;
            }
            // Corner C is cut off, with the upper line at indices 2 and 3.
            if (text == "1121") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, p1, p2, cornerD }, new int[] { 2, 3 }));
                return polygons;
            }
            // The same four pentagon shapes follow for a single corner below lower, cut by the
            // lower line: B, then A, D and C.
            if (text == "1011") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, cornerC, cornerD }, new int[] { 1, 2 }));
                return polygons;
            }
            if (text == "0111") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, cornerC, cornerD, p2 }, new int[] { 0, 4 }));
                return polygons;
            }
            if (text == "1110") {
                Point3D p1 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, cornerC, p1, p2 }, new int[] { 3, 4 }));
                return polygons;
            }
            if (text == "1101") {
                Point3D p1 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, cornerB, p1, p2, cornerD }, new int[] { 2, 3 }));
                return polygons;
            }
            // Five-sided band region around A, bounded by one upper line and one lower line.
            if (text == "1200") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4 }, new int[] { 1, 2, 3, 4 }));
                return polygons;
            }
            // From here to the end, each key has one in-band corner and the other three outside on
            // both sides, as with 1200. For 0120, pair (0,4) is the lower line from AB to DC and
            // (2,3) the upper line near C.
            if (text == "0120") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, p4 }, new int[] { 0, 4, 2, 3 }));
                return polygons;
            }
            // Pair (0,1) is the lower line from AD to BC, and (3,4) is the upper line near D.
            if (text == "0012") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, cornerC, p3, p4 }, new int[] { 0, 1, 3, 4 }));
                return polygons;
            }
            // Pair (0,4) is the upper line near A, and (1,2) is the lower line from AB to DC.
            if (text == "2001") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerD, p4 }, new int[] { 0, 4, 1, 2 }));
                return polygons;
            }
            // Pair (1,2) is the lower line near B, and (3,4) is the upper line from BC to AD.
            if (text == "1022") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4 }, new int[] { 1, 2, 3, 4 }));
                return polygons;
            }
            // Pair (0,4) is the upper line from AB to DC, and (2,3) is the lower line near C.
            if (text == "2102") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, p4 }, new int[] { 0, 4, 2, 3 }));
                return polygons;
            }
            // Pair (0,1) is the upper line from AD to BC, and (3,4) is the lower line near D.
            if (text == "2210") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, cornerC, p3, p4 }, new int[] { 0, 1, 3, 4 }));
                return polygons;
            }
            // Pair (0,4) is the lower line near A, and (1,2) is the upper line from AB to DC.
            if (text == "0221") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerD, p4 }, new int[] { 0, 4, 1, 2 }));
                return polygons;
            }
            // Pair (1,2) is the lower line from AB to DC, and (3,4) is the upper line near D.
            if (text == "1002") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4 }, new int[] { 1, 2, 3, 4 }));
                return polygons;
            }
            // Pair (0,4) is the upper line near A, and (2,3) is the lower line from BC to AD.
            if (text == "2100") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, p4 }, new int[] { 0, 4, 2, 3 }));
                return polygons;
            }
            // Pair (0,4) is the lower line from AB to DC, and (1,2) is the upper line near B.
            if (text == "0210") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerC, p4 }, new int[] { 0, 4, 1, 2 }));
                return polygons;
            }
            // Pair (0,1) is the lower line from AD to BC, and (2,3) is the upper line near C.
            if (text == "0021") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4, cornerD }, new int[] { 0, 1, 2, 3 }));
                return polygons;
            }
            // Pair (1,2) is the upper line from AB to DC, and (3,4) is the lower line near D.
            if (text == "1220") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { cornerA, p1, p2, p3, p4 }, new int[] { 1, 2, 3, 4 }));
                return polygons;
            }
            // Pair (0,4) is the lower line near A, and (2,3) is the upper line from BC to AD.
            if (text == "0122") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p4 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, cornerB, p2, p3, p4 }, new int[] { 0, 4, 2, 3 }));
                return polygons;
            }
            // Pair (0,4) is the upper line from AB to DC, and (1,2) is the lower line near B.
            if (text == "2012") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerA, cornerB, valueA, valueB, lower);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, upper);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, cornerC, p4 }, new int[] { 0, 4, 1, 2 }));
                return polygons;
            }
            // Pair (0,1) is the upper line from AD to BC, and (2,3) is the lower line near C.
            if (text == "2201") {
                Point3D p1 = ContourTracer.Interpolate(cornerA, cornerD, valueA, valueD, upper);
                Point3D p2 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, upper);
                Point3D p3 = ContourTracer.Interpolate(cornerB, cornerC, valueB, valueC, lower);
                Point3D p4 = ContourTracer.Interpolate(cornerD, cornerC, valueD, valueC, lower);
                polygons.Polygons.Add(new ContourPolygon(new Point3D[] { p1, p2, p3, p4, cornerD }, new int[] { 0, 1, 2, 3 }));
                return polygons;
            }
            // Reached by keys that match no branch above, such as 0000 and 2222, where the whole
            // cell lies outside the band. The collection is returned empty.
            return polygons;
        }
}
