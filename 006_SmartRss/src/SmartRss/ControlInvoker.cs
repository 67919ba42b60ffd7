/*
 * Runs a delegate with its arguments on the thread that owns a Windows Forms control: Invoke puts
 * the call in a synchronized queue, then blocks in Control.Invoke while ControlInvoke, on the UI
 * thread, dequeues one call and runs it.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace SmartRss
{
	public class ControlInvoker
	{
		class MethodCall
		{
			public MethodCallInvoker invoker;
			public object[] arguments;

			public MethodCall(MethodCallInvoker invoker, object[] arguments)
			{
				this.invoker = invoker;
				this.arguments = arguments;
			}
		}

		private Control control;
		Queue argumentInvokeList = Queue.Synchronized(new Queue());

		public ControlInvoker(Control control)
		{
			this.control = control;
		}

		public void Invoke(MethodCallInvoker invoker, params object[] arguments)
		{
			argumentInvokeList.Enqueue(
				new MethodCall(invoker, arguments));
			control.Invoke(
				new EventHandler(ControlInvoke));
		}

		private void ControlInvoke(object sender, EventArgs e)
		{
			MethodCall method =
				(MethodCall) argumentInvokeList.Dequeue();
			method.invoker(method.arguments);
		}
	}
}
