/*
 * Builds an outline tree while layout items are walked. Current acts as a stack: PushElement adds
 * a node under Current, or under a node found by parent name, and makes it current, and PopElement
 * goes back through Previous. ProcessItem pushes around each item whose Page holds a NestedElement
 * and grafts the subtree kept in an AreaContainer's Metrics. PageState turns captioned nodes into
 * document outline entries, while ColumnMetrics only records link targets.
 */
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport;

internal class OutlineTreeNode
{
    public OutlineTreeNode Parent;
    public OutlineTreeNode Previous;
    public OutlineNode OutlineNode;
    public NestedElement Element;
    public C1LinkTargetBase LinkTarget;
    public OutlineTreeNodeList Children = new OutlineTreeNodeList();
}

internal class OutlineTreeNodeList : List<OutlineTreeNode>
{
}

internal abstract class OutlineTreeBuilder
{
    public OutlineTreeNode Root;
    public OutlineTreeNode Current;

    protected abstract void DoGenerateOutline(OutlineTreeNode node, C1LinkTargetBase defaultTarget);
    protected abstract string GetBookmarkPrefix();

    public OutlineTreeBuilder()
    {
        Root = new OutlineTreeNode();
        Current = Root;
    }

    /// <summary>
    /// Reuses the render object's bookmark if it has one; otherwise it stores a new one from
    /// GetBookmarkPrefix, so later links to the item name the same bookmark.
    /// </summary>
    private string GetBookmark(LayoutItem item)
    {
        if (item.Render.Bookmark != null) // The object already has a bookmark.
            return item.Render.Bookmark;

        string bookmark = GetBookmarkPrefix();
        item.Render.Bookmark = bookmark;
        return bookmark;
    }

    /// <summary>
    /// Only the top level is re-parented onto node, and deeper nodes keep their parents.
    /// DoGenerateOutline runs for every node, so outline entries are built under the new parent.
    /// </summary>
    private void AttachSubtree(OutlineTreeNode node, OutlineTreeNodeList children, bool addChildren)
    {
        foreach (OutlineTreeNode child in children)
        {
            if (addChildren)
            {
                child.Parent = node;
                node.Children.Add(child);
            }

            DoGenerateOutline(child, child.LinkTarget);

            if (child.Children.Count > 0)
                AttachSubtree(child, child.Children, false);
        }
    }

    private void ProcessItem(LayoutItem item)
    {
        if (item.Page != null)
            PushElement(item.Page, new C1.Win.Document.C1LinkTarget(null, GetBookmark(item)));

        AreaContainer container = item as AreaContainer;
        if (container == null)
        {
            if (item.HasChildren)
            {
                foreach (LayoutItem child in item.Children)
                    ProcessItem(child);
            }
        }
        else
        {
            // Metrics is cleared after grafting so the same subtree is not attached again.
            AttachSubtree(Current, container.Metrics.Root.Children, true);
            container.Metrics = null;
        }

        if (item.Page != null)
            PopElement();
    }

    /// <summary>
    /// Searches the node itself, then its children from newest to oldest, then its ancestors; with
    /// no match, the topmost ancestor is returned.
    /// </summary>
    protected OutlineTreeNode FindNode(OutlineTreeNode node, string name)
    {
        if (node.Element != null && node.Element.Name == name)
            return node;

        for (int i = node.Children.Count - 1; i >= 0; i--)
        {
            if (node.Children[i].Element.Name == name)
                return node.Children[i];
        }

        OutlineTreeNode found = node;
        for (; found.Parent != null; found = found.Parent)
        {
            if (found.Element.Name == name)
                return found;
        }
        return found;
    }

    public void PushElement(NestedElement element, C1LinkTargetBase target)
    {
        OutlineTreeNode parent;
        if (!string.IsNullOrEmpty(element.ParentName))
            parent = FindNode(Current, element.ParentName);
        else
            parent = Current;

        OutlineTreeNode node = new OutlineTreeNode();
        node.Element = element;
        node.Parent = parent;
        parent.Children.Add(node);
        DoGenerateOutline(node, target);
        // Previous holds the node that was current, not the parent, so PopElement returns to it
        // even when the new node went under a named parent.
        node.Previous = Current;
        Current = node;
    }

    public void PopElement()
    {
        Current = Current.Previous;
    }

    public void ProcessControlList(LayoutItem item)
    {
        if (Current != Root)
        {
            C1LinkTargetBase defaultTargetBase = null;
            // Walks up from Current until a node already has a target, giving each node it passes
            // one shared target, made once on first need, that bookmarks item.
            for (OutlineTreeNode node = Current; node != null && node.LinkTarget == null; node = node.Parent)
            {
                if (defaultTargetBase == null)
                    defaultTargetBase = new C1.Win.Document.C1LinkTarget(null, GetBookmark(item));

                node.LinkTarget = defaultTargetBase;
                if (node.OutlineNode != null)
                    node.OutlineNode.LinkTarget = defaultTargetBase;
            }
        }

        ProcessItem(item);
    }
}

internal class PageState : OutlineTreeBuilder
{
    public BraneLia Report;
    protected override string GetBookmarkPrefix()
    {
        return this.Report.NextFieldTag();
    }

    protected override void DoGenerateOutline(OutlineTreeNode node, C1LinkTargetBase defaultTarget)
    {
        OutlineNode outline = null;
        // Only a captioned node gets an outline entry, placed under the parent's entry or, when
        // the parent has none, among the document's top-level outlines.
        if (node.Element.Caption != null)
        {
            outline = new C1.Win.Document.OutlineNode();
            outline.Caption = node.Element.Caption;

            node.LinkTarget = defaultTarget;
            outline.LinkTarget = defaultTarget;
        }

        if (outline != null)
        {
            node.OutlineNode = outline;
            if (node.Parent.OutlineNode == null)
                this.Report.InternalDocument.Outlines.Add(outline);
            else
                node.Parent.OutlineNode.Children.Add(outline);
        }
        else
            node.OutlineNode = node.Parent.OutlineNode;
    }
}

internal class ColumnMetrics : OutlineTreeBuilder
{
    public BraneLia ReportInstance;
    public ColumnMetrics(BraneLia report)
    {
        this.ReportInstance = report;
    }

    protected override string GetBookmarkPrefix()
    {
        return this.ReportInstance.NextFieldTag();
    }
    /// <summary>
    /// Only the link target is kept here; no outline entries are made.
    /// </summary>
    protected override void DoGenerateOutline(OutlineTreeNode node, C1LinkTargetBase defaultTarget)
    {
        node.LinkTarget = defaultTarget;
    }
}
