// Stand-in for the USB data-acquisition device and its instrument driver, which can't be had here.
// It holds only the members that the four programs call, and simulates the device in memory: what
// it answers is computed from what the programs set and pass. What the simulated analog output
// starts and stops generating is written as one line to standard output.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace Ivi.Driver.Interop
{
	public class DriverIdentity
	{
		internal DriverIdentity(string manufacturer, string model, string firmwareRevision)
		{
			InstrumentManufacturer = manufacturer;
			InstrumentModel = model;
			InstrumentFirmwareRevision = firmwareRevision;
		}

		public string InstrumentManufacturer { get; private set; }
		public string InstrumentModel { get; private set; }
		public string InstrumentFirmwareRevision { get; private set; }
	}
}

namespace Agilent.AgilentU254x.Interop
{
	using Ivi.Driver.Interop;

	public enum AgilentU254xAnalogOutModeEnum
	{
		AgilentU254xAnalogOutModeArbitrary,
		AgilentU254xAnalogOutModeOneChannel
	}

	public enum AgilentU254xWaveformEnum
	{
		AgilentU254xWaveformSawtooth
	}

	public class AgilentU254xClass
	{
		// USB<board>::<vendor>::<model code>::<serial>::<interface>::INSTR, codes decimal or 0x hex.
		private static readonly Regex UsbAddress = new Regex(
			@"^USB(\d*)::(\d+|0x[0-9a-f]+)::(\d+|0x[0-9a-f]+)::([^:]+)::(\d+)::INSTR$", RegexOptions.IgnoreCase);

		private bool open;
		private DriverIdentity identity;
		private AnalogOut analogOut;
		private AnalogIn analogIn;
		private Acquisition acquisition;

		public void Initialize(string resourceName, bool idQuery, bool reset, string optionString)
		{
			if (string.IsNullOrWhiteSpace(resourceName))
				throw new ArgumentException("The resource name is empty");
			Match address = UsbAddress.Match(resourceName.Trim());
			if (!address.Success)
				throw new ArgumentException("'" + resourceName + "' is not a USB instrument address"
					+ " (USB<board>::<vendor>::<model>::<serial>::<interface>::INSTR)");
			// A real IVI driver given Simulate=false opens the instrument at this address; this
			// stub cannot reach any device and throws unless the option string sets Simulate=true.
			if (!Option(optionString, "Simulate"))
				throw new InvalidOperationException("No device can be reached here: the driver runs only with Simulate=true");

			// A real driver reports strings read from the instrument; this stub builds them from
			// the address instead, with Code turning a decimal or hex code into four hex digits
			// (4660 and 0x1234 both give 0x1234), and it always reports the same firmware
			// revision.
			identity = new DriverIdentity(
				"Vendor " + Code(address.Groups[2].Value),
				"Model " + Code(address.Groups[3].Value) + " (" + address.Groups[4].Value + ")",
				"1.0 (simulated)");
			if (reset || analogOut == null)
			{
				analogOut = new AnalogOut();
				analogIn = new AnalogIn();
				acquisition = new Acquisition(analogIn);
			}
			open = true;
		}

		public void Close()
		{
			Session();
			open = false;
		}

		public DriverIdentity Identity { get { Session(); return identity; } }
		public IAgilentU254xAnalogOut AnalogOut { get { Session(); return analogOut; } }
		public Generation Generation { get { Session(); return analogOut.Generation; } }
		public Waveform Waveform { get { Session(); return analogOut.Waveform; } }
		public AnalogIn AnalogIn { get { Session(); return analogIn; } }
		public Acquisition Acquisition { get { Session(); return acquisition; } }

		private void Session()
		{
			if (!open)
				throw new InvalidOperationException("The driver session is not initialized");
		}

		private static bool Option(string optionString, string name)
		{
			foreach (string option in (optionString ?? "").Split(','))
			{
				string[] pair = option.Split('=');
				if (pair.Length == 2 && string.Equals(pair[0].Trim(), name, StringComparison.OrdinalIgnoreCase))
					return string.Equals(pair[1].Trim(), "true", StringComparison.OrdinalIgnoreCase);
			}
			return false;
		}

		private static string Code(string text)
		{
			int code = text.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
				? Convert.ToInt32(text.Substring(2), 16) : int.Parse(text, CultureInfo.InvariantCulture);
			return "0x" + code.ToString("X4");
		}
	}

	public interface IAgilentU254xAnalogOut
	{
		Channels<bool> Enabled { get; }
		Generation Generation { get; }
		Arbitrary Arbitrary { get; }
		int DataResolution { get; }
	}

	// A value for each of a fixed set of channel names; an unknown name throws.
	public class Channels<T>
	{
		internal readonly Dictionary<string, T> Values = new Dictionary<string, T>();

		internal Channels(Func<T> make, params string[] names)
		{
			foreach (string name in names)
				Values[name] = make();
		}

		public T this[string channel]
		{
			get { Check(channel); return Values[channel]; }
			set { Check(channel); Values[channel] = value; }
		}

		internal void Check(string channel)
		{
			if (channel == null || !Values.ContainsKey(channel))
				throw new ArgumentException("Unknown channel '" + channel + "'");
		}
	}

	public class AnalogOut : IAgilentU254xAnalogOut
	{
		internal AnalogOut()
		{
			Enabled = new Channels<bool>(() => false, "AOut1", "AOut2");
			Arbitrary = new Arbitrary();
			Waveform = new Waveform(Enabled);
			Generation = new Generation(this);
		}

