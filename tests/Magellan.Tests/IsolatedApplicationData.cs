using System;
using System.IO;
using System.Runtime.CompilerServices;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

/// <summary>
/// Gives this test assembly its own application-data folder (the configuration files, Mono's
/// certificate stores and its HttpListener certificates), set before any test code runs, so
/// that test assemblies running side by side do not share them.
/// </summary>
internal static class IsolatedApplicationData
{
    [ModuleInitializer]
    internal static void Set()
    {
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), typeof(IsolatedApplicationData).Assembly.GetName().Name));
    }
}
