using System.Linq;
using Xunit;

namespace Programs.Tests
{
	public class OneShotAcqTests : FormTest
	{
		public OneShotAcqTests() : base(new OneShotAcq.Form1()) { }

		[Fact]
		public void ConnectShowsTheIdAndDisconnectGoesBack()
		{
			Click("bttnConnect");
			Assert.Equal(new[] { "Vendor 0x0957 Model 0x1618 (TW46505507) 1.0 (simulated)" }, Lines("listDisplay"));
			Assert.False(Find("textAddr").Enabled);

			Click("bttnConnect");
			Assert.Equal("Connect", Find("bttnConnect").Text);
			Assert.True(Find("textAddr").Enabled);
			Assert.False(Find("bttnRun").Enabled);
		}

		[Fact]
		public void RunAcquiresOneSecondOnAIn4()
		{
			Click("bttnConnect");
			Click("bttnRun");
			Assert.Equal(new[] { "Start Acquisition....", "Acquired 10000 Samples" }, Lines("listDisplay").Skip(1));
		}

		[Fact]
		public void RunBeforeConnectAndBadAddressesShowErrors()
		{
			Click("bttnRun");
			Assert.StartsWith("Error in Initialization : ", Lines("listDisplay").Last());

			foreach (string address in new[] { "", "USB0::2391::TW46505507::INSTR" })
			{
				Find("textAddr").Text = address;
				Click("bttnConnect");
				Assert.StartsWith("Error in Initialization : ", Lines("listDisplay").Last());
				Assert.Equal("Connect", Find("bttnConnect").Text);
			}
		}
	}
}
