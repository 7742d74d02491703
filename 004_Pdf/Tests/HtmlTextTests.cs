using System.Drawing;
using System.Drawing.Imaging;
using Xunit;

public class HtmlTextTests
{
    [Fact]
    public void HtmlTextIsCutIntoPagesBetweenLines()
    {
        var renderer = new HtmlTextRenderer();
        string html = "<h1>Title</h1>" + string.Concat(System.Linq.Enumerable.Repeat("<p>A line of <b>bold</b> and <i>italic</i> text</p>", 20));
        renderer.SetContent(html, new Font("Arial", 10), Brushes.Black, 12);
        Assert.True(renderer.Width > 100);
        float height = renderer.Height;

        // 100 pt is 133 px: the cut moves up to the top of the line it would split
        var part = new RectangleF(0, 0, renderer.Width * 72 / 96, 100);
        int start = 0, pages = 0;
        bool moved = false;
        while (start < height)
        {
            int next;
            using (Image image = renderer.RenderMetafile(part, start, out next))
                Assert.IsType<Metafile>(image);
            Assert.InRange(next, start + 1, start + 133);
            moved |= next < start + 133 && next < height;
            start = next;
            pages++;
        }
        Assert.True(pages >= 2);
        Assert.True(moved);

        // new content lays out again
        renderer.SetContent("<p>one</p><br><p>two</p>", new Font("Arial", 10), Brushes.Black, 12);
        Assert.True(renderer.Height < height / 5);
    }
}
