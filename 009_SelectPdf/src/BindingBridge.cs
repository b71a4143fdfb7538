/*
 * Turns binding calls into script text and routes calls from the page into .NET delegates.
 * Incoming JSON arguments are matched to the delegate's parameter types by position.
 */
using System.Linq;
using System.Text.Json;

internal static class BindingBridge {
    internal const string CdpBindingPrefix = "puppeteer_";

    internal static string WrapInvocation(string type, string bindingName) => BuildInvocation(StringResolver.Decode(-75670352), new object[] { type, bindingName, StringResolver.Decode(-75670677) });

    internal static string BuildInvocation(string function, object[] args) => StringResolver.Decode(-75670664) + function + StringResolver.Decode(-75670672)
                + string.Join(StringResolver.Decode(-75670775), args.Select(Serialize))
                + StringResolver.Decode(-75670783);

    internal static async System.Threading.Tasks.Task InvokePageBinding(
        PageSession context, BindingCalledEvent e, System.Collections.Concurrent.ConcurrentDictionary<string, RegisteredFunction> pageBindings)
    {
        // Throws KeyNotFoundException when no function is registered under the name the page sent.
        var binding = pageBindings[e.BindingPayload.Name];
        var methodParams = binding.Function.Method.GetParameters().Select(p => p.ParameterType).ToArray();
        // Argument i is deserialised to parameter i's type, so surplus arguments throw
        // IndexOutOfRangeException.
        var args = e.BindingPayload.Args.Select((a, i) => a.Deserialize(methodParams[i])).Cast<object>().ToArray();

        await binding.InvokeAsync(context, e.BindingPayload.Seq, args, e.BindingPayload.IsTrivial).ConfigureAwait(false);
    }

    internal static async System.Threading.Tasks.Task<object> InvokeBinding(System.Delegate binding, object[] rawArgs)
    {
        var methodParams = binding.Method.GetParameters().Select(p => p.ParameterType).ToArray();
        // Values other than JsonElement are passed as null.
        var args = rawArgs.Select((a, i) => a is JsonElement element ? element.Deserialize(methodParams[i]) : null).ToArray();
        var result = binding.DynamicInvoke(args);

        if (result is System.Threading.Tasks.Task task)
        {
            await task.ConfigureAwait(false);

            // After the await, a generic task's value is read by reflection through a property
            // named by a decoded string. A non-generic Task is returned itself.
            if (task.GetType().IsGenericType)
                result = task.GetType().GetProperty(StringResolver.Decode(-75669564)).GetValue(task);
        }

        return result;
    }

    /// <summary>
    /// Null maps to a fixed decoded string rather than the serializer's output.
    /// </summary>
    internal static string Serialize(object o) => o != null ? JsonSerializer.Serialize(o, JsonDefaults.DefaultJsonSerializerSettings.Value) : StringResolver.Decode(-75670759);
}
