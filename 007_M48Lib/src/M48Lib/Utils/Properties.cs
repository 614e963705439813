using System;
using System.Linq.Expressions;
using System.Reflection;
using System.Windows.Forms;

namespace M48Lib.Utils
{
    public static class Properties
    {
		public static void SetPropertyThreadSafe<TResult>(this Control @this, Expression<Func<TResult>> property, TResult value)
		{
			var propertyInfo = ((property.Body as MemberExpression).Member as PropertyInfo);

			// The control's runtime type must be or derive from the property's reflected type and expose
			// a property with the same name and type.
			if (propertyInfo == null ||
				!propertyInfo.ReflectedType.IsAssignableFrom(@this.GetType()) ||
				@this.GetType().GetProperty(propertyInfo.Name, propertyInfo.PropertyType) == null)
			{
				throw new ArgumentException("The lambda expression 'property' must reference a valid property on this Control.");
			}

			// Off the UI thread, this method re-enters itself through Invoke, which blocks until
			// the UI thread has set the value.
			if (@this.InvokeRequired)
			{
				@this.Invoke(new SetPropertyHandler<TResult>(SetPropertyThreadSafe<TResult>), new object[] { @this, property, value });
			}
			else
			{
				@this.GetType().InvokeMember(propertyInfo.Name, BindingFlags.SetProperty, null, @this, new object[] { value });
			}
		}

		private delegate void SetPropertyHandler<T>(Control @this, Expression<Func<T>> property, T value);
	}
}
