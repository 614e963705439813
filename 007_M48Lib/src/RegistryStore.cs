/*
 * Reads and writes string values under HKEY_CURRENT_USER, building the subkey from a lookup prefix
 * plus the upper-cased section; value names are upper-cased too.
 */
using Microsoft.Win32;
using System;

internal static class RegistryStore
{
  public static string ReadRegistryValue(string section, string name)
  {
    string keyPath = StringLookup.bxn(19385) + section.ToUpper();
    RegistryKey key = Registry.CurrentUser.OpenSubKey(keyPath);
    if (key == null)
    {
      return StringLookup.bxn(513);
    }
    try
    {
      // A missing value makes GetValue return null. ToString then throws, and the catch returns
      // the fallback.
      return key.GetValue(name.ToUpper()).ToString();
    }
    catch (Exception)
    {
      return StringLookup.bxn(513);
    }
  }

  public static void WriteRegistryValue(string section, string name, string value)
  {
    string keyPath = StringLookup.bxn(19385) + section.ToUpper();
    Registry.CurrentUser.CreateSubKey(keyPath).SetValue(name.ToUpper(), value);
  }
}
