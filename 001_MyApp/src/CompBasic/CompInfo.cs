/*
 * Holds static component metadata: name and uid are read from Global when the type initialises,
 * the description is empty and the release is 1.
 */
using System;
using CommonLib;
using MyApp;

namespace MyApp.CompBasic
{
    public static class CompInfo
    {
        public static string name = Global.CompName;
        public static string desc = "";
        public static Int32 release = 1;
        public static string uid = Global.pid_guid;
    }
}
