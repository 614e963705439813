/*
 * Converts between three forms of a page: its number, a key such as "KEY12" and a display name
 * such as "F12_4 Front". GetPageKey and GetPageName build the key and name from a number.
 * PageNameToPageKey parses a name back into a key. PageKeyToPageIndex turns a key into a
 * zero-based index by subtracting PAGE_START.
 */
using System;
using System.Collections.Generic;

namespace MyApp.Utils
{
    public static class PageUtilities
    {
        /// <summary>
        /// ページ番号のスタート値
        /// </summary>
        public const int PAGE_START = 1;

        /// <summary>
        /// 2Dカメラページの最大番号
        /// </summary>
        public const int MAX_PAGE_END = 36;

        /// <summary>
        /// ページ文字列のプレフィックス
        /// </summary>
        public const string PAGE_KEY_PREFIX = "KEY";

        /// <summary>
        /// ページ名文字列のプレフィックス
        /// </summary>
        public const string PAGE_NAME_PREFIX = "F";

        /// <summary>
        /// ページ名からページ文字列を求める
        /// </summary>
        /// <param name="page_name"></param>
        /// <param name="page_key"></param>
        /// <returns>成功時true,失敗時false</returns>
        public static bool PageNameToPageKey(string page_name, out string page_key)
        {
            // Fで始まればそれをとる
            if (page_name.StartsWith(PAGE_NAME_PREFIX))
            {
                // Replace removes every "F" in the string, not only the leading one.
                page_name = page_name.Replace(PAGE_NAME_PREFIX, "");
            }

            // Example: "F12_4 Front" becomes "12_4 Front", then "12" after cutting at the
            // underscore, giving the key "KEY12".
            int n = page_name.IndexOf("_");
            if (n >= 0)
            {
                // アンダーバー以降を除去
                page_name = page_name.Remove(n);
            }

            // The out parameter is set to empty before parsing, so it still has a value when false
            // is returned.
            page_key = "";
            int num;
            if (int.TryParse(page_name, out num))
            {
                page_key = PAGE_KEY_PREFIX + num.ToString();
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// ページ文字列をページ番号に変換
        /// </summary>
        /// <param name="page_key"></param>
        /// <returns>変換成功時ページ番号、失敗時-1</returns>
        public static int PageKeyToPageIndex(string page_key)
        {
            if(page_key == null)
            {
                return -1;
            }

            int num;
            // For example, "KEY12" parses to 12 and returns 11. Text that is still not an integer
            // after the prefix is removed returns -1.
            if(int.TryParse(page_key.Replace(PAGE_KEY_PREFIX, ""), out num))
            {
                return num - PAGE_START;
            }
            else
            {
                return -1;
            }
        }

        /// <summary>
        /// ページ番号に対応したページ文字列を取得
        /// </summary>
        /// <param name="i">ページ番号</param>
        /// <returns></returns>
        public static string GetPageKey(int i)
        {
            // No range check is made, so any int, including values outside 1 to MAX_PAGE_END, gets
            // a key.
            return PAGE_KEY_PREFIX + i.ToString();
        }

        /// <summary>
        /// ページ番号に対応した表示用のページ名を取得
        /// </summary>
        /// <param name="i">ページ番号</param>
        /// <returns></returns>
        public static string GetPageName(int i)
        {
            string s = PAGE_NAME_PREFIX + i;
            // Pages 1 to 8 repeat their number after the underscore, e.g. 5 gives "F5_5 Front".
            // Pages 9 to 26 restart the count at 1, e.g. 12 gives "F12_4 Front". Above 26, e.g.
            // 30, the name is just "F30".
            if (i <= 8)
            {
                s += "_" + i + " Front";
            }
            else if (i <= 26)
            {
                s += "_" + (i - 8) + " Front";
            }

            return s;
        }
    }
}
