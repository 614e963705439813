/*
 * Holds the action items of a rules document and finds them by name, or by a dependent item they
 * list under any of their values; both searches scan in order and stop at the first match.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;

namespace MyApp.Actions
{
    [Serializable]
    public class ActionItemCollection : Collection<ActionItem>
    {
        /// <summary>
        /// Sorts the backing list by name through ActionItem.CompareTo; the cast holds because a
        /// Collection built without arguments wraps a List.
        /// </summary>
        public void SortByName()
        {
            ((List<ActionItem>)this.Items).Sort();
        }
        public string FindParentName(string dep_item_name)
        {
            foreach(ActionItem action_item in this)
            {
                foreach(DepValue dv in action_item.DepValues)
                {
                    foreach(DepItem di in dv.DepItems)
                    {
                        if (di.Name == dep_item_name)
                        {
                            return action_item.Name;
                        }
                    }
                }
            }
            // No match yields an empty string, not null.
            return "";
        }
        public ActionItem FindByName(string item_name)
        {
            foreach(ActionItem ai in this)
            {
                if (ai.Name == item_name)
                {
                    return ai;
                }
            }
            return null;
        }
    }
}
namespace MyApp.Actions
{
    /// <summary>An item whose visibility and enabled state an action sets.</summary>
    public interface IModItem
    {
        string Name { get; set; }
        bool Visible { get; set; }
        bool Enabled { get; set; }
    }
}
