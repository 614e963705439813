/*
 * Factory that turns a keyword and its words into a section object. At type initialization it
 * walks every KeyWords.Value and, using reflection on this assembly, pairs it with the class whose
 * name is CommonPrefix plus the keyword name without its prefix. It keeps a null type where no
 * such class exists. ProcessWords then creates the class through its (KeyWords.Value,
 * List<string>) constructor, or falls back when the type is null.
 */
using ASAP2Lib.Sections;
using System;
using System.Collections.Generic;
using System.Reflection;

namespace ASAP2Lib
{
    public static class SectionHelper
    {
        /// <summary>
        /// SectionBase.GetClassTypeKeyWord also uses this prefix to derive a keyword name back from
        /// a class name.
        /// </summary>
        public static string CommonPrefix = "ASAP2Lib.Sections.T_";

        class _ClassMap : Dictionary<KeyWords.Value, _ClassEntry>
        {
        }
        class _ClassEntry
        {
            public KeyWords.Value KeyWordValue { get; set; }
            public string Name { get; set; }
            public Type ClassType { get; set; }

            public _ClassEntry(KeyWords.Value key_word_value, string name, Type class_type)
            {
                KeyWordValue = key_word_value; Name = name; ClassType = class_type;
            }
        }


        private static _ClassMap _classes = _initializeMap();

        private static _ClassMap _initializeMap()
        {
            _ClassMap result = new _ClassMap();
            Assembly asm = Assembly.GetExecutingAssembly();

            foreach (KeyWords.Value kwv in Enum.GetValues(typeof(KeyWords.Value)))
            {
                if (kwv != KeyWords.Value.__NOT_VALID__)
                {
                    string s = kwv.ToString().Remove(0, KeyWords.PrefixLength);
                    string classname = CommonPrefix + s;
                    // GetType returns null when no class has that name, which makes ProcessWords
                    // use its fallback.
                    Type t =  asm.GetType(classname);

                    _ClassEntry b = new _ClassEntry(kwv, s, t);
                    result.Add(kwv, b);
                }
                else
                {
                    // __NOT_VALID__ also gets an entry, with no class, so lookups on it fall back
                    // instead of failing on a missing key.
                    _ClassEntry b = new _ClassEntry(kwv, "", null);
                    result.Add(kwv, b);
                }
            }
            return result;

        }
     

        /// <summary>
        /// Static Fabric for root section
        /// </summary>
        /// <param name="words">List of words</param>
        /// <returns>Returns A2L Root file object</returns>
        public static T__A2L_FILE ProcessWords(List<string> words)
        {
            KeyWords.Value key_word_value = KeyWords.Value.KEY__A2L_FILE;

            Type a = _classes[key_word_value].ClassType;
            if (a == null)
                return null;

            return (T__A2L_FILE)Activator.CreateInstance(a, key_word_value, words);
        }

        /// <summary>
        /// Static fabric for all other sections
        /// </summary>
        /// <param name="key_word_value">Key word value</param>
        /// <param name="words">List of words</param>
        /// <returns>Returns section object (not ASAP2 root file)</returns>
        public static ISectionBase ProcessWords(KeyWords.Value key_word_value, List<string> words)
        {
            Type a = _classes[key_word_value].ClassType;
            if (a == null)
                return new SectionBase(key_word_value);

            return (ISectionBase)Activator.CreateInstance(a, key_word_value, words);
        }
    }

}
