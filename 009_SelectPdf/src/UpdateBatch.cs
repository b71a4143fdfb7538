/*
 * Update receives an InputSample whose position and buttons may each be null, while Commit and
 * Rollback take no arguments.
 */
using System;

internal sealed class UpdateBatch
{
    public Action<InputSample> Update { get; set; }

    public Action Commit { get; set; }

    public Action Rollback { get; set; }

    public sealed class InputSample
    {
        public DecimalPoint? Position { get; set; }

        public ButtonFlags? Buttons { get; set; }
    }
}
