internal partial class DocxPackageWriter {
    /// <summary>
    /// Writes the whole DrawingML theme part to the given writer in one pass, as a fixed sequence
    /// of nested start/end pairs. Apart from the hard-coded tables, its only input is the "Office"
    /// palette from this.context. Every WriteStartElement is closed by a matching WriteEndElement
    /// further down. Adding or removing an element therefore means keeping those pairs balanced, or
    /// the nesting of everything after it shifts.
    /// </summary>
    private void WriteTheme(System.Xml.XmlWriter writer) {
        // Passing false writes standalone="no" into the XML declaration.
        writer.WriteStartDocument(false);
        // Raw text bypasses the writer's own formatting, so this puts a line break between the
        // declaration and the theme root. It has to come after WriteStartDocument and before the
        // first element.
        writer.WriteRaw(System.Environment.NewLine);
        // Start: theme
        writer.WriteStartElement("a", "theme", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // Start: Namespace Declaration
        writer.WriteAttributeString("xmlns", "a", null, "http://schemas.openxmlformats.org/drawingml/2006/main");
        // End: Namespace Declaration
        writer.WriteAttributeString("name", "Office Theme");
        // Start: themeElements
        writer.WriteStartElement("themeElements", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // Start: clrScheme
        System.Drawing.Color[] colors = this.context.GetPaletteColors("Office");
        // The color scheme reads the palette by fixed positions: 0 and 1 feed lt1 and dk1, 2 and 3
        // feed lt2 and dk2, 4 through 9 feed accent1 to accent6, and 10 and 11 feed hlink and
        // folHlink. A palette with fewer than 12 entries makes one of the later reads throw
        // IndexOutOfRangeException partway through, after part of the document has already been
        // written.
        writer.WriteStartElement("clrScheme", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // The scheme name here, the font scheme name and the format scheme name are all the
        // literal "Office", the same key used to fetch the palette above.
        writer.WriteAttributeString("name", "Office");
        // Start: dk1
        writer.WriteStartElement("dk1", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // dk1 and lt1 use sysClr rather than srgbClr. Here val names a system color and lastClr
        // carries the palette value in the hex form produced by DocumentContext.ColorToHex.
        writer.WriteStartElement("sysClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("val", "windowText");
        // The indices are swapped relative to the element order: dk1 takes colors[1], while lt1
        // below takes colors[0].
        writer.WriteAttributeString("lastClr", DocumentContext.ColorToHex(colors[1]));
        writer.WriteEndElement();
        // End: dk1
        writer.WriteEndElement();
        // Start: lt1
        writer.WriteStartElement("lt1", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteStartElement("sysClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("val", "window");
        writer.WriteAttributeString("lastClr", DocumentContext.ColorToHex(colors[0]));
        writer.WriteEndElement();
        // End: lt1
        writer.WriteEndElement();
        // Start: dk2
        writer.WriteStartElement("dk2", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // dk2 takes colors[3] and lt2 takes colors[2], the same dark-from-odd, light-from-even
        // pattern as the first pair.
        writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("val", DocumentContext.ColorToHex(colors[3]));
        writer.WriteEndElement();
        // End: dk2
        writer.WriteEndElement();
        // Start: lt2
        writer.WriteStartElement("lt2", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("val", DocumentContext.ColorToHex(colors[2]));
        writer.WriteEndElement();
        // End: lt2
        writer.WriteEndElement();
        // accentIndex runs from 1 to 6 and supplies both the element name and the palette slot,
        // offset by 3. So accent1 reads colors[4] and accent6 reads colors[9].
        for (int accentIndex = 1; (accentIndex <= 6); accentIndex = (accentIndex + 1)) {
            // Start: accent
            writer.WriteStartElement(("accent" + accentIndex.ToString()), "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("val", DocumentContext.ColorToHex(colors[(accentIndex + 3)]));
            writer.WriteEndElement();
            // End: accent
            writer.WriteEndElement();
        }
        // Start: hlink
        writer.WriteStartElement("hlink", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // hlink and folHlink use the two slots right after the accents, colors[10] and colors[11].
        writer.WriteAttributeString("val", DocumentContext.ColorToHex(colors[10]));
        writer.WriteEndElement();
        // End: hlink
        writer.WriteEndElement();
        // Start: folHlink
        writer.WriteStartElement("folHlink", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("val", DocumentContext.ColorToHex(colors[11]));
        writer.WriteEndElement();
        // End: folHlink
        writer.WriteEndElement();
        // End: clrScheme
        writer.WriteEndElement();
        // Start: fontScheme
        writer.WriteStartElement("fontScheme", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("name", "Office");
        // Each row describes one script: column 0 is the script code, column 1 the typeface used
        // in majorFont, and column 2 the typeface preferred in minorFont. Both loops below walk
        // every row in this order, so the row order becomes the order of the font elements in the
        // output. Adding a script means adding a full three-column row.
        string[,] scriptFonts = new string[,] {
                {
                        "Grek",
                        "",
                        ""},
                {
                        "Cyrl",
                        "",
                        ""},
                {
                        "Jpan",
                        "ＭＳ Ｐゴシック",
                        ""},
                {
                        "Hang",
                        "맑은 고딕",
                        ""},
                {
                        "Hans",
                        "宋体",
                        ""},
                {
                        "Hant",
                        "微軟正黑體",
                        "新細明體"},
                {
                        "Arab",
                        "Times New Roman",
                        "Arial"},
                {
                        "Hebr",
                        "Times New Roman",
                        "Arial"},
                {
                        "Thai",
                        "Angsana New",
                        "Cordia New"},
                {
                        "Ethi",
                        "Nyala",
                        ""},
                {
                        "Beng",
                        "Vrinda",
                        ""},
                {
                        "Gujr",
                        "Shruti",
                        ""},
                {
                        "Khmr",
                        "MoolBoran",
                        "DaunPenh"},
                {
                        "Knda",
                        "Tunga",
                        ""},
                {
                        "Guru",
                        "Raavi",
                        ""},
                {
                        "Cans",
                        "Euphemia",
                        ""},
                {
                        "Cher",
                        "Plantagenet Cherokee",
                        ""},
                {
                        "Yiii",
                        "Microsoft Yi Baiti",
                        ""},
                {
                        "Tibt",
                        "Microsoft Himalaya",
                        ""},
                {
                        "Thaa",
                        "MV Boli",
                        ""},
                {
                        "Deva",
                        "Mangal",
                        ""},
                {
                        "Telu",
                        "Gautami",
                        ""},
                {
                        "Taml",
                        "Latha",
                        ""},
                {
                        "Syrc",
                        "Estrangelo Edessa",
                        ""},
                {
                        "Orya",
                        "Kalinga",
                        ""},
                {
                        "Mlym",
                        "Kartika",
                        ""},
                {
                        "Laoo",
                        "DokChampa",
                        ""},
                {
                        "Sinh",
                        "Iskoola Pota",
                        ""},
                {
                        "Mong",
                        "Mongolian Baiti",
                        ""},
                {
                        "Viet",
                        "Times New Roman",
                        "Arial"}};
        // Start: majorFont
        writer.WriteStartElement("majorFont", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // majorFont and minorFont differ only in the Latin typeface and in which table column
        // their per-script loop reads.
        writer.WriteStartElement("latin", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("typeface", "Cambria");
        writer.WriteEndElement();
        // Start: ea
        writer.WriteStartElement("ea", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("typeface", "");
        writer.WriteEndElement();
        // Start: cs
        writer.WriteStartElement("cs", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("typeface", "");
        writer.WriteEndElement();
        // Each row yields one font element carrying the script code and the column 1 typeface. For
        // example, the "Arab" row gives script="Arab" typeface="Times New Roman".
        for (int majorIndex = 0; (majorIndex < scriptFonts.GetLength(0)); majorIndex = (majorIndex + 1)) {
            // Start: font
            writer.WriteStartElement("font", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("script", scriptFonts[majorIndex, 0]);
            writer.WriteAttributeString("typeface", scriptFonts[majorIndex, 1]);
            writer.WriteEndElement();
        }
        // End: majorFont
        writer.WriteEndElement();
        // Start: minorFont
        writer.WriteStartElement("minorFont", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // The minor font's Latin typeface is Calibri, where the major font used Cambria.
        writer.WriteStartElement("latin", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("typeface", "Calibri");
        writer.WriteEndElement();
        // Start: ea
        writer.WriteStartElement("ea", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("typeface", "");
        writer.WriteEndElement();
        // Start: cs
        writer.WriteStartElement("cs", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("typeface", "");
        writer.WriteEndElement();
        // This loop walks the same rows as the major loop, but picks each row's typeface from
        // column 2 and falls back to column 1.
        for (int minorIndex = 0; (minorIndex < scriptFonts.GetLength(0)); minorIndex = (minorIndex + 1)) {
            // Start: font
            writer.WriteStartElement("font", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("script", scriptFonts[minorIndex, 0]);
            string minorTypeface = scriptFonts[minorIndex, 2];
            // For example, the "Arab" row has "Arial" in column 2, so its minor font is Arial,
            // while its major font stays Times New Roman. The "Ethi" row has no column 2 value, so
            // its minor font falls back to "Nyala", the same as its major font.
            if ((minorTypeface != "")) {
                writer.WriteAttributeString("typeface", minorTypeface);
            }
            else {
                writer.WriteAttributeString("typeface", scriptFonts[minorIndex, 1]);
            }
            writer.WriteEndElement();
        }
        // End: minorFont
        writer.WriteEndElement();
        // End: fontScheme
        writer.WriteEndElement();
        // Start: fmtScheme
        writer.WriteStartElement("fmtScheme", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // The fill list holds one solid fill followed by two gradients. All of them use the
        // placeholder scheme color phClr rather than a fixed color.
        writer.WriteAttributeString("name", "Office");
        // Start: fillStyleLst
        writer.WriteStartElement("fillStyleLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // Start: solidFill
        writer.WriteStartElement("solidFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // Start: schemeClr
        writer.WriteStartElement("schemeClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        writer.WriteAttributeString("val", "phClr");
        writer.WriteEndElement();
        // End: solidFill
        writer.WriteEndElement();
        // Each gradient stop row has four columns: position, tint, shade and satMod, and an empty
        // cell omits that child. Here row 1 yields pos="25000" with tint 37000, shade 98000 and
        // satMod 300000. Row 2 yields pos="100000" with tint 5000 and satMod 350000, and no shade.
        string[,] fillStops1 = new string[,] {
                {
                        "0",
                        "50000",
                        "98000",
                        "300000"},
                {
                        "25000",
                        "37000",
                        "98000",
                        "300000"},
                {
                        "100000",
                        "5000",
                        "",
                        "350000"}};
        // The third argument only sets the scaled attribute of the linear gradient: this first
        // gradient gets scaled="1".
        this.WriteGradientFill(writer, fillStops1, true);
        string[,] fillStops2 = new string[,] {
                {
                        "0",
                        "",
                        "75000",
                        "160000"},
                {
                        "62000",
                        "",
                        "",
                        "125000"},
                {
                        "100000",
                        "80000",
                        "",
                        "140000"}};
        // The second fill gradient is written with scaled="0"; otherwise it has the same structure
        // as the first, with one gs element per stop row.
        this.WriteGradientFill(writer, fillStops2, false);
        // End: fillStyleLst
        writer.WriteEndElement();
        // Start: lnStyleLst
        string[,] lineStyles = new string[,] {
                {
                        "6350",
                        "solid"},
                {
                        "25400",
                        "solid"},
                {
                        "34925",
                        "solid"}};
        // Each lineStyles row becomes one ln element: column 0 supplies the width attribute and
        // column 1 the prstDash value. Cap, compound type, alignment and the phClr fill are
        // identical for every line.
        writer.WriteStartElement("lnStyleLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
        for (int lineIndex = 0; (lineIndex < fillStops2.GetLength(0)); lineIndex = (lineIndex + 1)) {
            // Start: ln
            writer.WriteStartElement("ln", "http://schemas.openxmlformats.org/drawingml/2006/main");
            // The three rows give widths 6350, 25400 and 34925, each with a solid dash.
            writer.WriteAttributeString("w", lineStyles[lineIndex, 0]);
            writer.WriteAttributeString("cap", "rnd");
            writer.WriteAttributeString("cmpd", "sng");
            writer.WriteAttributeString("algn", "ctr");
            // Start: solidFill
            writer.WriteStartElement("solidFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
            // Start: schemeClr
            writer.WriteStartElement("schemeClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("val", "phClr");
            writer.WriteEndElement();
            // End: solidFill
            writer.WriteEndElement();
            // Start: prstDash
            writer.WriteStartElement("prstDash", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("val", lineStyles[lineIndex, 1]);
            writer.WriteEndElement();
            // End: ln
            writer.WriteEndElement();
        }
        // End: lnStyleLst
        writer.WriteEndElement();
        // Start: effectStyleLst
        string[,] effectStyles = new string[,] {
                {
                        "63500",
                        "",
                        "",
                        "25400",
                        "5400000",
                        "",
                        "43137",
                        "",
                        "",
                        "",
                        "",
                        "",
                        ""},
                {
                        "50800",
                        "",
                        "",
                        "38100",
                        "5400000",
                        "",
                        "45882",
                        "0",
                        "16500000",
                        "12700",
                        "powder",
                        "",
                        "50800"},
                {
                        "12700",
                        "25000",
                        "28000",
                        "38100",
                        "5400000",
                        "-100000",
                        "",
                        "0",
                        "0",
                        "",
                        "",
                        "139700",
                        "38100"}};
        // Each effectStyles row has 13 columns. Columns 0 to 5 are attributes of the shadow or
        // reflection element (blurRad, stA, endPos, dist, dir, sy). Column 6 is the alpha of a
        // black srgbClr child. Columns 7 and 8 are the camera and light-rig revolutions, 9 and 10
        // the contour width and preset material, and 11 and 12 the bevel width and height. An
        // empty cell leaves that attribute or child out.
        writer.WriteStartElement("effectStyleLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // Traced row by row: row 0 gives an outerShdw with blurRad 63500, dist 25400, dir 5400000
        // and alpha 43137, and no 3D part. Row 1 gives a similar shadow plus scene3d and sp3d. Row
        // 2 has an stA value, so it becomes a reflection with no color child.
        for (int effectIndex = 0; (effectIndex < effectStyles.GetLength(0)); effectIndex = (effectIndex + 1)) {
            string blurRadius = effectStyles[effectIndex, 0];
            // startAlpha does double duty. Besides filling stA, any non-empty value switches the
            // element name from outerShdw to reflection.
            string startAlpha = effectStyles[effectIndex, 1];
            string endPosition = effectStyles[effectIndex, 2];
            string distance = effectStyles[effectIndex, 3];
            string direction = effectStyles[effectIndex, 4];
            string scaleY = effectStyles[effectIndex, 5];
            // Start: effectStyle
            writer.WriteStartElement("effectStyle", "http://schemas.openxmlformats.org/drawingml/2006/main");
            // Start: effectLst
            writer.WriteStartElement("effectLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
            // Start: outerShdw OR reflection
            writer.WriteStartElement(((startAlpha != "")
                            ? "reflection"
                            : "outerShdw"), "http://schemas.openxmlformats.org/drawingml/2006/main");
            // Every attribute must be written before the srgbClr child below, because XmlWriter
            // cannot add attributes to an element once child content has started.
            if ((blurRadius != "")) {
                writer.WriteAttributeString("blurRad", blurRadius);
            }
            if ((startAlpha != "")) {
                writer.WriteAttributeString("stA", startAlpha);
            }
            if ((endPosition != "")) {
                writer.WriteAttributeString("endPos", endPosition);
            }
            if ((distance != "")) {
                writer.WriteAttributeString("dist", distance);
            }
            if ((direction != "")) {
                writer.WriteAttributeString("dir", direction);
            }
            if ((scaleY != "")) {
                writer.WriteAttributeString("sy", scaleY);
            }
            // Only rows with an alpha value get a color child. Its color is fixed black, and the
            // row supplies just the alpha. Row 2 has no alpha, so its reflection element has no
            // children.
            string shadowAlpha = effectStyles[effectIndex, 6];
            if ((shadowAlpha != "")) {
                writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
                writer.WriteAttributeString("val", "000000");
                // Start: alpha
                writer.WriteStartElement("alpha", "http://schemas.openxmlformats.org/drawingml/2006/main");
                writer.WriteAttributeString("val", shadowAlpha);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            // End: outerShdw OR reflection
            writer.WriteEndElement();
            // End: effectLst
            writer.WriteEndElement();
            // Columns 7 to 12 describe the 3D part, which is written only when at least one of the
            // two revolution columns is set. Rows 1 and 2 qualify; row 0 does not.
            string cameraRevolution = effectStyles[effectIndex, 7];
            string lightRigRevolution = effectStyles[effectIndex, 8];
            string contourWidth = effectStyles[effectIndex, 9];
            string presetMaterial = effectStyles[effectIndex, 10];
            string bevelWidth = effectStyles[effectIndex, 11];
            string bevelHeight = effectStyles[effectIndex, 12];
            if (((cameraRevolution != "")
                        || (lightRigRevolution != ""))) {
                // Start: scene3d
                writer.WriteStartElement("scene3d", "http://schemas.openxmlformats.org/drawingml/2006/main");
                // The camera preset, field of view, lat and lon are fixed values; only the
                // revolution comes from the row, "0" for both rows 1 and 2.
                if ((cameraRevolution != "")) {
                    // Start: camera
                    writer.WriteStartElement("camera", "http://schemas.openxmlformats.org/drawingml/2006/main");
                    writer.WriteAttributeString("prst", "orthographicFront");
                    writer.WriteAttributeString("fov", "0");
                    // Start: rot
                    writer.WriteStartElement("rot", "http://schemas.openxmlformats.org/drawingml/2006/main");
                    writer.WriteAttributeString("lat", "0");
                    writer.WriteAttributeString("lon", "0");
                    writer.WriteAttributeString("rev", cameraRevolution);
                    writer.WriteEndElement();
                    // End: camera
                    writer.WriteEndElement();
                }
                if ((lightRigRevolution != "")) {
                    // Start: lightRig
                    writer.WriteStartElement("lightRig", "http://schemas.openxmlformats.org/drawingml/2006/main");
                    // The rig type is derived from the revolution string: exactly "0" gives
                    // threePt, and anything else gives contrasting. Row 1 has "16500000" and gets
                    // contrasting; row 2 has "0" and gets threePt.
                    writer.WriteAttributeString("rig", ((lightRigRevolution != "0")
                                    ? "contrasting"
                                    : "threePt"));
                    writer.WriteAttributeString("dir", "t");
                    // Start: rot
                    writer.WriteStartElement("rot", "http://schemas.openxmlformats.org/drawingml/2006/main");
                    writer.WriteAttributeString("lat", "0");
                    writer.WriteAttributeString("lon", "0");
                    writer.WriteAttributeString("rev", lightRigRevolution);
                    writer.WriteEndElement();
                    // End: lightRig
                    writer.WriteEndElement();
                }
                // End: scene3d
                writer.WriteEndElement();
                // Start: sp3d
                writer.WriteStartElement("sp3d", "http://schemas.openxmlformats.org/drawingml/2006/main");
                // sp3d is written whenever scene3d is, even if every 3D column is empty. Row 1
                // sets contourW 12700 and prstMaterial "powder"; row 2 sets neither.
                if ((contourWidth != "")) {
                    writer.WriteAttributeString("contourW", contourWidth);
                }
                if ((presetMaterial != "")) {
                    writer.WriteAttributeString("prstMaterial", presetMaterial);
                }
                // Start: bevelT
                writer.WriteStartElement("bevelT", "http://schemas.openxmlformats.org/drawingml/2006/main");
                // bevelT is always emitted inside sp3d, with w and h added only when present. Row
                // 1 gives h="50800" alone, and row 2 gives w="139700" h="38100".
                if ((bevelWidth != "")) {
                    writer.WriteAttributeString("w", bevelWidth);
                }
                if ((bevelHeight != "")) {
                    writer.WriteAttributeString("h", bevelHeight);
                }
                // End: bevelT
                writer.WriteEndElement();
                // Start: contourClr
                writer.WriteStartElement("contourClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
                // Start: schemeClr
                writer.WriteStartElement("schemeClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
                // The contour color is the placeholder phClr for every row that reaches this
                // point.
                writer.WriteAttributeString("val", "phClr");
                writer.WriteEndElement();
                // End: contourClr
                writer.WriteEndElement();
                // End: sp3d
                writer.WriteEndElement();
            }
            // End: effectStyle
            writer.WriteEndElement();
        }
        // End: effectStyleLst
        writer.WriteEndElement();
        // Start: bgFillStyleLst
        writer.WriteStartElement("bgFillStyleLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // Start: solidFill
        writer.WriteStartElement("solidFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // Start: schemeClr
        writer.WriteStartElement("schemeClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // The background list follows the same shape as the fill list: one phClr solid fill
        // followed by two gradients.
        writer.WriteAttributeString("val", "phClr");
        writer.WriteEndElement();
        // End: solidFill
        writer.WriteEndElement();
        // These stops use the same four-column layout as the fill gradients: position, tint,
        // shade, satMod. For example, row 0 yields pos="0" with shade 75000 and satMod 250000, and
        // no tint.
        string[,] backgroundStops1 = new string[,] {
                {
                        "0",
                        "",
                        "75000",
                        "250000"},
                {
                        "20000",
                        "",
                        "85000",
                        "175000"},
                {
                        "100000",
                        "5000",
                        "",
                        "350000"}};
        // Both background gradients are written with scaled="1", unlike the second fill gradient.
        this.WriteGradientFill(writer, backgroundStops1, true);
        string[,] backgroundStops2 = new string[,] {
                {
                        "0",
                        "",
                        "50000",
                        "145000"},
                {
                        "30000",
                        "",
                        "65000",
                        "155000"},
                {
                        "100000",
                        "60000",
                        "",
                        "170000"}};
        this.WriteGradientFill(writer, backgroundStops2, true);
        // End: bgFillStyleLst
        writer.WriteEndElement();
        // End: fmtScheme
        writer.WriteEndElement();
        // End: themeElements
        writer.WriteEndElement();
        // Start: objectDefaults
        writer.WriteStartElement("objectDefaults", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // End: objectDefaults
        writer.WriteEndElement();
        // Start: extraClrSchemeLst
        writer.WriteStartElement("extraClrSchemeLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // End: extraClrSchemeLst
        writer.WriteEndElement();
        // End: theme
        writer.WriteEndElement();
        // Every element has already been ended explicitly above, so with the current pairing this
        // only finishes the document.
        writer.WriteEndDocument();
    }
    /// <summary>
    /// This entry point always asks the core writer for a linear gradient, by passing an empty path
    /// type.
    /// </summary>
    private void WriteGradientFill(System.Xml.XmlWriter writer, string[,] stops, bool scaled) {
        this.WriteGradientFillCore(writer, stops, scaled, "");
    }
    /// <summary>
    /// Writes one gradFill: a gs element per row of stops, then either a path element (when
    /// pathType is non-empty) or a lin element. Each stops row must have at least four columns,
    /// because columns 0 to 3 are read on every row; fewer throw IndexOutOfRangeException. A null
    /// cell in columns 1 to 3 throws NullReferenceException at the .Length check.
    /// </summary>
    private void WriteGradientFillCore(System.Xml.XmlWriter writer, string[,] stops, bool scaled, string pathType) {
        // Start: gradFill
        writer.WriteStartElement("gradFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
        // rotWithShape is fixed at "1" for every gradient. Being an attribute, it must be written
        // before gsLst starts.
        writer.WriteAttributeString("rotWithShape", "1");
        // Start: gsLst
        writer.WriteStartElement("gsLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
        for (int stopIndex = 0; (stopIndex < stops.GetLength(0)); stopIndex = (stopIndex + 1)) {
            // Start: gs
            writer.WriteStartElement("gs", "http://schemas.openxmlformats.org/drawingml/2006/main");
            // The position is copied as-is; unlike the tint, shade and satMod columns, column 0 is
            // never checked for emptiness.
            writer.WriteAttributeString("pos", stops[stopIndex, 0]);
            // Start: schemeClr
            writer.WriteStartElement("schemeClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("val", "phClr");
            // Children appear in the fixed order tint, shade, satMod, skipping empty cells. For
            // example, the row {"0", "", "75000", "160000"} gives a schemeClr with only shade
            // 75000 and satMod 160000.
            if ((stops[stopIndex, 1].Length > 0)) {
                // Start: tint
                writer.WriteStartElement("tint", "http://schemas.openxmlformats.org/drawingml/2006/main");
                writer.WriteAttributeString("val", stops[stopIndex, 1]);
                writer.WriteEndElement();
            }
            if ((stops[stopIndex, 2].Length > 0)) {
                // Start: shade
                writer.WriteStartElement("shade", "http://schemas.openxmlformats.org/drawingml/2006/main");
                writer.WriteAttributeString("val", stops[stopIndex, 2]);
                writer.WriteEndElement();
            }
            if ((stops[stopIndex, 3].Length > 0)) {
                // Start: satMod
                writer.WriteStartElement("satMod", "http://schemas.openxmlformats.org/drawingml/2006/main");
                writer.WriteAttributeString("val", stops[stopIndex, 3]);
                writer.WriteEndElement();
            }
            // End: schemeClr
            writer.WriteEndElement();
            // End: gs
            writer.WriteEndElement();
        }
        // End: gsLst
        writer.WriteEndElement();
        // A non-empty pathType writes a path gradient whose fillToRect has all four edges set to
        // 100000, in place of the linear element. WriteGradientFill always passes an empty type,
        // so calls made through it take the lin branch.
        if ((pathType.Length > 0)) {
            // Start: path
            writer.WriteStartElement("path", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("path", pathType);
            // Start: fillToRect
            writer.WriteStartElement("fillToRect", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("l", "100000");
            writer.WriteAttributeString("t", "100000");
            writer.WriteAttributeString("r", "100000");
            writer.WriteAttributeString("b", "100000");
            writer.WriteEndElement();
            // End: path
            writer.WriteEndElement();
        }
        else {
            // Start: lin
            writer.WriteStartElement("lin", "http://schemas.openxmlformats.org/drawingml/2006/main");
            // The angle 16200000 is the same for every linear gradient. Only the scaled flag
            // varies, mapped from the bool to "1" or "0".
            writer.WriteAttributeString("ang", "16200000");
            writer.WriteAttributeString("scaled", ((scaled == true)
                            ? "1"
                            : "0"));
            writer.WriteEndElement();
        }
        // End: gradFill
        writer.WriteEndElement();
    }
}
