/*
 * Runs an action on the control's owning thread, going through the blocking Invoke only when
 * InvokeRequired is true.
 */
using System;
using System.ComponentModel;

namespace M48Lib.Utils
{
	public static class ControlHelpers
	{
		public static void InvokeIfRequired<T>(this T control, Action<T> action) where T : ISynchronizeInvoke
		{
			if (control.InvokeRequired)
			{
				control.Invoke(new Action(delegate
				{
					action(control);
				}), null);
				return;
			}
			action(control);
		}
	}
}
