/// <summary>
/// Acts on a page element found by selector. The PerformAsync overloads differ only by their
/// options type (typing, clicking, filling, or none), and FocusAsync moves focus to the element.
/// </summary>
internal interface IAsyncCommands {
    System.Threading.Tasks.Task PerformAsync(string selector, TypeOptions options);
    System.Threading.Tasks.Task PerformAsync(string selector, ClickOptions options);
    System.Threading.Tasks.Task PerformAsync(string selector);
    System.Threading.Tasks.Task PerformAsync(string selector, FillOptions options);
    System.Threading.Tasks.Task FocusAsync(string selector);
}