		public Channels<bool> Enabled { get; private set; }
		public Generation Generation { get; private set; }
		public Arbitrary Arbitrary { get; private set; }
		internal Waveform Waveform { get; private set; }

		// The simulated converter's bits.
		public int DataResolution { get { return 12; } }
	}

	public class Arbitrary
	{
		internal short[] Block;

		public double SampleRate { get; set; } = 1000;
		public int NumberOfStreams { get; set; } = 1;

		public void CreateBlock(short[] data)
		{
			if (data == null || data.Length == 0)
				throw new ArgumentException("The arbitrary block is empty");
			Block = (short[])data.Clone();
		}
	}

	public class Waveform
	{
		private readonly Channels<bool> outputs;
		internal readonly Dictionary<string, string> Configured = new Dictionary<string, string>();

		internal Waveform(Channels<bool> outputs)
		{
			this.outputs = outputs;
		}

		public void Configure(string channel, AgilentU254xWaveformEnum waveform, double frequency, double amplitude, double offset)
		{
			outputs.Check(channel);
			Configured[channel] = string.Format(CultureInfo.InvariantCulture,
				"{0} wave of {1} Hz, amplitude {2} V, offset {3} V",
				waveform.ToString().Replace("AgilentU254xWaveform", ""), frequency, amplitude, offset);
		}
	}

	public class Generation
	{
		private readonly AnalogOut output;
		private bool generating;

		internal Generation(AnalogOut output)
		{
			this.output = output;
		}

		public AgilentU254xAnalogOutModeEnum Mode { get; set; } = AgilentU254xAnalogOutModeEnum.AgilentU254xAnalogOutModeOneChannel;

		public void Start()
		{
			string[] enabled = output.Enabled.Values.Where(c => c.Value).Select(c => c.Key).ToArray();
			if (enabled.Length == 0)
				throw new InvalidOperationException("No analog output channel is enabled");
			string line;
			if (Mode == AgilentU254xAnalogOutModeEnum.AgilentU254xAnalogOutModeArbitrary)
			{
				short[] block = output.Arbitrary.Block;
				if (block == null)
					throw new InvalidOperationException("No arbitrary block has been created");
				line = string.Format(CultureInfo.InvariantCulture,
					"{0} generates an arbitrary block of {1} points (first {2}, last {3}, lowest {4}, highest {5}) at {6} Sa/s, {7} streams",
					string.Join(", ", enabled), block.Length, block[0], block[block.Length - 1], block.Min(), block.Max(),
					output.Arbitrary.SampleRate, output.Arbitrary.NumberOfStreams);
			}
			else
			{
				string channel = enabled.FirstOrDefault(c => output.Waveform.Configured.ContainsKey(c));
				if (channel == null)
					throw new InvalidOperationException("No enabled analog output channel has a configured waveform");
				line = channel + " generates a " + output.Waveform.Configured[channel];
			}
			generating = true;
			Console.WriteLine(line);
		}

		public void Stop()
		{
			Console.WriteLine(generating ? "Generation stopped" : "Generation was not running");
			generating = false;
		}
	}

	public class AnalogInChannel
	{
		public bool Enabled { get; set; }
		public double Range { get; set; } = 10;
	}

	public class MultiScan
	{
		public double SampleRate { get; set; } = 1000;
		public int NumberOfScans { get; set; } = 1000;
	}

	public class AnalogIn
	{
		internal AnalogIn()
		{
			Channels = new Channels<AnalogInChannel>(() => new AnalogInChannel(), "AIn1", "AIn2", "AIn3", "AIn4");
			MultiScan = new MultiScan();
		}

		public Channels<AnalogInChannel> Channels { get; private set; }
		public MultiScan MultiScan { get; private set; }
	}

	public class Acquisition
	{
		private readonly AnalogIn input;
		private short[] samples;
		private Stopwatch clock;
		private double seconds;

		internal Acquisition(AnalogIn input)
		{
			this.input = input;
		}

		// Scans every enabled channel NumberOfScans times, interleaved scan by scan. The simulated
		// input on channel AIn<n> is a 50 Hz sine of n * 0.5 V, scaled to the channel's range.
		public void Start()
		{
			string[] names = input.Channels.Values.Keys.ToArray();
			int[] enabled = Enumerable.Range(0, names.Length).Where(i => input.Channels[names[i]].Enabled).ToArray();
			if (enabled.Length == 0)
				throw new InvalidOperationException("No analog input channel is enabled");
			MultiScan scan = input.MultiScan;
			short[] data = new short[scan.NumberOfScans * enabled.Length];
			for (int s = 0; s < scan.NumberOfScans; s++)
			{
				for (int c = 0; c < enabled.Length; c++)
				{
					AnalogInChannel channel = input.Channels[names[enabled[c]]];
					double volts = (enabled[c] + 1) * 0.5 * Math.Sin(2 * Math.PI * 50 * s / scan.SampleRate);
					data[s * enabled.Length + c] = (short)Math.Round(Math.Max(-1, Math.Min(1, volts / channel.Range)) * short.MaxValue);
				}
			}
			samples = data;
			seconds = scan.NumberOfScans / scan.SampleRate;
			clock = Stopwatch.StartNew();
		}

		public bool Completed
		{
			get { return clock != null && clock.Elapsed.TotalSeconds >= seconds; }
		}

		public void Fetch(ref short[] data)
		{
			if (samples == null)
				throw new InvalidOperationException("Nothing has been acquired");
			data = (short[])samples.Clone();
		}
	}
}
