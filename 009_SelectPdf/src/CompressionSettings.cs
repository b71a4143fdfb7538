/// <summary>
/// Holds seven compression settings through get and set pairs, storing each value as given with no
/// range checks.
/// </summary>
sealed class CompressionSettings
{
    /// <summary>
    /// Every setting starts at zero, and the weights at null, until it is set.
    /// </summary>
    int m_strategy;

    int m_memLevel;

    int m_windowSize;

    int m_blockSize;

    int m_minMatch;

    int m_maxChain;

    /// <summary>
    /// SetWeights keeps the caller's array and GetWeights hands the same array back, so changes
    /// made to it through either side show in the settings.
    /// </summary>
    float[] m_weights;

    internal int GetStrategy()
    {
        return this.m_strategy;
    }

    internal void SetStrategy(int value)
    {
        this.m_strategy = value;
    }

    internal int GetMemLevel()
    {
        return this.m_memLevel;
    }

    internal void SetMemLevel(int value)
    {
        this.m_memLevel = value;
    }

    internal int GetWindowSize()
    {
        return this.m_windowSize;
    }

    internal void SetWindowSize(int value)
    {
        this.m_windowSize = value;
    }

    internal int GetBlockSize()
    {
        return this.m_blockSize;
    }

    internal void SetBlockSize(int value)
    {
        this.m_blockSize = value;
    }

    internal int GetMinMatch()
    {
        return this.m_minMatch;
    }

    internal void SetMinMatch(int value)
    {
        this.m_minMatch = value;
    }

    internal int GetMaxChain()
    {
        return this.m_maxChain;
    }

    internal void SetMaxChain(int value)
    {
        this.m_maxChain = value;
    }

    internal float[] GetWeights()
    {
        return this.m_weights;
    }

    internal void SetWeights(float[] value)
    {
        this.m_weights = value;
    }
}
