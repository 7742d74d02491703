using C1.Win.Document;
using C1.Win.FlexReport;

/// <summary>
/// One node per group in a chain, where Next is the parent group's node. It caches the group's
/// first and last output fragments for page numbering within the group.
/// </summary>
internal class DocumentContext
{
  /// <summary>
  /// Corresponding group.
  /// </summary>
  public Group Group;
  /// <summary>
  /// Parent group.
  /// </summary>
  public DocumentContext Next;
  /// <summary>
  /// Cached starting position.
  /// </summary>
  public RenderAreaFragment FirstFragment;
  /// <summary>
  /// Cached ending position.
  /// </summary>
  public RenderAreaFragment LastFragment;

  /// <summary>
  /// Returns corresponding <see cref="DocumentContext"/> for the specified group.
  /// </summary>
  /// <param name="a">The group.</param>
  /// <returns><see cref="DocumentContext"/> corresponding to the group, null if it is no such group here.</returns>
  public DocumentContext FindByGroup(Group a)
  {
    DocumentContext _a = this;
    while (_a != null && _a.Group != a)
      _a = _a.Next;
    return _a;
  }

  /// <summary>
  /// Returns corresponding <see cref="DocumentContext"/> for the group with the specified name.
  /// </summary>
  /// <param name="a">The group name.</param>
  /// <returns><see cref="DocumentContext"/> corresponding to the group, null if it is no such group here.</returns>
  public DocumentContext FindByName(string a)
  {
    DocumentContext _a = this;
    // Names match case-insensitively. Every node in the chain must have a non-null Group.
    while (_a != null && string.Compare(_a.Group.Name, a, true) != 0)
      _a = _a.Next;
    return _a;
  }

  /// <summary>
  /// Returns the page of the specified fragment relative to the group's first page.
  /// </summary>
  /// <param name="a">Output fragment.</param>
  /// <returns>Relative page number (1..n).</returns>
  public int GetPageOffset(RenderFragment a)
  {
    // FirstFragment must be set. A group starting on page index 4 with a fragment on index 6 gives
    // 6 - 4 + 1 = 3.
    return a.Page.PageIndex - FirstFragment.Page.PageIndex + 1;
  }

  /// <summary>
  /// Returns the number of pages spanned by the group.
  /// </summary>
  /// <param name="a">Fragment.</param>
  /// <returns>Number of pages (1..n).</returns>
  public int GetSpanPageCount(RenderFragment a)
  {
    // Both cached fragments must be set. A group starting and ending on page index 4 spans 4 - 4 +
    // 1 = 1 page.
    return LastFragment.Page.PageIndex - FirstFragment.Page.PageIndex + 1;
  }
}
