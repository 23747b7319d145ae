/*
 * Registers a new device for a user through the stored procedure spNuovoPalmare, passing the
 * description and database credentials typed into the form. The caller sets CodUtente before Salva
 * is clicked, and the connection comes from DBSetting when the form is constructed. Salva reports
 * one of three outcomes: a connection or execution error, the procedure's own error text when its
 * return value is nonzero, or success. Annulla closes the form.
 */
using System;
using System.Drawing;
using System.Data.SqlClient;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

namespace MultimediaServer
{
	/// <summary>
	/// Summary description for frmNuovoPalmare.
	/// </summary>
	public class frmNuovoPalmare : System.Windows.Forms.Form
	{

		#region comandi per l'interfaccia grafica
		private System.Windows.Forms.TextBox txtDescrizionePalmare;
		private System.Windows.Forms.Label lblDescrizionePalmare;
		private System.Windows.Forms.Button btnSalva;
		private System.Windows.Forms.Button btnAnnulla;
		private System.Windows.Forms.Label lblDbUserId;
		private System.Windows.Forms.TextBox txtDbUserId;
		private System.Windows.Forms.TextBox txtDbPsw;
		private System.Windows.Forms.Label lblDbPsw;
		#endregion

		#region connessione e codice utente
		private SqlConnection m_connessione;

		private int m_codUtente = -1;
		public int CodUtente
		{
			set{m_codUtente = value;}
		}
		#endregion

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmNuovoPalmare()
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
			this.btnSalva = new System.Windows.Forms.Button();
			this.txtDescrizionePalmare = new System.Windows.Forms.TextBox();
			this.lblDescrizionePalmare = new System.Windows.Forms.Label();
			this.lblDbUserId = new System.Windows.Forms.Label();
			this.txtDbUserId = new System.Windows.Forms.TextBox();
			this.txtDbPsw = new System.Windows.Forms.TextBox();
			this.lblDbPsw = new System.Windows.Forms.Label();
			this.btnAnnulla = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnSalva
			// 
			this.btnSalva.Location = new System.Drawing.Point(216, 296);
			this.btnSalva.Name = "btnSalva";
			this.btnSalva.TabIndex = 0;
			this.btnSalva.Text = "Salva";
			this.btnSalva.Click += new System.EventHandler(this.btnSalva_Click);
			// 
			// txtDescrizionePalmare
			// 
			this.txtDescrizionePalmare.Location = new System.Drawing.Point(144, 32);
			this.txtDescrizionePalmare.Name = "txtDescrizionePalmare";
			this.txtDescrizionePalmare.Size = new System.Drawing.Size(88, 20);
			this.txtDescrizionePalmare.TabIndex = 1;
			this.txtDescrizionePalmare.Text = "";
			// 
			// lblDescrizionePalmare
			// 
			this.lblDescrizionePalmare.Location = new System.Drawing.Point(16, 28);
			this.lblDescrizionePalmare.Name = "lblDescrizionePalmare";
			this.lblDescrizionePalmare.Size = new System.Drawing.Size(88, 24);
			this.lblDescrizionePalmare.TabIndex = 2;
			this.lblDescrizionePalmare.Text = "Descrizione";
			// 
			// lblDbUserId
			// 
			this.lblDbUserId.Location = new System.Drawing.Point(16, 84);
			this.lblDbUserId.Name = "lblDbUserId";
			this.lblDbUserId.Size = new System.Drawing.Size(88, 16);
			this.lblDbUserId.TabIndex = 3;
			this.lblDbUserId.Text = "DB User ID";
			// 
			// txtDbUserId
			// 
			this.txtDbUserId.Location = new System.Drawing.Point(144, 80);
			this.txtDbUserId.Name = "txtDbUserId";
			this.txtDbUserId.Size = new System.Drawing.Size(88, 20);
			this.txtDbUserId.TabIndex = 4;
			this.txtDbUserId.Text = "";
			// 
			// txtDbPsw
			// 
			this.txtDbPsw.Location = new System.Drawing.Point(144, 128);
			this.txtDbPsw.Name = "txtDbPsw";
			this.txtDbPsw.PasswordChar = '*';
			this.txtDbPsw.Size = new System.Drawing.Size(88, 20);
			this.txtDbPsw.TabIndex = 5;
			this.txtDbPsw.Text = "";
			// 
			// lblDbPsw
			// 
			this.lblDbPsw.Location = new System.Drawing.Point(16, 128);
			this.lblDbPsw.Name = "lblDbPsw";
			this.lblDbPsw.Size = new System.Drawing.Size(88, 20);
			this.lblDbPsw.TabIndex = 6;
			this.lblDbPsw.Text = "DB Password";
			// 
			// btnAnnulla
			// 
			this.btnAnnulla.Location = new System.Drawing.Point(8, 296);
			this.btnAnnulla.Name = "btnAnnulla";
			this.btnAnnulla.TabIndex = 7;
			this.btnAnnulla.Text = "Annulla";
			this.btnAnnulla.Click += new System.EventHandler(this.btnAnnulla_Click);
			// 
			// frmNuovoPalmare
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(296, 326);
			this.Controls.Add(this.btnAnnulla);
			this.Controls.Add(this.lblDbPsw);
			this.Controls.Add(this.txtDbPsw);
			this.Controls.Add(this.txtDbUserId);
			this.Controls.Add(this.lblDbUserId);
			this.Controls.Add(this.lblDescrizionePalmare);
			this.Controls.Add(this.txtDescrizionePalmare);
			this.Controls.Add(this.btnSalva);
			this.Name = "frmNuovoPalmare";
			this.Text = "Nuovo Palmare";
			this.ResumeLayout(false);

		}
		#endregion

