/*
 * Starts the application and serves as its menu. The constructor fills DBSetting before any child
 * form can be opened, which matters because frmNuovoUtente reads DBSetting.StringaDiConnessione in
 * its own constructor. The three buttons open the new-user, file insertion and file list forms.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace MultimediaServer
{
	/// <summary>
	/// Summary description for frmPrincipale.
	/// </summary>
	public class frmPrincipale : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnPalmare;
		private System.Windows.Forms.Button btnInserisciFile;
		private System.Windows.Forms.Button btnElencoFile;
 
		private System.ComponentModel.Container components = null;

		public frmPrincipale()
		{
			InitializeComponent();
			DBSetting.Provider="dbserver.example";
			DBSetting.DataBase="MultimediaStorage";
			// The login comes from the program's configuration file, not from its code.
			DBSetting.UserId=System.Configuration.ConfigurationManager.AppSettings["UserId"];
			// AppSettings returns null for a missing key, so an absent UserId or Password entry
			// leaves the login null rather than failing here.
			DBSetting.Password=System.Configuration.ConfigurationManager.AppSettings["Password"];
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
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
			this.btnPalmare = new System.Windows.Forms.Button();
			this.btnInserisciFile = new System.Windows.Forms.Button();
			this.btnElencoFile = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnPalmare
			// 
			this.btnPalmare.Location = new System.Drawing.Point(64, 24);
			this.btnPalmare.Name = "btnPalmare";
			this.btnPalmare.Size = new System.Drawing.Size(96, 24);
			this.btnPalmare.TabIndex = 0;
			this.btnPalmare.Text = "Nuovo Utente";
			this.btnPalmare.Click += new System.EventHandler(this.btnPalmare_Click);
			// 
			// btnInserisciFile
			// 
			this.btnInserisciFile.Location = new System.Drawing.Point(64, 72);
			this.btnInserisciFile.Name = "btnInserisciFile";
			this.btnInserisciFile.Size = new System.Drawing.Size(96, 24);
			this.btnInserisciFile.TabIndex = 1;
			this.btnInserisciFile.Text = "Inserisci File";
			this.btnInserisciFile.Click += new System.EventHandler(this.btnInserisciFile_Click);
			// 
			// btnElencoFile
			// 
			this.btnElencoFile.Location = new System.Drawing.Point(64, 120);
			this.btnElencoFile.Name = "btnElencoFile";
			this.btnElencoFile.Size = new System.Drawing.Size(96, 24);
			this.btnElencoFile.TabIndex = 2;
			this.btnElencoFile.Text = "Elenco File";
			this.btnElencoFile.Click += new System.EventHandler(this.btnElencoFile_Click);
			// 
			// frmPrincipale
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(440, 214);
			this.Controls.Add(this.btnElencoFile);
			this.Controls.Add(this.btnInserisciFile);
			this.Controls.Add(this.btnPalmare);
			this.Name = "frmPrincipale";
			this.Text = "MultimediaServer";
			this.ResumeLayout(false);

		}

		#endregion

		/// <summary>
		/// Windows Forms needs a single-threaded apartment on the UI thread, for dialogs and the
		/// clipboard among others.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new frmPrincipale());
		}

		private void btnPalmare_Click(object sender, System.EventArgs e)
		{
			frmNuovoUtente frm=new frmNuovoUtente() ;
			frm.ShowDialog();
			frm.Dispose();
			frm=null;
		}

		private void btnInserisciFile_Click(object sender, System.EventArgs e)
		{
			frmInserisciFile frm=new frmInserisciFile();
			// Unlike the other two buttons, this opens the form modelessly, so several can be open
			// at once; a modeless form disposes itself when closed.
			frm.Show();
		}

		private void btnElencoFile_Click(object sender, System.EventArgs e)
		{
			frmElencoFile frm=new frmElencoFile();
			frm.ShowDialog();
			frm.Dispose();
			frm=null;

		}
	}
}
