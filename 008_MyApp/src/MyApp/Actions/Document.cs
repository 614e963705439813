using MyApp.Calibration2;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace MyApp.Actions
{
    [Serializable]
    public class Document
    {
        public const string RELEASE_PACKAGE_DEF = "package";
        // ************************
        [JsonProperty(Order = -2, PropertyName = "action_items")]
        public ActionItemCollection ActionItems { get; set; }
        /// <summary>
        /// Order -3 places "enabled" before "action_items" in the JSON.
        /// </summary>
        [JsonProperty(Order = -3, PropertyName = "enabled")]
        public bool Enabled { get; set; }
        // *************************
        public string CurrentFileName { get; set; }
        public Func<string, string, CalibrationItemCollection> Func_OpenCalibrationItemsFromFile;
        public Func<string, CalibrationItemCollection> Func_OpenCalibrationItemsFromString;
        // *************************
        public Document()
        {
            // Documents start enabled with an empty item collection, so a JSON file lacking these
            // keys keeps these values.
            ActionItems = new ActionItemCollection();
            Enabled = true;
        }
        /// <summary>
        /// Returns names in collection order for items with at least one trigger. The list is empty
        /// when ActionItems is null.
        /// </summary>
        public List<string> GetTriggerNames()
        {
            List<string> ret = new List<string>();
            if (ActionItems != null)
            {
                foreach (ActionItem action_item in ActionItems)
                {
                    if (action_item.HasTriggers())
                    {
                        ret.Add(action_item.Name);
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Applies the rules to the given values: each item with one value selects its dependent
        /// values, whose items are set on every form (with their load values unless vis_only),
        /// whose windows are shown or hidden by title, and whose calibration file, named relative
        /// to this rules file, is restored into the forms unless vis_only. A measurement's value
        /// selects its trigger, whose items and windows are shown or hidden the same way.
        /// </summary>
        public void Apply(BaseForm.BaseFormCollection forms, CalibrationItemCollection items, bool vis_only)
        {
            foreach (CalibrationItem item in items)
            {
                ActionItem action_item = item.PhysValues.Length == 1 ? ActionItems?.FindByName(item.Name) : null;
                if (action_item == null) continue;
                foreach (DepValue dv in action_item.DepValues.FindByPhys(item.PhysValues[0]))
                {
                    foreach (DepItem di in dv.DepItems)
                        foreach (BaseForm.BaseForm f in forms) f.AdjustDep(di, vis_only);
                    foreach (DepWindow dw in dv.DepWindows)
                        foreach (BaseForm.BaseForm f in forms) if (f.Config.Title == dw.Title) f.Visible = dw.Visible;
                    if (!vis_only && dv.DepCalibrationFileName != null && Func_OpenCalibrationItemsFromFile != null)
                        forms.RestoreCalibration2Items(Func_OpenCalibrationItemsFromFile(System.IO.Path.GetDirectoryName(CurrentFileName), dv.DepCalibrationFileName), true);
                }
                TriggerValue tv = action_item.TriggerValues?.FindByPhys(item.PhysValues[0]);
                if (tv == null) continue;
                foreach (ModItem mi in tv.ModItems)
                    foreach (BaseForm.BaseForm f in forms) f.AdjustDep(new DepItem(mi), true);
                foreach (ModWindow mw in tv.ModWindows)
                    foreach (BaseForm.BaseForm f in forms) if (f.Config.Title == mw.Title) f.Visible = mw.Visible;
            }
        }
        public static string[] ValueToStringArray(string s)
        {
            // Splits on CRLF, LF or CR and drops empty entries, so "a\r\n\r\nb" gives ["a", "b"].
            // Entries are not trimmed, and an empty string or one made only of line breaks gives
            // an empty array.
            return s.Split(new string[] { Environment.NewLine, "\n", "\r" }, StringSplitOptions.RemoveEmptyEntries);
        }
    }
}
