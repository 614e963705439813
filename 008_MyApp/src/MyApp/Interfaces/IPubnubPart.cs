/*
 * Declares a two-way conversion contract between an implementing type and a string.
 */
using System;

namespace MyApp.Interfaces
{
    public interface IPubnubPart
    {
        string ToPubnubString();
        /// <summary>
        /// Returns Object, so callers must cast the result to the expected type.
        /// </summary>
        Object FromPubnubString(string t);
    }
}
