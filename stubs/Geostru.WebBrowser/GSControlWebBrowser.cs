// Stand-in for the outside map browser control: a plain panel (no browser engine); it shows the address, keeps the drawn objects, and its picture is the panel as drawn.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Geostru.WebBrowser
{
    public class GSControlWebBrowser : UserControl
    {
        public class EventCoord : EventArgs
        {
            public EventCoord(string lat, string lng) { latitudine = lat; longitudine = lng; }
            public string latitudine { get; }
            public string longitudine { get; }
        }

        public delegate void InfoCoordinateHandler(object sender, EventCoord e);
        public event InfoCoordinateHandler InfoCoordinate;

        private readonly Label _address = new Label { Dock = DockStyle.Top, AutoSize = false, Height = 20 };

        public GSControlWebBrowser()
        {
            BackColor = Color.White;
            Controls.Add(_address);
        }

        public string SelectedLanguage { get; set; } = "";
        /// <summary>Whether a place is shown (set by the callers after a search).</summary>
        public bool ZonaVisualizzata { get; set; }
        /// <summary>The objects drawn on the map.</summary>
        public new ArrayList Container { get; } = new ArrayList();

        public void Navigate(string address, bool search, object options, bool satellite)
        {
            _address.Text = address;
            ZonaVisualizzata = search;
        }

        public void Navigate(string latitude, string longitude, bool search, object options, bool satellite)
        {
            _address.Text = latitude + " " + longitude;
            ZonaVisualizzata = search;
            InfoCoordinate?.Invoke(this, new EventCoord(latitude, longitude));
        }

        /// <summary>No engine shows the page: the panel is left blank.</summary>
        public void SetHtml(string html)
        {
            _address.Text = "";
        }

        public void CaricaSelezione(ArrayList objects)
        {
            Container.Clear();
            if (objects != null) Container.AddRange(objects);
        }

        public Image getImage()
        {
            var bmp = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
            if (Width > 0 && Height > 0) DrawToBitmap(bmp, new Rectangle(0, 0, Width, Height));
            return bmp;
        }
    }
}
