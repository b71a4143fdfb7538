/*
 * Declares a browser frame. It exposes the frame's id, URL, parent and child frames and detached
 * state, and async members that evaluate script, query and create elements, set content, add
 * styles and resources, and navigate. Callers watch for detachment through handlers registered
 * with AddDetachedHandler and removed with RemoveDetachedHandler. Most queries return tasks of
 * IPage or IResourceHandle, and the navigation calls return ResponseInfo.
 */
using System;

using System.Collections.Generic;

using System.Threading.Tasks;



internal interface IFrame
{
    void AddDetachedHandler(EventHandler handler);

    void RemoveDetachedHandler(EventHandler handler);

    IReadOnlyCollection<IFrame> ChildFrames { get; }

    bool Detached { get; }

    string Id { get; }

    /// <summary>
    /// This property is marked Obsolete. Its message tells callers to read the name from the frame
    /// element by script instead.
    /// </summary>
    [Obsolete("Use (await frame.FrameElementAsync()).EvaluateFunctionAsync<string>(\"frame => frame.name\") instead.")]
    string Name { get; }

    NavigationResult Page { get; }

    IFrame ParentFrame { get; }

    string Url { get; }

    Task<IPage> EvaluateHandleAsync(ScriptFunction function);

    Task<IPage> QueryHandleAsync(ScriptFunction function);

    Task EvaluateScriptAsync(string script, ScriptArgs args);

    Task EvaluateValueAsync(string script);

    Task<T> EvaluateValueAsync<T>(string script);

    Task<IResourceHandle> SelectElementAsync(string selector);

    Task CallFunctionAsync(string script, object[] args);

    /// <summary>
    /// The two overloads share a name and parameters and differ only in the generic parameter. T
    /// appears only in the return type, so the compiler cannot infer it, and a call without an
    /// explicit type argument binds to the IResourceHandle form.
    /// </summary>
    Task<T> CallFunctionElementAsync<T>(string script, object[] args);

    Task<IResourceHandle> CallFunctionElementAsync(string script, object[] args);

    Task WaitForFunctionAsync(string script);

    Task<string> GetTextAsync(EncodingOptions options);

    Task<string> GetContentAsync();

    /// <summary>
    /// timeout is nullable, so a caller can leave it unset. waitUntil takes an array of
    /// LifecycleEvent values.
    /// </summary>
    Task<ResponseInfo> WaitForResponseAsync(string url, int? timeout, LifecycleEvent[] waitUntil);

    Task<ResponseInfo> NavigateToAsync(string url, NavigationOptions options);

    Task FocusAsync(string selector);

    Task<IPage[]> QueryAllAsync(string selector);

    Task<IPage[]> QueryAllWithOptionsAsync(string selector, QueryOptions options);

    Task<IResourceHandle> GetElementByIdAsync(string id);

    Task<IPage> QueryOneAsync(string selector);

    Task<string[]> GetValuesAsync(string selector, string[] values);

    Task SetContentAsync(string html, NavigationOptions options);

    Task AddStyleAsync(string content, StyleTagOptions options);

    Task AddResourceAsync(string url, string content, FillOptions options);

    Task<IResourceHandle> CreateElementAsync(string tagName, ElementOptions2 options);

    Task<IResourceHandle> CreateElementWithArgsAsync(string tagName, ElementOptions2 options, object[] args);

    Task<ResponseInfo> GoToAsync(NavigationOptions options);

    Task<IPage> ResolveHandleAsync(string selector, ElementOptions options);

    /// <summary>
    /// FindFrameByName and FindFrameByUrl return a FrameRef directly, not a Task, unlike the other
    /// lookups.
    /// </summary>
    FrameRef FindFrameByName(string name);

    FrameRef FindFrameByUrl(string url);

    Task<IPage> ResolveHandleForAsync(string selector, ElementOptions options);

    Task<IPage[]> QueryAllHandlesAsync(string selector);

    Task<EvaluateResult> EvaluateWithDescriptorAsync(RemoteObjectId objectId);

    Task SelectOptionAsync(string selector);

    Task<FrameStatus> GetStatusAsync();

}
