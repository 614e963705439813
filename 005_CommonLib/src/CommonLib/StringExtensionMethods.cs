using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace CommonLib
{
    public static class StringExtensionMethods
    {
               /// <summary>
        /// Returns the index position of a whole word found in an input string.
        /// Returns -1 if not found.
        /// </summary>
        /// <param name="s">The string object that calls this method.</param>
        /// <param name="word">Substring to locate.</param>
        /// <param name="ignoreCase">Optional boolean to ignore case - defaults to
        /// false.</param>
        /// <returns>An int value indicating a 0-indexed position
        /// within the input string.</returns>
        public static int WholeWordIndexOf(this string s, string word,
            bool ignoreCase = false)
        {
            // word goes into the pattern as written, so regex metacharacters in it act as pattern
            // syntax, and \b needs word characters at its ends to match.
            Regex wholeWordSearch = new Regex(@"\b" + word + @"\b",
                    (ignoreCase ? RegexOptions.IgnoreCase : RegexOptions.None));
            Match m = wholeWordSearch.Match(s);
            if (m.Captures.Count > 0)
            {
                return m.Groups[0].Index;
            }
            return -1;
        }


        /// <summary>
        /// Puts "..." in the second segment, then drops the segments after it until shorter than
        /// maxLength; first and last segments always stay. "C:\a\b\c\file.txt" with 10 gives
        /// "C:\...\file.txt", still 15 long.
        /// </summary>
        public static string ShrinkPath(this string path,int maxLength)
        {
            string[] splitted_path = (path.Split('\\'));
            List<string> lst_path = new List<string>();
            lst_path.AddRange(splitted_path);

            int i = 1;
            string s = "";
            s = String.Join("\\", lst_path.ToArray(), 0, lst_path.Count);
            bool tmp = true;
            while (s.Length >= maxLength && i < lst_path.Count - 1)
            {
                if (tmp)
                {
                    tmp = false;
                    lst_path[i] = "...";
                    i++;
                }
                else
                {
                    lst_path.RemoveAt(i);
                }
                s = String.Join("\\", lst_path.ToArray(), 0, lst_path.Count);
            }

            return s;
        }
    }
}
