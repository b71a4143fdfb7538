/*
 * Starts and stops a trace recording over an ApiClient and hands back the recorded result as a
 * string. StartRecording sends the start command with the chosen categories and refuses to run
 * twice. StopRecording registers a message handler, sends the stop command and then waits for that
 * handler to complete its task. SetClient swaps the client used by later calls.
 */
using System;
using System.Collections.Generic;
using System.Text.Json;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;

internal sealed partial class ScreenRecorder : IScreenRecorder
{
    private readonly ILogger _logger;
    private bool _recording;
    private string _path;
    private ApiClient _client;

    internal ScreenRecorder(ApiClient client)
    {
        _client = client;
        _logger = client.LoggerFactory.CreateLogger<ScreenRecorder>();
    }

    private static readonly List<string> _defaultCategories = new List<string>()
    {
        StringResolver.Decode(-75650925),
        StringResolver.Decode(-75650904),
        StringResolver.Decode(-75650896),
        StringResolver.Decode(-75651007),
        StringResolver.Decode(-75650947),
        StringResolver.Decode(-75651037),
        StringResolver.Decode(-75651022),
        StringResolver.Decode(-75650618),
        StringResolver.Decode(-75650578),
        StringResolver.Decode(-75650564),
        StringResolver.Decode(-75650654)
    };

    public Task StartRecording(ScreenshotOptions2 options = null)
    {
        if (_recording)
        {
            throw new InvalidOperationException(StringResolver.Decode(-75650728));
        }
        // The categories are copied into a new list, so adding the screenshot category never
        // alters the shared defaults or the caller's list.
        List<string> categories = new List<string>(options?.Categories ?? _defaultCategories);
        if (options != null)
        {
            if (options.Screenshots)
            {
                categories.Add(StringResolver.Decode(-75650786));
            }
        }
        _path = options?.Path;
        // The flag is set before the send, so a second start is rejected even while the first is
        // still in flight.
        _recording = true;
        return _client.SendAsync(StringResolver.Decode(-75651384), new ResourceSettings
        {
            TransferMode = StringResolver.Decode(-75667187),
            Categories = string.Join(StringResolver.Decode(-75683172), categories)
        }, true, null);
    }

    public async Task<string> StopRecording()
    {
        RecordingHandler handler = new RecordingHandler();
        handler.recorder = this;
        handler.taskWrapper = new TaskCompletionSource<string>(TaskCreationOptions.RunContinuationsAsynchronously);
        // The handler is attached before the stop command is sent, so a quick reply is not missed;
        // asynchronous continuations keep awaiting code off the thread that completes the task.
        _client.AddMessageHandler(new EventHandler<MessageEventArgs4>(handler.OnMessageReceived));
        await _client.SendAsync(StringResolver.Decode(-75650931), null, true, null).ConfigureAwait(false);
        _recording = false;
        return await handler.taskWrapper.Task.ConfigureAwait(false);
    }

    internal void SetClient(ApiClient client)
    {
        _client = client;
    }

    private sealed partial class RecordingHandler
    {
        public ScreenRecorder recorder;
        public TaskCompletionSource<string> taskWrapper;
    }
}
