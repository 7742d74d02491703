/// <summary>
/// Kind of a drawing shape. The values are the shape-type numbers of the Office drawing format: RTF
/// writes them as the shapeType property and VML names them in _x0000_tNNN, and DocxLoader casts
/// those numbers back. WordShape.ShapeType creates one element class per kind.
/// </summary>
internal enum ShapeKind
{
	/// <summary>
	/// Three names share 0, so they compare equal and a switch can hold only one case label among
	/// them; which of the three Enum.ToString returns for 0 is not fixed.
	/// </summary>
	a = 0, NotPrimitive = a, Freeform = a,
	b = 1, Rectangle = b,
	c = 2, RoundRectangle = c,
	d = 3, Ellipse = d,
	e = 4,
	f = 5, IsoscelesTriangle = f,
	g = 6, RightTriangle = g,
	/// <summary>
	/// Values run on without gaps from 7 to 23 here, and the numbered names keep their own count,
	/// so Kind01 is 9 rather than 1.
	/// </summary>
	h = 7, i = 8, Kind01 = 9, Kind02 = 10, Kind03 = 11, Kind04 = 12, Kind05 = 13, Kind06 = 14,
	Kind07 = 15, Kind08 = 16, Kind09 = 17, Kind10 = 18,
	/// <summary>
	/// Arc is defined through Kind11, so it always equals 19 and moves with Kind11 if that value
	/// changes.
	/// </summary>
	Kind11 = 19, Arc = Kind11,
	/// <summary>
	/// Line is tied to Kind12 in the same way and equals 20.
	/// </summary>
	Kind12 = 20, Line = Kind12,
	Kind13 = 21, Kind14 = 22, Kind15 = 23, y = 24, z = 25, aa = 26, ab = 27, ac = 28,
	ad = 29, ae = 30, af = 31, ag = 32, ah = 33, ai = 34, aj = 35, ak = 36,
	al = 37, am = 38, an = 39, ao = 40, ap = 41, aq = 42, ar = 43, @as = 44,
	at = 45, au = 46, av = 47, aw = 48, ax = 49, ay = 50, az = 51, ba = 52,
	bb = 53, bc = 54, Kind16 = 55, Kind17 = 56, Kind18 = 57, Kind19 = 58, Kind20 = 59, Kind21 = 60,
	bj = 61, bk = 62, bl = 63, Kind22 = 64, Kind23 = 65, bo = 66, bp = 67, bq = 68,
	br = 69, bs = 70, Kind24 = 71, Kind25 = 72, Kind26 = 73, Kind27 = 74,
	/// <summary>
	/// PictureFrame takes the value of bx, so both are 75.
	/// </summary>
	bx = 75, PictureFrame = bx,
	by = 76, bz = 77, ca = 78, cb = 79, cc = 80, cd = 81, ce = 82, cf = 83,
	Kind28 = 84, Kind29 = 85, Kind30 = 86, Kind31 = 87, Kind32 = 88, cl = 89, cm = 90, cn = 91,
	Kind33 = 92, cp = 93, cq = 94, Kind34 = 95, Kind35 = 96, Kind36 = 97, Kind37 = 98, cv = 99,
	cw = 100, cx = 101, cy = 102, cz = 103, da = 104, db = 105, dc = 106, dd = 107,
	de = 108, df = 109, dg = 110, dh = 111, di = 112, dj = 113, dk = 114, dl = 115,
	/// <summary>
	/// No member is given 119, so casting 119 to ShapeKind yields an unnamed value for which
	/// Enum.IsDefined returns false.
	/// </summary>
	dm = 116, dn = 117, dp = 118, dr = 120, ds = 121, dt = 122, du = 123, dv = 124,
	dw = 125, dx = 126, dy = 127, dz = 128, ea = 129, eb = 130, ec = 131, ed = 132,
	ee = 133, ef = 134, eg = 135, eh = 136, ei = 137, ej = 138, ek = 139, el = 140,
	em = 141, en = 142, eo = 143, ep = 144, eq = 145, er = 146, es = 147, et = 148,
	eu = 149, ev = 150, ew = 151, ex = 152, ey = 153, ez = 154, fa = 155, fb = 156,
	fc = 157, fd = 158, fe = 159, ff = 160, fg = 161, fh = 162, fi = 163, fj = 164,
	fk = 165, fl = 166, fm = 167, fn = 168, fo = 169, fp = 170, fq = 171, fr = 172,
	fs = 173, ft = 174, fu = 175, fv = 176, fw = 177, fx = 178, fy = 179, fz = 180,
	ga = 181, gb = 182, Kind38 = 183, Kind39 = 184, Kind40 = 185, Kind41 = 186, Kind42 = 187, Kind43 = 188,
	gi = 189, gj = 190, gk = 191, gl = 192, gm = 193, gn = 194, go = 195, gp = 196,
	gq = 197, gr = 198, gs = 199, gt = 200, gu = 201,
	/// <summary>
	/// TextBox, at 202, is the largest value, and any larger number cast to ShapeKind has no name
	/// either.
	/// </summary>
	gv = 202, TextBox = gv
}
