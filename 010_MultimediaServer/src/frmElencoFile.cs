/*
 * Shows the rows returned by the stored procedure spFileSel in a grid, loaded once when the form
 * opens. The Esci button closes the form. The connection is built in the constructor from
 * DBSetting, so those settings must be in place before the form is created.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

namespace MultimediaServer
{
	/// <summary>
	/// Summary description for frmElencoFile.
	/// </summary>
	public class frmElencoFile : System.Windows.Forms.Form
	{
		private SqlConnection m_connessione;

		private System.Windows.Forms.Button btnEsci;
		private System.Windows.Forms.DataGrid dtgElencoFile;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmElencoFile()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_connessione  = new SqlConnection(DBSetting.StringaDiConnessione);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
			this.dtgElencoFile = new System.Windows.Forms.DataGrid();
			this.btnEsci = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.dtgElencoFile)).BeginInit();
			this.SuspendLayout();
			// 
			// dtgElencoFile
			// 
			this.dtgElencoFile.BackColor = System.Drawing.SystemColors.InactiveCaption;
			this.dtgElencoFile.DataMember = "";
			this.dtgElencoFile.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dtgElencoFile.Location = new System.Drawing.Point(0, 0);
			this.dtgElencoFile.Name = "dtgElencoFile";
			this.dtgElencoFile.Size = new System.Drawing.Size(448, 216);
			this.dtgElencoFile.TabIndex = 0;
			// 
			// btnEsci
			// 
			this.btnEsci.Location = new System.Drawing.Point(359, 220);
			this.btnEsci.Name = "btnEsci";
			this.btnEsci.Size = new System.Drawing.Size(80, 24);
			this.btnEsci.TabIndex = 1;
			this.btnEsci.Text = "Esci";
			this.btnEsci.Click += new System.EventHandler(this.btnEsci_Click);
			// 
			// frmElencoFile
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(448, 246);
			this.Controls.Add(this.btnEsci);
			this.Controls.Add(this.dtgElencoFile);
			this.Name = "frmElencoFile";
			this.Text = "Elenco File";
			this.Load += new System.EventHandler(this.frmElencoFile_Load);
			((System.ComponentModel.ISupportInitialize)(this.dtgElencoFile)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void frmElencoFile_Load(object sender, System.EventArgs e)
		{
			// mostra su griglia l'elenco dei files
			dtgElencoFile.CaptionText="Elenco Files";
			this.FillElencoFiles();
			
		}

		/// <summary>
		/// Returns true after binding the procedure's result to the grid through a DataView. If
		/// anything throws, it shows the exception message in a box and returns false. The caller
		/// ignores the result.
		/// </summary>
		private bool FillElencoFiles()
		{
			bool retValue = true;
			string msgErr ="";
			DataTable dt = new DataTable();
			SqlCommand sqlCmd = new SqlCommand();
			sqlCmd.CommandText = "dbo.[spFileSel]";
			sqlCmd.CommandType = CommandType.StoredProcedure;
			sqlCmd.Connection = m_connessione;
			try
			{
				m_connessione.Open();
				SqlDataAdapter da = new SqlDataAdapter();
				da.SelectCommand = sqlCmd;
				// Fill runs the procedure on the connection opened just above and adds each
				// returned row to dt.
				da.Fill(dt);
				DataView dtv = new DataView(dt);
				dtgElencoFile.DataSource = dtv;
			}
			catch(Exception ex)
			{
				msgErr = "\nErrore: " + ex.Message;
				MessageBox.Show(msgErr);
				retValue = false;
			}
			finally
			{
				// Runs on success and on failure, so the shared connection is closed again and a
				// later Open on it does not find it already open.
				m_connessione.Close();
			}
			return retValue;
		}

		private void btnEsci_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
