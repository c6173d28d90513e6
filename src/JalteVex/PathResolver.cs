#pragma warning disable 1591

namespace JalteVex
{
    using System;

    internal static class PathResolver
    {
        /// <summary>
        /// Expands the environment variables in a path, such as %APPDATA% or %HOME%.
        /// </summary>
        public static string ExpandPath(string path)
        {
            return Environment.ExpandEnvironmentVariables(path);
        }
    }
}
