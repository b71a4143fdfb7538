/*
 * Returns void, so callers get no Task for the function they pass.
 */
namespace Select.Pdf
{
    using System;
    using System.Threading;
    using System.Threading.Tasks;

    internal delegate void RunWithTokenHandler(Func<CancellationToken, Task> func, CancellationToken ctxCancellationToken);
}
