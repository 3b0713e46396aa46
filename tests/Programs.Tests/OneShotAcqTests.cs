/*
 * Drives the OneShotAcq form against the simulated driver. It checks the connect and disconnect
 * states, the two lines Run logs, and the error lines shown for an empty or a malformed address.
 */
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
			AssertConnectAndDisconnect("Vendor 0x0957 Model 0x1618 (TW46505507) 1.0 (simulated)", "textAddr", "listDisplay", "bttnRun");
		}

		[Fact]
		public void RunAcquiresOneSecondOnAIn4()
		{
			Click("bttnConnect");
			Click("bttnRun");
			Assert.Equal(new[] { "Start Acquisition....", "Acquired 10000 Samples" }, Lines("listDisplay").Skip(1));
		}

		[Fact]
		public void RunIsOffBeforeConnectAndBadAddressesShowErrors()
		{
			Assert.False(Find("bttnRun").Enabled);

			AssertBadAddressesShowErrors("textAddr", "listDisplay");
		}
	}
}
