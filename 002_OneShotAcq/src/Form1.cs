/*
 * Windows Forms front end that opens a session with the U254x driver, runs one analog acquisition
 * and reports results in a list box. The Connect button toggles the session: on success it shows
 * the instrument identity, enables Run and locks the address box, and Disconnect reverses this.
 * The Connected flag gates Run, disconnect and the Close in Dispose.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ivi.Driver.Interop;
using Agilent.AgilentU254x.Interop;


namespace OneShotAcq
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		
		//driver variables
		private AgilentU254xClass driver;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.TextBox textAddr;
		private System.Windows.Forms.Button bttnConnect;
		private System.Windows.Forms.ListBox listDisplay;
		private System.Windows.Forms.Button bttnRun;
		/// <summary>
		/// True only between a successful Initialize and a successful Close.
		/// </summary>
		private bool Connected;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			Connected = false;
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// Closes the session only when one is open, because driver is unset before the
				// first successful connect.
				if(Connected) driver.Close();
				if(components != null) components.Dispose();
			}
			base.Dispose( disposing );
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.bttnConnect = new System.Windows.Forms.Button();
			this.textAddr = new System.Windows.Forms.TextBox();
			this.listDisplay = new System.Windows.Forms.ListBox();
			this.bttnRun = new System.Windows.Forms.Button();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.bttnConnect);
			this.groupBox1.Controls.Add(this.textAddr);
			this.groupBox1.Location = new System.Drawing.Point(8, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(464, 48);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			// 
			// bttnConnect
			// 
			this.bttnConnect.Location = new System.Drawing.Point(376, 16);
			this.bttnConnect.Name = "bttnConnect";
			this.bttnConnect.TabIndex = 1;
			this.bttnConnect.Text = "Connect";
			this.bttnConnect.Click += new System.EventHandler(this.bttnConnect_Click);
			// 
			// textAddr
			// 
			this.textAddr.Location = new System.Drawing.Point(8, 16);
			this.textAddr.Name = "textAddr";
			this.textAddr.Size = new System.Drawing.Size(360, 20);
			this.textAddr.TabIndex = 0;
			this.textAddr.Text = "USB0::2391::5656::TW46505507::0::INSTR";
			// 
			// listDisplay
			// 
			this.listDisplay.Location = new System.Drawing.Point(16, 64);
			this.listDisplay.Name = "listDisplay";
			this.listDisplay.Size = new System.Drawing.Size(360, 186);
			this.listDisplay.TabIndex = 1;
			// 
			// bttnRun
			// 
			this.bttnRun.Enabled = false;
			this.bttnRun.Location = new System.Drawing.Point(384, 80);
			this.bttnRun.Name = "bttnRun";
			this.bttnRun.TabIndex = 2;
			this.bttnRun.Text = "Run";
			this.bttnRun.Click += new System.EventHandler(this.bttnRun_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(480, 266);
			this.Controls.Add(this.bttnRun);
			this.Controls.Add(this.listDisplay);
			this.Controls.Add(this.groupBox1);
			this.Name = "Form1";
			this.Text = "AgilentU254x One Shot Acquisition";
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void bttnConnect_Click(object sender, System.EventArgs e)
		{
			if(Connected == true)
			{
				try
				{
					driver.Close();
				}
				catch(System.Exception ex)
				{
					listDisplay.Items.Add("Error in Close : " + ex.Message);
					// On a failed Close the form stays in the connected state, so Disconnect can
					// be tried again.
					return;
				}
				bttnConnect.Text = "Connect";
				Connected = false;
				bttnRun.Enabled = false;
				textAddr.Enabled = true;
			}
			else
			{
				// A new driver object is made on each connect attempt. If Initialize throws,
				// Connected stays false and Run stays disabled.
				driver = new AgilentU254xClass();
				try
				{
					driver.Initialize(textAddr.Text, false, true, "Simulate=true, Cache=false, QueryInstrStatus=true");
				}
				catch(System.Exception ex)
				{
					listDisplay.Items.Add("Error in Initialization : " + ex.Message);
					return;
				}
				// Clearing here drops earlier error lines once a connection succeeds.
				listDisplay.Items.Clear();
				listDisplay.Items.Add(this.GetInstrumentID());
			
				bttnConnect.Text = "Disconnect";
				Connected = true;
				bttnRun.Enabled = true;
				textAddr.Enabled = false;
			}

		}

		private void bttnRun_Click(object sender, System.EventArgs e)
		{
			try
			{
				short[] arr = new short[1] { 0 };

				//apply settings
				driver.AnalogIn.Channels["AIn4"].Enabled = true;
				driver.AnalogIn.Channels["AIn4"].Range = 10;
				driver.AnalogIn.MultiScan.SampleRate = 10000;
				// At 10000 samples per second, 10000 scans take about one second.
				driver.AnalogIn.MultiScan.NumberOfScans = 10000;
  
				//configured mode is waveform.
				//collect data
				listDisplay.Items.Add("Start Acquisition....");
				driver.Acquisition.Start();
				while(!driver.Acquisition.Completed);
				driver.Acquisition.Fetch(ref arr);
				// The count is taken from arr after Fetch, which receives it by ref.
				listDisplay.Items.Add("Acquired " + arr.Length + " Samples");
			}
			catch(System.Exception ex)
			{
				listDisplay.Items.Add("Error in Initialization : " + ex.Message);
				return;
			}
		}

		/// <summary>
		/// Joins manufacturer, model and firmware revision with single spaces. Any driver exception
		/// logs a line and returns "Error".
		/// </summary>
		private string GetInstrumentID()
		{
			try
			{
				string idString = driver.Identity.InstrumentManufacturer;
				idString += " ";
				idString += driver.Identity.InstrumentModel;
				idString += " ";
				idString += driver.Identity.InstrumentFirmwareRevision;
				if( idString != null)
					return idString;
				else
					return "Error : Could not read the ID of instrument";
			}
			catch
			{
				listDisplay.Items.Add("Error in connection");
				return "Error";
			}
		}

	}
}
