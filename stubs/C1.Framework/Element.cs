// Stand-in for C1.Framework.Element: a node of a laid out element tree with its bounds (pixels, relative to its parent).
using System.Collections;
using System.Drawing;

namespace C1.Framework
{
    public class Element
    {
        private ArrayList children;

        public Element Parent { get; private set; }

        /// <summary>Bounds relative to the parent, in pixels.</summary>
        public Rectangle Bounds;

        public bool HasChildren
        {
            get { return children != null && children.Count > 0; }
        }

        public ArrayList Children
        {
            get { return children ?? (children = new ArrayList()); }
        }

        public void Add(Element child)
        {
            child.Parent = this;
            Children.Add(child);
        }

        /// <summary>
        /// The bounds relative to <paramref name="ancestor"/>; null means the root of the tree.
        /// </summary>
        public Rectangle GetBounds(Element ancestor)
        {
            Rectangle r = Bounds;
            for (Element p = Parent; p != null && p != ancestor; p = p.Parent)
                r.Offset(p.Bounds.Location);
            return r;
        }
    }
}
