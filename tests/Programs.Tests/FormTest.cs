using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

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

		// Connect shows the instrument's ID alone and locks the address box; Disconnect unlocks it
		// and disables its Run or Start button.
		protected void AssertConnectAndDisconnect(string id, string addressBox, string listName, string actionButton)
		{
			Click("bttnConnect");
			Assert.Equal(new[] { id }, Lines(listName));
			Assert.False(Find(addressBox).Enabled);

			Click("bttnConnect");
			Assert.Equal("Connect", Find("bttnConnect").Text);
			Assert.True(Find(addressBox).Enabled);
			Assert.False(Find(actionButton).Enabled);
		}

		// An empty or a malformed address shows the driver's error, and the form stays disconnected.
		protected void AssertBadAddressesShowErrors(string addressBox, string listName)
		{
			foreach (string address in new[] { "", "USB0::2391::TW46505507::INSTR" })
			{
				Find(addressBox).Text = address;
				Click("bttnConnect");
				Assert.StartsWith("Error in Initialization : ", Lines(listName).Last());
				Assert.Equal("Connect", Find("bttnConnect").Text);
			}
		}
	}
}
