/*
 * Drives the StdWav form against the simulated driver, using this form's own control names
 * (txtAddr, listDisp, bttnAct1, bttnAct2). The expected output is the line Generation.Start writes
 * in one-channel mode from the text Waveform.Configure stored: the enum name with its prefix
 * removed and the numbers in invariant culture.
 */
using System.Linq;
using Xunit;

namespace Programs.Tests
{
	public class StdWavTests : FormTest
	{
		public StdWavTests() : base(new StdWav.Form1()) { }

		[Fact]
		public void ConnectShowsTheIdAndDisconnectGoesBack()
		{
			AssertConnectAndDisconnect("Vendor 0x0957 Model 0x1618 (TW46505507) 1.0 (simulated)", "txtAddr", "listDisp", "bttnAct1");
		}

		[Fact]
		public void RunStartsTheSawtoothOnAOut1AndStopStops()
		{
			Click("bttnConnect");
			Click("bttnAct1");
			Assert.Equal(new[] { "Configure Standard Waveform...", "Start Generation" }, Lines("listDisp").Skip(1));
			Assert.Equal("AOut1 generates a Sawtooth wave of 10000 Hz, amplitude 5 V, offset 3 V\n", Output.ToString());

			Click("bttnAct2");
			Assert.Equal("Stop Generation", Lines("listDisp").Last());
			Assert.EndsWith("Generation stopped\n", Output.ToString());
		}

		[Fact]
		public void RunIsOffBeforeConnectAndBadAddressesShowErrors()
		{
			Assert.False(Find("bttnAct1").Enabled);

			AssertBadAddressesShowErrors("txtAddr", "listDisp");
		}
	}
}
