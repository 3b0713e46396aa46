/*
 * Drives the ArbitraryWav form against the simulated driver. Connecting shows the identity that
 * Initialize builds from the form's address. Start must log the compute and download steps and
 * leave the expected block in the driver, and Stop must log that generation has stopped.
 */
using System.Linq;
using System.Reflection;
using Xunit;

namespace Programs.Tests
{
	public class ArbitraryWavTests : FormTest
	{
		public ArbitraryWavTests() : base(new ArbitraryWav.Form1()) { }

		[Fact]
		public void ConnectShowsTheIdAndDisconnectGoesBack()
		{
			AssertConnectAndDisconnect("Vendor 0x0957 Model 0x1718 (TW46506011) 1.0 (simulated)", "textAddr", "listDisplay", "bttnStart");
		}

		[Fact]
		public void StartDownloadsTheDampedSineAndStartsAndStopStops()
		{
			Click("bttnConnect");
			Click("bttnStart");
			Assert.Equal(new[] { "Computing Waveform...", "Downloading Arbitrary...", "Download Complete", "Start Generation" },
				Lines("listDisplay").Skip(1));

			// Reads the form's private driver field and the stub's internal Block field by
			// reflection, so renaming either field breaks this test.
			object driver = Form.GetType().GetField("driver", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Form);
			var arbitrary = ((Agilent.AgilentU254x.Interop.AgilentU254xClass)driver).AnalogOut.Arbitrary;
			var block = (short[])arbitrary.GetType().GetField("Block", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(arbitrary);
			// Pins only the length, both ends and one middle sample of the block the form
			// computed.
			Assert.Equal(2001, block.Length);
			Assert.Equal(0, block[0]);
			Assert.Equal(0, block[2000]);
			Assert.Equal(112, block[350]);
			Assert.StartsWith("AOut1 generates an arbitrary block of 2001 points", Output.ToString());

			Click("bttnStop");
			Assert.Equal("Stop Generation", Lines("listDisplay").Last());
			Assert.EndsWith("Generation stopped\n", Output.ToString());
		}

		[Fact]
		public void StartIsOffBeforeConnectAndBadAddressesShowErrors()
		{
			Assert.False(Find("bttnStart").Enabled);

			AssertBadAddressesShowErrors("textAddr", "listDisplay");
		}
	}
}
