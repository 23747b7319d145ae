/*
 * Drives the Office Assistant of an Excel instance that the form starts through COM interop and
 * keeps for its whole lifetime. On load the list box is filled with every MsoAnimationType value.
 * Two buttons show or hide the Assistant, and the third shows it, moves it, plays the selected
 * animation and opens a bulleted balloon with three lines of text. Excel is quit when the form is
 * disposed.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.Office.Core;

namespace Assistente
{
	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btViewAssistant;
		private System.Windows.Forms.Button btNascondiAssistente;
		private Microsoft.Office.Interop.Excel.Application app;
		private System.Windows.Forms.Button btAnima;
		private System.Windows.Forms.ListBox lstAnims;
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// One Excel instance is created per form and shared by all click handlers.
			app = new Microsoft.Office.Interop.Excel.Application();
		}
		
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( components != null ) 
					components.Dispose();
			}
			base.Dispose( disposing );
			// Runs after the base disposal and on both disposal paths, so closing the form also
			// shuts down Excel.
			app.Quit();
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btViewAssistant = new System.Windows.Forms.Button();
			this.btNascondiAssistente = new System.Windows.Forms.Button();
			this.btAnima = new System.Windows.Forms.Button();
			this.lstAnims = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			//
			// btViewAssistant
			//
			this.btViewAssistant.Location = new System.Drawing.Point(8, 8);
			this.btViewAssistant.Name = "btViewAssistant";
			this.btViewAssistant.Size = new System.Drawing.Size(64, 32);
			this.btViewAssistant.TabIndex = 0;
			this.btViewAssistant.Text = "Visualizza Assistente";
			this.btViewAssistant.Click += new System.EventHandler(this.btViewAssistant_Click);
			//
			// btNascondiAssistente
			//
			this.btNascondiAssistente.Location = new System.Drawing.Point(80, 8);
			this.btNascondiAssistente.Name = "btNascondiAssistente";
			this.btNascondiAssistente.Size = new System.Drawing.Size(64, 32);
			this.btNascondiAssistente.TabIndex = 1;
			this.btNascondiAssistente.Text = "Nascondi Assistente";
			this.btNascondiAssistente.Click += new System.EventHandler(this.btNascondiAssistente_Click);
			//
			// btAnima
			//
			this.btAnima.Location = new System.Drawing.Point(48, 128);
			this.btAnima.Name = "btAnima";
			this.btAnima.Size = new System.Drawing.Size(72, 32);
			this.btAnima.TabIndex = 2;
			this.btAnima.Text = "Animazione";
			this.btAnima.Click += new System.EventHandler(this.btAnima_Click);
			//
			// lstAnims
			//
			this.lstAnims.Location = new System.Drawing.Point(8, 48);
			this.lstAnims.Name = "lstAnims";
			this.lstAnims.Size = new System.Drawing.Size(136, 69);
			this.lstAnims.TabIndex = 3;
			//
			// Form1
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(160, 174);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {this.lstAnims,
                                                                           this.btAnima,
                                                                           this.btNascondiAssistente,
                                                                           this.btViewAssistant});
			this.Name = "Form1";
			this.Text = "Form1";
			this.Load += new System.EventHandler(this.Form1_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			System.Windows.Forms.Application.Run(new Form1());
		}

		private void Form1_Load(object sender, System.EventArgs e)
		{
			System.Array v_MsoType_Values = Enum.GetValues(typeof(MsoAnimationType));
			for (int i = 0; i < v_MsoType_Values.Length; i++)
				lstAnims.Items.Add(v_MsoType_Values.GetValue(i));
		}

		private void btViewAssistant_Click(object sender, System.EventArgs e)
		{
			app.Visible = true;
			app.Assistant.Visible = true;
			app.Assistant.On = true;
		}

		private void btNascondiAssistente_Click(object sender, System.EventArgs e)
		{
			app.Visible = true;
			app.Assistant.On = false;
			app.Assistant.Visible = false;
		}

		private void btAnima_Click(object sender, System.EventArgs e)
		{
			app.Visible = false;
			app.Visible = true;
			app.Assistant.On=true;
			app.Assistant.Visible = true;
			app.Assistant.Move(300, 500); 
			// With nothing selected, the Assistant keeps its current animation.
			if (lstAnims.SelectedItem != null)
				app.Assistant.Animation = (MsoAnimationType)lstAnims.SelectedItem;
			Microsoft.Office.Core.Balloon v_Balloon = app.Assistant.NewBalloon;
			v_Balloon.BalloonType = MsoBalloonType.msoBalloonTypeBullets;
			v_Balloon.Icon = MsoIconType.msoIconTip; 
			v_Balloon.Button = MsoButtonSetType.msoButtonSetOK; v_Balloon.Heading = "Pubblicità";
			BalloonLabels v_BalloonLabels = (BalloonLabels)v_Balloon.Labels;
			// Labels are indexed from 1, so these three lines fill the first three bullets.
			BalloonLabel v_BalloonLabel = (BalloonLabel)v_BalloonLabels[1]; v_BalloonLabel.Text="Per imparare a programmare...";
			v_BalloonLabel = (BalloonLabel)v_BalloonLabels[2]; 
			v_BalloonLabel.Text="compra IoProgrammo..."; 
			v_BalloonLabel = (BalloonLabel)v_BalloonLabels[3];
			v_BalloonLabel.Text="e leggilo";

			v_Balloon.Show();
		}
	}
}
