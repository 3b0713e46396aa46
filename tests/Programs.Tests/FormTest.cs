using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Programs.Tests
{
	// Shows a program's own Form1 with the driver stand-in, clicks its buttons and reads its list
	// box and what the stand-in writes to standard output.
	public abstract class FormTest : IDisposable
	{
		protected readonly Form Form;
		protected readonly StringWriter Output = new StringWriter();
		private readonly TextWriter consoleOut = Console.Out;

		protected FormTest(Form form)
		{
			Console.SetOut(Output);
			Form = form;
			Form.Show();
		}

		public void Dispose()
		{
			Console.SetOut(consoleOut);
			Form.Dispose();
		}

		protected Control Find(string name)
		{
			return Form.Controls.Find(name, true)[0];
		}

		protected void Click(string name)
		{
			((Button)Find(name)).PerformClick();
		}

		protected string[] Lines(string listName)
		{
			return ((ListBox)Find(listName)).Items.Cast<string>().ToArray();
		}
	}
}
