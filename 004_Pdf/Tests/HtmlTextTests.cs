using System.Drawing;
using System.Drawing.Imaging;
using Xunit;

public class HtmlTextTests
{
    [Fact]
    public void HtmlTextIsCutIntoPagesBetweenLines()
    {
        var renderer = new HtmlTextRenderer();
        renderer.SetContent("<h1>Title</h1>", new Font("Arial", 10), Brushes.Black, 12);
        int title = (int)renderer.Height;
        string html = "<h1>Title</h1>" + string.Concat(System.Linq.Enumerable.Repeat("<p>A line of <b>bold</b> and <i>italic</i> text</p>", 20));
        renderer.SetContent(html, new Font("Arial", 10), Brushes.Black, 12);
        Assert.True(renderer.Width > 100);
        float height = renderer.Height;

        // A page of the title and three and a half lines (heights as measured with the machine's
        // fonts): the cut moves up to the top of the line it would split
        int page = title + ((int)height - title) / 20 * 7 / 2;
        var part = new RectangleF(0, 0, renderer.Width * 72 / 96, page * 72f / 96);
        int start = 0, pages = 0;
        bool moved = false;
        while (start < height)
        {
            int next;
            using (Image image = renderer.RenderMetafile(part, start, out next))
                Assert.IsType<Metafile>(image);
            Assert.InRange(next, start + 1, start + page);
            moved |= next < start + page && next < height;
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
