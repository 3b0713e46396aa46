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
			Click("bttnConnect");
			Assert.Equal(new[] { "Vendor 0x0957 Model 0x1618 (TW46505507) 1.0 (simulated)" }, Lines("listDisp"));
			Assert.False(Find("txtAddr").Enabled);

			Click("bttnConnect");
			Assert.Equal("Connect", Find("bttnConnect").Text);
			Assert.True(Find("txtAddr").Enabled);
			Assert.False(Find("bttnAct1").Enabled);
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
		public void RunBeforeConnectAndBadAddressesShowErrors()
		{
			Click("bttnAct1");
			Assert.StartsWith("Error in Initialization : ", Lines("listDisp").Last());

			foreach (string address in new[] { "", "USB0::2391::TW46505507::INSTR" })
			{
				Find("txtAddr").Text = address;
				Click("bttnConnect");
				Assert.StartsWith("Error in Initialization : ", Lines("listDisp").Last());
				Assert.Equal("Connect", Find("bttnConnect").Text);
			}
		}
	}
}
