/*
 * A Windows Forms window that opens an AgilentU254x driver session at the address typed in the
 * text box, then starts and stops a sawtooth waveform on analog output AOut1. The Connect button
 * toggles between opening and closing the session. The shared Connected flag enables the Run and
 * Stop buttons and tells Dispose whether to stop generation and close the driver. Each result or
 * exception message is appended to the list box.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Agilent.AgilentU254x.Interop;

namespace StdWav
{
	public class Form1 : System.Windows.Forms.Form
	{
		private AgilentU254xClass driver;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.TextBox txtAddr;
		private System.Windows.Forms.Button bttnConnect;
		private System.Windows.Forms.ListBox listDisp;
		private System.Windows.Forms.Button bttnAct1;
		private System.Windows.Forms.Button bttnAct2;
		/// <summary>
		/// Set only after Initialize succeeds and cleared only after Close succeeds.
		/// </summary>
		private bool Connected;
	
		private System.ComponentModel.Container components = null;
		public Form1()
		{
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
				// Without an open session there is nothing to stop or close, and driver may still
				// be null.
				if(Connected)
				{
					driver.Generation.Stop();
					driver.Close();
				}
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.txtAddr = new System.Windows.Forms.TextBox();
			this.bttnConnect = new System.Windows.Forms.Button();
			this.listDisp = new System.Windows.Forms.ListBox();
			this.bttnAct1 = new System.Windows.Forms.Button();
			this.bttnAct2 = new System.Windows.Forms.Button();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.bttnConnect);
			this.groupBox1.Controls.Add(this.txtAddr);
			this.groupBox1.Location = new System.Drawing.Point(0, 0);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(464, 48);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			// 
			// txtAddr
			// 
			this.txtAddr.Location = new System.Drawing.Point(8, 16);
			this.txtAddr.Name = "txtAddr";
			this.txtAddr.Size = new System.Drawing.Size(344, 20);
			this.txtAddr.TabIndex = 0;
			this.txtAddr.Text = "USB0::2391::5656::TW46505507::0::INSTR";
			// 
			// bttnConnect
			// 
			this.bttnConnect.Location = new System.Drawing.Point(376, 16);
			this.bttnConnect.Name = "bttnConnect";
			this.bttnConnect.TabIndex = 1;
			this.bttnConnect.Text = "Connect";
			this.bttnConnect.Click += new System.EventHandler(this.bttnConnect_Click);
			// 
			// listDisp
			// 
			this.listDisp.Location = new System.Drawing.Point(8, 56);
			this.listDisp.Name = "listDisp";
			this.listDisp.Size = new System.Drawing.Size(344, 199);
			this.listDisp.TabIndex = 1;
			// 
			// bttnAct1
			// 
			this.bttnAct1.Enabled = false;
			this.bttnAct1.Location = new System.Drawing.Point(376, 64);
			this.bttnAct1.Name = "bttnAct1";
			this.bttnAct1.TabIndex = 2;
			this.bttnAct1.Text = "Run";
			this.bttnAct1.Click += new System.EventHandler(this.bttnAct1_Click);
			// 
			// bttnAct2
			// 
			this.bttnAct2.Enabled = false;
			this.bttnAct2.Location = new System.Drawing.Point(376, 112);
			this.bttnAct2.Name = "bttnAct2";
			this.bttnAct2.TabIndex = 3;
			this.bttnAct2.Text = "Stop";
			this.bttnAct2.Click += new System.EventHandler(this.bttnAct2_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(464, 266);
			this.Controls.Add(this.bttnAct2);
			this.Controls.Add(this.bttnAct1);
			this.Controls.Add(this.listDisp);
			this.Controls.Add(this.groupBox1);
			this.Name = "Form1";
			this.Text = "AgilentU254x Standard Waveform Generation";
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		[STAThread]
		static void Main() 
		{
			System.Windows.Forms.Application.Run(new Form1());
		}

		private void bttnConnect_Click(object sender, System.EventArgs e)
		{
			if(Connected == true)
			{
				// If Close throws, the early return keeps the form in its connected state, so the
				// user can press Disconnect again.
				try{ driver.Close();}
				catch(Exception ex){
					listDisp.Items.Add("Error in Close : " + ex.Message); 
					return;}
			
				bttnConnect.Text = "Connect";
				Connected = false;
				bttnAct1.Enabled = false;
				bttnAct2.Enabled = false;
				txtAddr.Enabled = true;
				return;
			}

			// Each connect attempt builds a fresh driver object, including attempts after a failed
			// Initialize.
			driver = new AgilentU254xClass();

			try{ driver.Initialize(txtAddr.Text, false, true, "Simulate=true, Cache=false, QueryInstrStatus=true");}
			catch(Exception ex)
			{
				listDisp.Items.Add("Error in Initialization : " + ex.Message); 
				return;
			}

			// Earlier error lines stay visible until a connection succeeds.
			listDisp.Items.Clear();
			listDisp.Items.Add(this.GetInstrumentID());
			bttnConnect.Text = "Disconnect";
			Connected = true;
			bttnAct1.Enabled = true;
			bttnAct2.Enabled = true;
			txtAddr.Enabled = false;
		}

		private void bttnAct1_Click(object sender, System.EventArgs e)
		{
			try
			{
				// AOut1 is enabled and one-channel mode is selected before the waveform is
				// configured and generation starts. Any exception ends the sequence and is logged.
				driver.AnalogOut.Enabled["AOut1"] = true;
				driver.Generation.Mode = AgilentU254xAnalogOutModeEnum.AgilentU254xAnalogOutModeOneChannel;

				listDisp.Items.Add("Configure Standard Waveform...");
				driver.Waveform.Configure("AOut1", AgilentU254xWaveformEnum.AgilentU254xWaveformSawtooth, 10000, 5, 3);
				driver.Generation.Start();
				listDisp.Items.Add("Start Generation");
			}
			catch(Exception ex)
			{
				listDisp.Items.Add("Error in Initialization : " + ex.Message);
				return;
			}

		}


		private void bttnAct2_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Stop is sent even if Run was never pressed.
				driver.Generation.Stop();
				listDisp.Items.Add("Stop Generation");
			   }
			catch(Exception ex)
			{
				listDisp.Items.Add("Error in Initialization : " + ex.Message); 
				return;
			}
		}
		private string GetInstrumentID()
		{
			string idString;

			try
			{
				// The three identity strings are joined with single spaces.
				idString = driver.Identity.InstrumentManufacturer;
				idString += " ";
				idString += driver.Identity.InstrumentModel;
				idString += " ";
				idString += driver.Identity.InstrumentFirmwareRevision;
			
				if(idString != null)
					return idString;
				else
					return "Error : Could not read the ID of instrument";
			}
			catch
			{
				// A failed read logs here and returns "Error", which the caller adds to the list
				// as well.
				listDisp.Items.Add("Error in connection");
				return "Error";
			}
		}
	}
}
