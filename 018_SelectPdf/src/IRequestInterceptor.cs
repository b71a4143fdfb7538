/*
 * Registers a handler that takes an IRequest and returns a Task. No member for removing a handler
 * is declared.
 */
using System;

using System.Threading.Tasks;



internal interface IRequestInterceptor
{
    void RegisterInterceptor(Func<IRequest, Task> handler);

}
