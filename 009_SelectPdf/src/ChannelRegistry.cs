/*
 * Holds a replaceable map from string keys to ChannelInfo entries, each carrying only a version
 * string.
 */
using System;
using System.Collections.Generic;

internal sealed class ChannelRegistry
{
    internal sealed class ChannelInfo
    {
        private string version;

        public string Version { get => version; set => version = value; }
    }

    private Dictionary<string, ChannelInfo> channels;

    public Dictionary<string, ChannelInfo> Channels { get => channels; set => channels = value; }
}
