/*
 * Rewrites a workspace held as one XML string by plain text substitution and span splicing, not by
 * editing a parsed tree. Fix runs a fixed pipeline: three form-type tag renames, four script-name
 * renames, then four passes. Each pass finds a tagged block, reads a form type from it, strips its
 * wrapper tags and, for the types it recognises, wraps the body as an array setting through
 * Modify_Setting_Value. Each stage works on the string the previous one returned, so the call
 * order decides which patterns later stages can still match.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using System.Diagnostics;

namespace MyApp
{
    public static class WorkspaceFixer
    {
        /// <summary>
        /// Form kinds numbered from 0 in declaration order; Set_Form_Type writes a member's name,
        /// not its number, into the XML.
        /// </summary>
        private enum FormConfigType
        {
            DATA_LIST = 0,
            PARAMETER_LIST,
            GRAPHIC,
            MAP_NUMERIC,
            SINGLE_PARAMETER,
            BUTTON,
            TEST1,
            OBD_TABLE,
            METER,
            BAR,
            NUMERIC,
            DIGITAL,
            LED_DISPLAY,
            STRUCT_ARRAY,

            /// <summary>
            /// Equals the number of members above it (14), since the members run from 0 without
            /// gaps.
            /// </summary>
            __TYPE_COUNT__
        };

        /// <summary>
        /// Swaps the name inside every "&lt;d p...Type=\"" opening; for example, "&lt;d
        /// pMapNumericType=\"" with PARAMETER_LIST becomes "&lt;d pPARAMETER_LISTType=\"". The
        /// match is ordinal and case-sensitive, and input without the pattern comes back unchanged.
        /// </summary>
        static string Set_Form_Type(string t_xml, string t_form_name, FormConfigType t_value)
        {
            t_xml = t_xml.Replace("<d p" + t_form_name + "Type=\"", "<d p" + t_value.ToString() + "Type=\"");
            return t_xml;
        }

        /// <summary>
        /// Renames a script in two places: its "&lt;% var s" declaration and its "&lt;d p...&gt;"
        /// element. With "LibScript" and "LibScriptBuilder", "&lt;d pLibScript&gt;" becomes "&lt;d
        /// pLibScriptBuilder&gt;".
        /// </summary>
        static string Set_Form_Script(string t_xml, string t_script_name, string t_script_xml)
        {
            string script_start = t_xml.Replace("<% var s" + t_script_name, "<% var s" + t_script_xml);
            t_xml = script_start;

            t_xml = t_xml.Replace("<d p" + t_script_name + ">", "<d p" + t_script_xml + ">");


            return t_xml;
        }

        public static string Fix(string t_xml)
        {
            // Runs innermost first: type renames MapNumeric, DataList, ParameterList; then script
            // renames Description, LibScript, ByteValues, GRAPHIC; then test cases, custom PID
            // forms, form scripts and library scripts. A malformed block makes XElement.Parse
            // throw inside a pass, and nothing here catches it.
            return Move_Library_Scripts(
                Move_Form_Scripts(
                Move_Custom_PID_Forms(
                    Move_Test_Caselist(
                            Set_Form_Script(Set_Form_Script(Set_Form_Script(Set_Form_Script(
                                Set_Form_Type(Set_Form_Type(Set_Form_Type(t_xml, "MapNumeric", FormConfigType.PARAMETER_LIST), "DataList", FormConfigType.DATA_LIST), "ParameterList", FormConfigType.GRAPHIC),
                                        "Description", "DescriptionBuilder"),
                            "LibScript", "LibScriptBuilder"),"ByteValues", "ByteValuesBuilder"),"GRAPHIC","Graphic")))));
                                        

        }

        /// <summary>
        /// Replaces t_form with two elements, a type marker and a value holding a placeholder. With
        /// t_form "abc" and name "X" the result is &lt;d
        /// pXType="array"&gt;&lt;v&gt;abc&lt;/v&gt;&lt;/d&gt;&lt;d
        /// pX&gt;&lt;v&gt;{X}&lt;/v&gt;&lt;/d&gt;. The body is inserted without escaping.
        /// </summary>
        private static void Modify_Setting_Value(ref string t_form, string t_setting_name)
        {
            string setting_type = "array";
            t_form = "<d p" + t_setting_name + "Type=\"" + setting_type + "\"><v>" + t_form + "</v></d><d p" + t_setting_name + "><v>{" + t_setting_name + "}</v></d>";
        }


        /// <summary>
        /// Rewrites every test header script block into a TestCaseList array setting, scanning left
        /// to right.
        /// </summary>
        private static string Move_Test_Caselist(string t_xml)
        {
            const string start_tag = "<TestHeader--><script--><![CDATA[";
            const string end_tag = "]]></script>";
            // The outer loop ends only when script_offset reaches the string length, which happens
            // when no start tag or no closing tag is left.
            for(int script_offset = 0; script_offset < t_xml.Length; )
            {
                for(;; )
                { 

                int index = t_xml.IndexOf(start_tag, script_offset);
                    if (index > -1)
                    {
                        // The closing tag is searched only after the start tag, so a
                        // "]]></script>" that comes earlier cannot end the span.
                        int end_index = t_xml.IndexOf(end_tag, index + start_tag.Length);
                        if (end_index > -1)
                        {
                            // end_index now points just past the closing tag, so the span runs
                            // from the start of the opening tag to the end of the closing tag.
                            end_index += end_tag.Length;
                            string replacement = t_xml.Substring(index, end_index - index);

                            // get the form type 
                            string form_type_type = XElement.Parse(replacement).Element("f").Value;
                            // Drops the opening and closing tags by length. For example, a
                            // 120-character span whose tags total 46 characters leaves a
                            // 74-character body.
                            replacement = replacement.Substring(start_tag.Length, replacement.Length - start_tag.Length - end_tag.Length);
                            replacement = replacement.Trim();
                            // All four recognised types get the same wrapping. Any other type
                            // leaves the body unwrapped, though its tags are still removed.
                            switch (form_type_type)
                            {
                                case "MapNumeric":
                                    {
                                        Modify_Setting_Value(ref replacement, "TestCaseList");
                                        break;
                                    }
                                case "DataList":
                                    {
                                        Modify_Setting_Value(ref replacement, "TestCaseList");
                                        break;
                                    }
                                case "ParameterList":
                                    {
                                        Modify_Setting_Value(ref replacement, "TestCaseList");
                                        break;
                                    }
                                case "Graphic":
                                    {
                                        Modify_Setting_Value(ref replacement, "TestCaseList");
                                        break;
                                    }
                                default:
                                    // Debug.Assert only acts in builds that define DEBUG;
                                    // otherwise execution continues and the unwrapped body is
                                    // spliced in.
                                    Debug.Assert(false);
                                    break;

                            }

                                // Removes the span and inserts the new text at the same index, so
                                // the text around it keeps its position.
                                t_xml = t_xml.Remove(index, end_index - index);
                                t_xml = t_xml.Insert(index, replacement);

                                // Resumes after the inserted text, so the rewritten block is not
                                // scanned again. With a block at 40 and an 80-character
                                // replacement, the next search starts at 120.
                                script_offset = (int)(index + replacement.Length);
                        }
                        else
                            script_offset = t_xml.Length; //exit
                    }
                    else
                        script_offset = t_xml.Length; //exit
                        // This break runs on every pass, so the inner loop executes exactly once
                        // and the outer loop does the repeating.
                        break;
                       
                }
            }
            return t_xml;
        }



        /// <summary>
        /// Turns each custom PID list form, from its marker to "&lt;/form&gt;", into a
        /// PID_Mode_22_List array setting. The form type is read from the nested form/f element.
        /// </summary>
        private static string Move_Custom_PID_Forms(string t_xml)
        {
            const string start_tag = "<form--><list--><CustomPIDList";
            const string end_tag = "</form>";
            for (int script_offset = 0; script_offset < t_xml.Length; )
            {
                for (;;)
                {

                    int index = t_xml.IndexOf(start_tag, script_offset);
                    if (index > -1)
                    {
                        int end_index = t_xml.IndexOf(end_tag, index + start_tag.Length);
                        if (end_index > -1)
                        {
                            end_index += end_tag.Length;
                            string replacement = t_xml.Substring(index, end_index - index);

                            // get the form type 
                            string form_type_type = XElement.Parse(replacement).Element("form").Element("f").Value;
                            replacement = replacement.Substring(start_tag.Length, replacement.Length - start_tag.Length - end_tag.Length);
                            replacement = replacement.Trim();
                            // Also strips the inner CustomPIDList script wrapper and every
                            // "]]></script>" left in the body, leaving only the script text to
                            // wrap.
                            replacement = replacement.Replace(@"<CustomPIDList--><script--><![CDATA[", "");
                            replacement = replacement.Replace(@"]]></script>", "");
                            switch (form_type_type)
                            {
                                case "MapNumeric":
                                    {
                                        Modify_Setting_Value(ref replacement, "PID_Mode_22_List");
                                        break;
                                    }
                                case "DataList":
                                    {
                                        Modify_Setting_Value(ref replacement, "PID_Mode_22_List");
                                        break;
                                    }
                                // Only MapNumeric and DataList forms are wrapped; any other type
                                // asserts in debug builds and is spliced in unwrapped.
                                default:
                                    Debug.Assert(false);
                                    break;

                            }

                            t_xml = t_xml.Remove(index, end_index - index);
                            t_xml = t_xml.Insert(index, replacement);

                            script_offset = (int)(index + replacement.Length);
                        }
                        else
                            script_offset = t_xml.Length; //exit
                    }
                    else
                        script_offset = t_xml.Length; //exit
                    break;

                }
            }
            return t_xml;
        }




        /// <summary>
        /// Unwraps form script blocks; only ParameterList forms become a scriptString array
        /// setting.
        /// </summary>
        private static string Move_Form_Scripts(string t_xml)
        {
            const string start_tag = "<FormScripts--><script--><![CDATA[";
            const string end_tag = "]]></script>";
            for (int script_offset = 0; script_offset < t_xml.Length; )
            {
                for (; ; )
                {

                    int index = t_xml.IndexOf(start_tag, script_offset);
                    if (index > -1)
                    {
                        int end_index = t_xml.IndexOf(end_tag, index + start_tag.Length);
                        if (end_index > -1)
                        {
                            end_index += end_tag.Length;
                            string replacement = t_xml.Substring(index, end_index - index);

                            // get the form type 
                            string form_type_type = XElement.Parse(replacement).Element("FormScripts").Element("f").Value;
                            replacement = replacement.Substring(start_tag.Length, replacement.Length - start_tag.Length - end_tag.Length);
                            replacement = replacement.Trim();

                            // Removes every remaining CDATA opener and closer inside the body, not
                            // just the outer pair, so nested sections are flattened to bare text.
                            replacement = replacement.Replace("<![CDATA[", "");
                            replacement = replacement.Replace("]]>", "");
                            switch (form_type_type)
                            {
                                case "ParameterList":
                                    {
                                        Modify_Setting_Value(ref replacement, "scriptString");
                                        break;
                                    }
                                // Unlike the other passes, unknown types here are accepted without
                                // an assert; their body is inserted with its tags and CDATA
                                // markers removed.
                                default:
                                    break;

                            }

                            t_xml = t_xml.Remove(index, end_index - index);
                            t_xml = t_xml.Insert(index, replacement);

                            script_offset = (int)(index + replacement.Length);
                        }
                        else
                            script_offset = t_xml.Length; //exit
                    }
                    else
                        script_offset = t_xml.Length; //exit
                    break;

                }
            }
            return t_xml;
        }




        /// <summary>
        /// Unwraps library script blocks the same way as form scripts, but only Graphic forms
        /// become a scriptString array setting.
        /// </summary>
        private static string Move_Library_Scripts(string t_xml)
        {
            const string start_tag = "<LibraryScripts--><script--><![CDATA[";
            const string end_tag = "]]></script>";
            for (int script_offset = 0; script_offset < t_xml.Length; )
            {
                for (; ; )
                {

                    int index = t_xml.IndexOf(start_tag, script_offset);
                    if (index > -1)
                    {
                        int end_index = t_xml.IndexOf(end_tag, index + start_tag.Length);
                        if (end_index > -1)
                        {
                            end_index += end_tag.Length;
                            string replacement = t_xml.Substring(index, end_index - index);

                            // get the form type 
                            string form_type_type = XElement.Parse(replacement).Element("LibraryScripts").Element("f").Value;
                            replacement = replacement.Substring(start_tag.Length, replacement.Length - start_tag.Length - end_tag.Length);
                            replacement = replacement.Trim();

                            replacement = replacement.Replace("<![CDATA[", "");
                            replacement = replacement.Replace("]]>", "");
                            switch (form_type_type)
                            {
                                case "Graphic":
                                    {
                                       Modify_Setting_Value(ref replacement, "scriptString");
                                        break;
                                    }
                                default:
                                    // Any type other than Graphic asserts in debug builds; in
                                    // other builds the stripped body is inserted unwrapped.
                                    Debug.Assert(false);
                                    break;

                            }

                            t_xml = t_xml.Remove(index, end_index - index);
                            t_xml = t_xml.Insert(index, replacement);

                            script_offset = (int)(index + replacement.Length);
                        }
                        else
                            script_offset = t_xml.Length; //exit
                    }
                    else
                        script_offset = t_xml.Length; //exit
                    break;

                }
            }
            return t_xml;
        }




    }


}
