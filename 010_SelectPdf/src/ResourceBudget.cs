/*
 * Enforces two ceilings on resource use. Between BeginScope and EndScope, RecordPending keeps the
 * largest amount reported and throws BudgetException once it passes the soft limit. EndScope adds
 * that peak to a running total, throws if the total passes the hard limit, then clears the peak
 * and closes the scope. Outside a scope RecordPending records nothing.
 */
using System.Collections.Generic;

/// <summary>Tracks resource use against a soft limit per scope and a hard limit overall.</summary>
public sealed class ResourceBudget {
    private int softLimit;
    private long hardLimit;
    private long totalUsed;
    private long pending;
    internal bool IsScoped;

    public ResourceBudget() {
        softLimit = 21474836;
        hardLimit = 107374182L;
    }

    public ResourceBudget(long size) {
        // Example: size 1,000,000 gives a soft limit of 100,000,000 and a hard limit of
        // 500,000,000; the soft cap 21474836 * 100 = 2147483600 still fits an int, so this cast
        // cannot overflow.
        softLimit = (int)ScaleLimit(size, 100, 21474836L);
        hardLimit = ScaleLimit(size, 500, 107374182L);
    }

    public int GetSoftLimit() {
        return softLimit;
    }

    public ResourceBudget SetSoftLimit(int limit) {
        softLimit = limit;
        return this;
    }

    public long GetHardLimit() {
        return hardLimit;
    }

    public ResourceBudget SetHardLimit(long limit) {
        hardLimit = limit;
        return this;
    }

    public bool HasDuplicateKeys(NodeList list) {
        HashSet<AttributeKey> seen = new HashSet<AttributeKey>();
        for (int i = 0; i < list.wlb(); i++) {
            AttributeKey key = list.wlg(i);
            if (!seen.Add(key)) {
                return true;
            }
        }

        return false;
    }

    internal ResourceBudget RecordPending(long amount) {
        // pending keeps the peak, not a sum: reports of 5, 9 and 3 leave 9.
        if (IsScoped && pending < amount) {
            pending = amount;
            if (pending > softLimit) {
                throw new BudgetException(StringTable.qdu(-1702929600));
            }
        }

        return this;
    }

    internal ResourceBudget BeginScope() {
        ResetPending();
        IsScoped = true;
        return this;
    }

    internal ResourceBudget EndScope() {
        totalUsed += pending;
        // If this throws, totalUsed already includes the peak and the scope stays open with
        // pending unchanged.
        if (totalUsed > hardLimit) {
            throw new BudgetException(StringTable.qdu(-1702929837));
        }

        ResetPending();
        IsScoped = false;
        return this;
    }

    internal long GetTotalUsed() {
        return totalUsed;
    }

    private static long ScaleLimit(long size, int factor, long minimum) {
        long result = size * factor;
        if (result < minimum) {
            result = minimum;
        }

        if (result > minimum * factor) {
            result = minimum * factor;
        }

        return result;
    }

    private void ResetPending() {
        pending = 0L;
    }
}
