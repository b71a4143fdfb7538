/*
 * Registers an async callback that takes a RequestBase2 and returns a Task.
 */
using System;
using System.Threading.Tasks;

internal interface IRequestInterceptorHost
{
	void SetRequestInterceptor(Func<RequestBase2, Task> interceptor);
}
