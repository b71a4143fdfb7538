/*
 * Frame contract covering navigation, the frame tree (parent, children, page, detached state),
 * script evaluation, element queries, locators, and content read and write. Most members are
 * asynchronous and return a Task, so results arrive only when awaited. Several calls come in
 * overload families, such as GetContent, GoToUrl and EvaluateFunction, where the argument list
 * picks which member runs.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

internal interface FrameInfo
{
	/// <summary>
	/// Navigated handlers are attached and removed through explicit methods instead of an event
	/// member.
	/// </summary>
	void AddNavigatedHandler(EventHandler handler);
	void RemoveNavigatedHandler(EventHandler handler);
	IReadOnlyCollection<FrameInfo> ChildFrames { get; }
	bool Detached { get; }
	string Id { get; }
	/// <summary>
	/// Reading Name compiles with an obsolete warning; the attribute message names the call meant
	/// to replace it.
	/// </summary>
	[Obsolete("Use (await frame.FrameElementAsync()).EvaluateFunctionAsync<string>(\"frame => frame.name\") instead.")]
	string Name { get; }
	PageInfo Page { get; }
	FrameInfo ParentFrame { get; }
	string Url { get; }
	Task<IScriptFrame> WaitForSelector(WaitOptions2 options);
	Task<IScriptFrame> WaitForFrameElement(WaitOptions2 options);
	Task EvaluateFunction(string script, FunctionOptions options);
	Task EvaluateExpression(string script);
	Task<T> EvaluateExpression<T>(string script);
	Task<IScriptObject> QueryObjects(string expression);
	Task EvaluateFunctionWithArgs(string script, params object[] args);
	Task<T> EvaluateFunction<T>(string script, params object[] args);
	/// <summary>
	/// A call that passes only a script string binds to this overload, with an empty args array.
	/// The FunctionOptions overload needs two arguments, and the generic overload cannot infer T
	/// without a type argument.
	/// </summary>
	Task<IScriptObject> EvaluateFunction(string script, params object[] args);
	Task EvaluateFunctionVoid(string script);
	Task<string> GetContent(EncodingOptions options);
	Task<string> GetContent();
	/// <summary>
	/// timeout is an int? so callers may pass null; how a null timeout is handled is left to the
	/// implementer.
	/// </summary>
	Task<EncodedImage> GoToUrl(string url, int? timeout, WaitCondition[] waitUntil);
	Task<EncodedImage> GoToUrl(string url, NavigationOptions options);
	Task AddScriptTag(string url);
	Task<IScriptFrame[]> QuerySelectorAll(string selector);
	Task<IScriptFrame[]> QuerySelectorAllWithOptions(string selector, IsolationSettings settings);
	Task<IScriptObject> QueryObjectsByHandle(string handle);
	Task<IScriptFrame> QuerySelector(string selector);
	Task<string[]> GetAttributeValues(string selector, string[] names);
	Task SetContent(string html, NavigationOptions options);
	Task AddStyleTag(string content, WaitOptions options);
	Task AddScriptContent(string content, string type, dze options);
	Task<IScriptObject> EvaluateHandleWithArgs(string script, PollingConfig config);
	Task<IScriptObject> EvaluateHandleWithArgsAndParams(string script, PollingConfig config, object[] args);
	Task<EncodedImage> NavigateTo(NavigationOptions options);
	Task<IScriptFrame> FindElement(string selector, TreeNodeState state);
	Locator2 GetFrame(string selector);
	Locator2 GetLocator(string selector);
	Task<IScriptFrame> FindElementWithOptions(string selector, TreeNodeState state);
	Task<IScriptFrame[]> QueryAll(string selector);
	Task<cxp> GetTargetInfo(SettingsBase settings);
	Task FocusSelector(string selector);
	Task<die> GetFrameElement();
}