		private void btnAnnulla_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btnSalva_Click(object sender, System.EventArgs e)
		{
			// stored procedure da eseguire
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.CommandText = "dbo.[spNuovoPalmare]";
			sqlCommand.CommandType = CommandType.StoredProcedure;
			// After execution this holds the procedure's return value. 0 means success; any other
			// number means failure, with the reason placed in @p_stringaErrore.
			sqlCommand.Parameters.Add( new SqlParameter("@RETURN_VALUE",SqlDbType.Int, 4, ParameterDirection.ReturnValue, false, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Current, null ));
			sqlCommand.Parameters.Add( new SqlParameter("@p_stringaErrore",SqlDbType.VarChar, 255, ParameterDirection.Output, false, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Current, null ));
			sqlCommand.Parameters.Add( new SqlParameter("@p_CodUtenteFk",SqlDbType.Int, 4));
			sqlCommand.Parameters.Add( new SqlParameter("@p_descrizione",SqlDbType.VarChar, 255));
			sqlCommand.Parameters.Add( new SqlParameter("@p_dbUserId",SqlDbType.VarChar, 50));
			sqlCommand.Parameters.Add( new SqlParameter("@p_dbPsw",SqlDbType.VarChar, 50));
			// The procedure gives back the new device's code here; this screen does not use it.
			sqlCommand.Parameters.Add( new SqlParameter("@p_codPalmare",SqlDbType.Int, 4, ParameterDirection.Output, false, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Current, null ));
			sqlCommand.Connection = m_connessione;
			// Only the four input values are filled here. The output and return parameters are
			// left for the procedure to set.
			sqlCommand.Parameters["@p_CodUtenteFk"].Value = this.m_codUtente;
			sqlCommand.Parameters["@p_descrizione"].Value = this.txtDescrizionePalmare.Text;
			sqlCommand.Parameters["@p_dbUserId"].Value = this.txtDbUserId.Text;
			sqlCommand.Parameters["@p_dbPsw"].Value = this.txtDbPsw.Text;
			string msg="";
			bool ok = false;
			// Any exception from Open or ExecuteNonQuery is caught and shown, and ok is left
			// false. This includes an unreachable server or a SQL error raised inside the
			// procedure.
			try
			{
				this.m_connessione.Open();
				sqlCommand.ExecuteNonQuery();
				ok = true;
			}
			catch(Exception eX)
			{
				msg = "Errore imprevisto durante l'inserimento dell'Utente.\nErrore: "+eX.Message;
				MessageBox.Show(msg);
			}
			finally
			{
				// Closing in finally keeps this single connection usable if Salva is clicked
				// again.
				m_connessione.Close();
			}

			// A failed call shows two boxes in a row: first the exception text, then this general
			// message.
			if(!ok)
			{
				MessageBox.Show("Problemi con il collegamento al Database!");
				// Returning here skips reading the procedure's outputs, which mean something only
				// after an execution that completed.
				return;
			}

			// se la stored  ha generato errori li mostra
			if((int)sqlCommand.Parameters["@RETURN_VALUE"].Value != 0)
			{
				ok = false;
				// The message shown is whatever text the procedure placed in its output parameter.
				msg = (string)sqlCommand.Parameters["@p_stringaErrore"].Value;
				MessageBox.Show(msg);
			}
			else
			{
				// notifica il successo dell'operazione
				MessageBox.Show("Inserimento del palmare Effettuato con successo!");
			}
			

		}


	}
}
