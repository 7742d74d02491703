/*
 * Loads and saves a Layout's page settings in two formats. ReadLegacyXml reads each value from a
 * legacy XML node through Legacy.Utils, falling back to the same defaults the fields start with.
 * It also fills the owning report's watermark picture settings from the same node. For the current
 * format, one static LayoutPropsTable pairs each stored property name with a writer delegate and a
 * reader delegate that act on the Layout passed in. The IC1Serializable methods in Layout.cs hand
 * their writer or reader to this table. Paper size is the one entry converted on the way out and
 * back, between PaperKind and C1PaperSize.
 */
using System;
using System.Text;
using System.Drawing.Printing;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    partial class Layout
    {
        #region Legacy Serialization
        /// <summary>
        /// Each read passes a fallback equal to the field's initializer in Layout.cs, so a missing
        /// attribute leaves the value a new Layout would have. All lengths are twips, so 1440 is
        /// one inch and the 9360 width fallback is 6.5 inches.
        /// </summary>
        internal void ReadLegacyXml( C1.Win.Document.Serialization.XmlNodeWrapperBase wrapper )
        {
            _width = Legacy.Utils.ReadDouble( wrapper, "Width", 9360 );

            _marginLeft   = Legacy.Utils.ReadDouble( wrapper, "MarginLeft",   1440 );
            _marginTop    = Legacy.Utils.ReadDouble( wrapper, "MarginTop",    1440 );
            _marginRight  = Legacy.Utils.ReadDouble( wrapper, "MarginRight",  1440 );
            _marginBottom = Legacy.Utils.ReadDouble( wrapper, "MarginBottom", 1440 );

            _orientation  = Legacy.Utils.ReadEnum<OrientationEnum>( wrapper, "Orientation", OrientationEnum.Auto );
            _columns      = Legacy.Utils.ReadInt           ( wrapper, "Columns", 1 );
            _columnLayout = Legacy.Utils.ReadEnum<ColumnLayoutEnum>( wrapper, "ColumnLayout", ColumnLayoutEnum.Down );

            // Legacy nodes store PaperKind directly and name the custom dimensions CustomWidth and
            // CustomHeight. The props table below instead stores a C1PaperSize and uses
            // CustomPageWidth and CustomPageHeight.
            _paperSize    = Legacy.Utils.ReadEnum<PaperKind>( wrapper, "PaperSize", PaperKind.Custom );
            _customWidth  = Legacy.Utils.ReadDouble        ( wrapper, "CustomWidth",  0 );
            _customHeight = Legacy.Utils.ReadDouble        ( wrapper, "CustomHeight", 0 );

            _pageHeader   = Legacy.Utils.ReadEnum<HdrFtrEnum>( wrapper, "PageHeader", HdrFtrEnum.AllPages );
            _pageFooter   = Legacy.Utils.ReadEnum<HdrFtrEnum>( wrapper, "PageFooter", HdrFtrEnum.AllPages );

            _labelSpacingX = Legacy.Utils.ReadDouble(wrapper, "LabelSpacingX", 0);
            _labelSpacingY = Legacy.Utils.ReadDouble(wrapper, "LabelSpacingY", 0);

            // The watermark picture settings live on the owning report's Watermark object but are
            // read from this same legacy layout node, with the picture holder built against
            // _report.
            _report.Watermark.pictureHolder = Legacy.Utils.ReadPictureHolder(wrapper, "Picture", _report, null);
            _report.Watermark.pictureAlignValue = Legacy.Utils.ReadEnum<PictureAlignEnum>(wrapper, "PictureAlign", PictureAlignEnum.CenterMiddle);
            _report.Watermark.pictureScaleValue = Legacy.Utils.ReadEnum<PictureScaleEnum>(wrapper, "PictureScale", PictureScaleEnum.Clip);

            // The legacy PictureShow value is translated into WatermarkVisibility; any value not
            // listed in the cases, AllPages included, ends in the default branch and becomes
            // AllPages.
            switch (Legacy.Utils.ReadEnum<PictureShowEnum>(wrapper, "PictureShow", PictureShowEnum.AllPages))
            {
                case PictureShowEnum.NoPages:          _report.Watermark.visibilityMode = WatermarkVisibility.Hidden;         break;
                case PictureShowEnum.FirstPage:        _report.Watermark.visibilityMode = WatermarkVisibility.FirstPage;      break;
                case PictureShowEnum.AllButFirstPage:  _report.Watermark.visibilityMode = WatermarkVisibility.AllButFirstPage; break;
                default:                               _report.Watermark.visibilityMode = WatermarkVisibility.AllPages;       break;
            }
        }
        #endregion

        #region Props Table
        /// <summary>
        /// A single table serves every Layout instance: the delegates keep no state of their own
        /// and receive the Layout they act on as an argument.
        /// </summary>
        private readonly static Layout.LayoutPropsTable _propsTable = new Layout.LayoutPropsTable();

        /// <summary>
        /// Maps each stored property name to a write delegate and a read delegate. Writers hand the
        /// writer the matching Default* constant from Layout.cs along with the value. Readers parse
        /// the value and assign the private field directly, bypassing the property setters, so
        /// loading runs no range checks, clears no size cache and raises no change notification.
        /// </summary>
        private class LayoutPropsTable : C1PropsTable<Layout>
        {
            private const string WidthProp       = "Width";

            private const string MarginProp      = "Margin"; // used for MarginLeft
            private const string MarginTopProp   = "MarginTop";
            private const string MarginRightProp = "MarginRight";
            private const string MarginBottomProp= "MarginBottom";

            private const string OrientationProp = "Orientation";

            private const string ColumnsProp     = "Columns";
            private const string ColumnLayoutProp= "ColumnLayout";

            private const string PaperSizeProp   = "PaperSize";
            private const string PageHeaderProp  = "PageHeader";
            private const string PageFooterProp  = "PageFooter";

            private const string CustomPageWidthProp  = "CustomPageWidth";
            private const string CustomPageHeightProp = "CustomPageHeight";

            private const string LabelSpacingXProp  = "LabelSpacingX";
            private const string LabelSpacingYProp = "LabelSpacingY";
            public LayoutPropsTable()
            {
                RegisterProp( WidthProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteDouble( WidthProp, o._width, DefaultWidth ); },
                              delegate(C1ReaderBase  r, Layout o) { o._width = r.ReadDouble(); } );

                RegisterProp( MarginProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteDouble( MarginProp, o._marginLeft, DefaultMargin ); },
                              delegate(C1ReaderBase  r, Layout o) { o._marginLeft = r.ReadDouble(); } );

                RegisterProp( MarginTopProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteDouble( MarginTopProp, o._marginTop, DefaultMargin ); },
                              delegate(C1ReaderBase  r, Layout o) { o._marginTop = r.ReadDouble(); } );
                RegisterProp( MarginRightProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteDouble( MarginRightProp, o._marginRight, DefaultMargin ); },
                              delegate(C1ReaderBase  r, Layout o) { o._marginRight = r.ReadDouble(); } );
                RegisterProp( MarginBottomProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteDouble( MarginBottomProp, o._marginBottom, DefaultMargin ); },
                              delegate(C1ReaderBase  r, Layout o) { o._marginBottom = r.ReadDouble(); } );

                RegisterProp( OrientationProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteEnum( OrientationProp, o._orientation, DefaultOrientation ); },
                              delegate(C1ReaderBase  r, Layout o) { o._orientation = r.ReadEnum<OrientationEnum>(); } );

                RegisterProp( ColumnsProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteInt( ColumnsProp, o._columns, DefaultColumns ); },
                              delegate(C1ReaderBase  r, Layout o) { o._columns = r.ReadInt(); } );

                RegisterProp( ColumnLayoutProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteEnum( ColumnLayoutProp, o._columnLayout, DefaultColumnLayout ); },
                              delegate(C1ReaderBase  r, Layout o) { o._columnLayout = r.ReadEnum<ColumnLayoutEnum>(); } );

                // Paper size is the only property stored in a type other than its field's: the
                // PaperKind field is written and read as a C1PaperSize.
                RegisterProp( PaperSizeProp,
                              delegate(C1WriterBase w, Layout o) 
                              {
                                  C1PaperSize paperSize;
                                  // Nothing is written when the kind is Custom or has no
                                  // C1PaperSize counterpart; in those cases only the
                                  // CustomPageWidth and CustomPageHeight entries describe the
                                  // page. Unlike the other entries, no default argument is passed.
                                  if(o._paperSize != PaperKind.Custom && C1PaperSizeConverter.TryToC1PaperSize(o._paperSize, out paperSize))
                                     w.WriteEnum<C1PaperSize>( PaperSizeProp, paperSize );
                              },
                              delegate(C1ReaderBase  r, Layout o) 
                              {
                                  // The out argument writes straight into _paperSize, so when the
                                  // conversion fails the field is overwritten with Custom just
                                  // below.
                                  C1PaperSize paperSize = r.ReadEnum<C1PaperSize>();
                                  if (!C1PaperSizeConverter.TryFromC1PaperSize(paperSize, out o._paperSize))
                                  {
                                      o._paperSize = PaperKind.Custom;
                                      // For a C1PaperSize with no PaperKind equivalent, the page
                                      // keeps its physical size by storing the paper's dimensions
                                      // as custom twips. If no paper entry is found either, the
                                      // custom dimensions are left as they were.
                                      var paper = C1PaperSizeConverter.PaperByPaperSize(paperSize);
                                      if (paper != null)
                                      {
                                          o._customWidth = paper.Width.Convert(UnitTypeEnum.Twip);
                                          o._customHeight = paper.Height.Convert(UnitTypeEnum.Twip);
                                      }
                                  }
                              } );

                RegisterProp( PageHeaderProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteEnum( PageHeaderProp, o._pageHeader, DefaultPageHeader ); },
                              delegate(C1ReaderBase  r, Layout o) { o._pageHeader = r.ReadEnum<HdrFtrEnum>(); } );

                RegisterProp( PageFooterProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteEnum( PageFooterProp, o._pageFooter, DefaultPageFooter ); },
                              delegate(C1ReaderBase  r, Layout o) { o._pageFooter = r.ReadEnum<HdrFtrEnum>(); } );

                RegisterProp( CustomPageWidthProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteDouble( CustomPageWidthProp, o._customWidth, DefaultCustomWidth ); },
                              delegate(C1ReaderBase  r, Layout o) { o._customWidth = r.ReadDouble(); } );

                RegisterProp( CustomPageHeightProp,
                              delegate(C1WriterBase w, Layout o) { w.WriteDouble( CustomPageHeightProp, o._customHeight, DefaultCustomHeight ); },
                              delegate(C1ReaderBase  r, Layout o) { o._customHeight = r.ReadDouble(); } );

                RegisterProp(LabelSpacingXProp,
                              delegate (C1WriterBase w, Layout o) { w.WriteDouble(LabelSpacingXProp, o._labelSpacingX, DefaultLabelSpacingX); },
                              delegate (C1ReaderBase r, Layout o) { o._labelSpacingX = r.ReadDouble(); });

                RegisterProp(LabelSpacingYProp,
                              delegate (C1WriterBase w, Layout o) { w.WriteDouble(LabelSpacingYProp, o._labelSpacingY, DefaultLabelSpacingY); },
                              delegate (C1ReaderBase r, Layout o) { o._labelSpacingY = r.ReadDouble(); });
            }
        }
        #endregion
    }
}
