/// <summary>
/// Calls EntropySource.zha once per count from ChannelInfo.aijn, rechecking the count on every
/// pass.
/// </summary>
sealed class ArrangementRefresher : ArrangementBase
{
    public override void Execute()
    {
        for (int i = 0; i < ChannelInfo.aijn(); i++)
        {
            EntropySource.zha();
        }
    }
}
