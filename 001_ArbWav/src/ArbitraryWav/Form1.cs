/*
 * A Windows Forms front end connects to a U254x instrument through the Agilent driver, builds a
 * decaying sine wave and plays it on analog output AOut1. The Connect button opens or closes the
 * driver session. It enables Start and Stop only while connected. Start computes and downloads the
 * samples, then begins generation, and Stop halts it. Each step and error is logged to the list
 * box. The shared Connected flag decides which branch the Connect handler takes and whether
 * Dispose must stop and close the driver.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Agilent.AgilentU254x.Interop;
namespace ArbitraryWav
{
	public partial class Form1 : Form
	{
		private AgilentU254xClass driver;
		private GroupBox groupBox1;
		private TextBox textAddr;
		private Button bttnConnect;
		private ListBox listDisplay;
		private Button bttnStart;
		private Button bttnStop;
		/// <summary>
		/// True only after Initialize succeeds and until Close succeeds. The driver field is usable
		/// only while this is set.
		/// </summary>
		private bool Connected;
		private System.ComponentModel.Container components = null;
		public Form1()
		{
			Connected = false;
			InitializeComponent();
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// Without this check, Dispose would call into a driver that was never initialized.
				if(Connected)
				{
					driver.Generation.Stop();
					driver.Close();
				}
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.groupBox1 = new GroupBox();
			this.bttnConnect = new Button();
			this.textAddr = new TextBox();
            this.listDisplay = new ListBox();
			this.bttnStart = new Button();
			this.bttnStop = new Button();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.bttnConnect);
			this.groupBox1.Controls.Add(this.textAddr);
			this.groupBox1.Location = new Point(8, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new Size(376, 56);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			// 
			// bttnConnect
			// 
			this.bttnConnect.Location = new Point(288, 24);
			this.bttnConnect.Name = "bttnConnect";
			this.bttnConnect.TabIndex = 1;
			this.bttnConnect.Text = "Connect";
			this.bttnConnect.Click += new EventHandler(this.bttnConnect_Click);
			// 
			// textAddr
			// 
			this.textAddr.Location = new Point(8, 24);
			this.textAddr.Name = "textAddr";
			this.textAddr.Size = new Size(264, 20);
			this.textAddr.TabIndex = 0;
			this.textAddr.Text = "USB0::2391::5912::TW46506011::0::INSTR";
			// 
			// listDisplay
			// 
			this.listDisplay.Location = new Point(16, 72);
			this.listDisplay.Name = "listDisplay";
            this.listDisplay.ScrollAlwaysVisible = true;
			this.listDisplay.Size = new Size(264, 173);
			this.listDisplay.TabIndex = 1;
			// 
			// bttnStart
			// 
			this.bttnStart.Enabled = false;
			this.bttnStart.Location = new Point(296, 88);
			this.bttnStart.Name = "bttnStart";
			this.bttnStart.TabIndex = 2;
			this.bttnStart.Text = "Start";
			this.bttnStart.Click += new EventHandler(this.bttnStart_Click);
			// 
			// bttnStop
			// 
			this.bttnStop.Enabled = false;
			this.bttnStop.Location = new Point(296, 136);
			this.bttnStop.Name = "bttnStop";
			this.bttnStop.TabIndex = 3;
			this.bttnStop.Text = "Stop";
			this.bttnStop.Click += new EventHandler(this.bttnStop_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new Size(5, 13);
			this.ClientSize = new Size(392, 266);
			this.Controls.Add(this.bttnStop);
			this.Controls.Add(this.bttnStart);
			this.Controls.Add(this.listDisplay);
			this.Controls.Add(this.groupBox1);
			this.Name = "Form1";
			this.Text = "AgilentU254x Arbitrary Waveform";
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
		[STAThread]
		static void Main()
		{
			Application.Run(new Form1());
		}
		private void bttnConnect_Click(object sender, EventArgs e)
		{
			if (Connected == true)
			{
				try
				{
					// If Close throws, the handler returns early, so the form stays in the
					// connected state.
					driver.Close();
				}
				catch (Exception excep)
				{
					listDisplay.Items.Add("Error in Close : " + excep.Message);
					return;
				}

				bttnConnect.Text = "Connect";
				Connected = false;
				bttnStart.Enabled = false;
				bttnStop.Enabled = false;
				textAddr.Enabled = true;
			}
			else
			{
				// A fresh driver object is created on each connect attempt.
				driver = new AgilentU254xClass();
				try
				{
					// The option string asks the driver to simulate the instrument rather than
					// talk to real hardware.
					driver.Initialize(textAddr.Text, false, true, "Simulate=true, Cache=false, QueryInstrStatus=true");
				}
				catch (Exception excep)
				{
					listDisplay.Items.Add("Error in Initialization : " + excep.Message);
					return;
				}
				listDisplay.Items.Clear();

				listDisplay.Items.Add(GetInstrumentID());

				bttnConnect.Text = "Disconnect";
				Connected = true;
				bttnStart.Enabled = true;
				bttnStop.Enabled = true;
				textAddr.Enabled = false;
			}
		}

		private void bttnStart_Click(object sender, EventArgs e)
		{
			int freq = 10;
			int no_const = -5;
			double dblPi = 3.14159;
			// 2001 points; the first and the last stay 0.
			short[] sngwav = new short[2001];
			try
			{
				IAgilentU254xAnalogOut analogOut = driver.AnalogOut;

				analogOut.Enabled["AOut1"] = true;
				analogOut.Generation.Mode = AgilentU254xAnalogOutModeEnum.AgilentU254xAnalogOutModeArbitrary;
				analogOut.Arbitrary.SampleRate = 1000;
				analogOut.Arbitrary.NumberOfStreams = 10;

				listDisplay.Items.Add("Computing Waveform...");
				long dataResolution = analogOut.DataResolution;
				// Only indices 1 to 1999 are filled. Example: i = 350 gives sin(2π·10·350/14000) ≈
				// 1 and exp(−5·350/14000) ≈ 0.8825, so the sample is round(2047·0.8825) = 1806. On
				// a 12-bit device it is shifted to 1806 >> 4 = 112. For negative samples the
				// arithmetic shift rounds toward negative infinity.
				for (int i = 1; i < sngwav.Length - 1; i++)
				{
					sngwav[i] = (short)Math.Round(Math.Sin(2 * dblPi * freq * i / 14000.0) * 2047 * Math.Exp(no_const * i / 14000.0));
					if (dataResolution == 12)
						sngwav[i] = (short)(sngwav[i] >> 4);
				}

				listDisplay.Items.Add("Downloading Arbitrary...");
				analogOut.Arbitrary.CreateBlock(sngwav);
				listDisplay.Items.Add("Download Complete");
				analogOut.Generation.Start();
				listDisplay.Items.Add("Start Generation");
			}
			catch (Exception excep)
			{
				listDisplay.Items.Add("Error : " + excep.Message);
			}
		}

		private void bttnStop_Click(object sender, EventArgs e)
		{
			try
			{
				// Generation is stopped through the driver's top-level Generation rather than the
				// analog-out one used to start.
				driver.Generation.Stop();
				listDisplay.Items.Add("Stop Generation");
			}
			catch (Exception excep)
			{
				listDisplay.Items.Add("Error : " + excep.Message);
			}
		}

        // Build the instrument's manufacturer, model and firmware revision.
        private string GetInstrumentID()
        {
            try
            {
                string idString = driver.Identity.InstrumentManufacturer;
                idString += " ";
                idString += driver.Identity.InstrumentModel;
                idString += " ";
                idString += driver.Identity.InstrumentFirmwareRevision;

                if (idString != null)
                    return idString;
                else
                    return "Error : Could not read the ID of instrument";
            }
            catch
            {
                // The caught error is logged here, and the returned "Error" text is what gets
                // added to the list.
                listDisplay.Items.Add("Error in connection");
                return "Error";
            }
        }

	}
}
