/*
 * Lets an operator register a new user and then link a handheld device to that user. Pressing
 * Salva passes the four text boxes, plus a fixed user type of 1, to the stored procedure
 * dbo.[spNuovoUtente]. It uses a connection built once in the constructor and opened only for that
 * call. A return value of 0 stores the new user code from the procedure's output parameter and
 * moves the form to SALVATO; any other value shows the procedure's error text instead. Associa
 * Palmare opens frmNuovoPalmare with that code, but only after a successful save.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;

namespace MultimediaServer
{
	/// <summary>
	/// Summary description for frmNuovoUtente.
	/// </summary>
	public class frmNuovoUtente : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox txtNomeUtente;
		private System.Windows.Forms.Label lblNomeUtente;
		private System.Windows.Forms.TextBox txtCognomeUtente;
		private System.Windows.Forms.Label lblCognomeUtente;
		private System.Windows.Forms.Label lblUserId;
		private System.Windows.Forms.TextBox txtUserId;
		private System.Windows.Forms.Label lblPsw;
		private System.Windows.Forms.TextBox txtPsw;
		private System.Windows.Forms.Button btnSalva;
		private System.Windows.Forms.Button btnAnnulla;
		private System.Windows.Forms.Button btnAssociaPalmare;

		/// <summary>
		/// Starts as NON_SALVATO and becomes SALVATO once the stored procedure has saved the user
		/// (return value 0). It then blocks a second save and enables device linking.
		/// </summary>
		private STATI m_statoForm=STATI.NON_SALVATO;
		public STATI STATOFORM{get{return m_statoForm;}}
		/// <summary>
		/// Holds -1 until a save succeeds; btnAssociaPalmare_Click reads it only in the SALVATO
		/// state, so this form never passes the -1 on.
		/// </summary>
		private int m_codUtente=-1;

		private System.Data.SqlClient.SqlConnection m_connessione;

		private System.ComponentModel.Container components = null;

		public frmNuovoUtente()
		{
			InitializeComponent();
			// The connection string is read once here, so DBSetting must be filled in before this
			// form is constructed; later changes to DBSetting do not reach an open form.
			m_connessione=new SqlConnection(DBSetting.StringaDiConnessione);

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
			this.lblNomeUtente = new System.Windows.Forms.Label();
			this.txtNomeUtente = new System.Windows.Forms.TextBox();
			this.txtCognomeUtente = new System.Windows.Forms.TextBox();
			this.lblCognomeUtente = new System.Windows.Forms.Label();
			this.lblUserId = new System.Windows.Forms.Label();
			this.txtUserId = new System.Windows.Forms.TextBox();
			this.lblPsw = new System.Windows.Forms.Label();
			this.txtPsw = new System.Windows.Forms.TextBox();
			this.btnSalva = new System.Windows.Forms.Button();
			this.btnAnnulla = new System.Windows.Forms.Button();
			this.btnAssociaPalmare = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblNomeUtente
			// 
			this.lblNomeUtente.Location = new System.Drawing.Point(8, 16);
			this.lblNomeUtente.Name = "lblNomeUtente";
			this.lblNomeUtente.Size = new System.Drawing.Size(96, 24);
			this.lblNomeUtente.TabIndex = 0;
			this.lblNomeUtente.Text = "Nome";
			// 
			// txtNomeUtente
			// 
			this.txtNomeUtente.Location = new System.Drawing.Point(128, 16);
			this.txtNomeUtente.Name = "txtNomeUtente";
			this.txtNomeUtente.Size = new System.Drawing.Size(112, 20);
			this.txtNomeUtente.TabIndex = 1;
			this.txtNomeUtente.Text = "";
			// 
			// txtCognomeUtente
			// 
			this.txtCognomeUtente.Location = new System.Drawing.Point(128, 64);
			this.txtCognomeUtente.Name = "txtCognomeUtente";
			this.txtCognomeUtente.Size = new System.Drawing.Size(112, 20);
			this.txtCognomeUtente.TabIndex = 2;
			this.txtCognomeUtente.Text = "";
			// 
			// lblCognomeUtente
			// 
			this.lblCognomeUtente.Location = new System.Drawing.Point(8, 64);
			this.lblCognomeUtente.Name = "lblCognomeUtente";
			this.lblCognomeUtente.Size = new System.Drawing.Size(96, 24);
			this.lblCognomeUtente.TabIndex = 3;
			this.lblCognomeUtente.Text = "Cognome";
			// 
			// lblUserId
			// 
			this.lblUserId.Location = new System.Drawing.Point(8, 104);
			this.lblUserId.Name = "lblUserId";
			this.lblUserId.Size = new System.Drawing.Size(96, 24);
			this.lblUserId.TabIndex = 4;
			this.lblUserId.Text = "User ID";
			// 
			// txtUserId
			// 
			this.txtUserId.Location = new System.Drawing.Point(128, 104);
			this.txtUserId.Name = "txtUserId";
			this.txtUserId.Size = new System.Drawing.Size(112, 20);
			this.txtUserId.TabIndex = 5;
			this.txtUserId.Text = "";
			// 
			// lblPsw
			// 
			this.lblPsw.Location = new System.Drawing.Point(8, 144);
			this.lblPsw.Name = "lblPsw";
			this.lblPsw.Size = new System.Drawing.Size(96, 24);
			this.lblPsw.TabIndex = 6;
			this.lblPsw.Text = "Password";
			// 
			// txtPsw
			// 
			this.txtPsw.Location = new System.Drawing.Point(128, 152);
			this.txtPsw.Name = "txtPsw";
			this.txtPsw.Size = new System.Drawing.Size(112, 20);
			this.txtPsw.TabIndex = 7;
			this.txtPsw.Text = "";
			// 
			// btnSalva
			// 
			this.btnSalva.Location = new System.Drawing.Point(200, 232);
			this.btnSalva.Name = "btnSalva";
			this.btnSalva.Size = new System.Drawing.Size(80, 24);
			this.btnSalva.TabIndex = 8;
			this.btnSalva.Text = "Salva";
			this.btnSalva.Click += new System.EventHandler(this.btnSalva_Click);
			// 
			// btnAnnulla
			// 
			this.btnAnnulla.Location = new System.Drawing.Point(8, 232);
			this.btnAnnulla.Name = "btnAnnulla";
			this.btnAnnulla.Size = new System.Drawing.Size(80, 24);
			this.btnAnnulla.TabIndex = 9;
			this.btnAnnulla.Text = "Annulla";
			this.btnAnnulla.Click += new System.EventHandler(this.btnAnnulla_Click);
			// 
			// btnAssociaPalmare
			// 
			this.btnAssociaPalmare.Location = new System.Drawing.Point(128, 192);
			this.btnAssociaPalmare.Name = "btnAssociaPalmare";
			this.btnAssociaPalmare.Size = new System.Drawing.Size(112, 23);
			this.btnAssociaPalmare.TabIndex = 10;
			this.btnAssociaPalmare.Text = "Associa Palmare";
			this.btnAssociaPalmare.Click += new System.EventHandler(this.btnAssociaPalmare_Click);
			// 
			// frmNuovoUtente
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(288, 278);
			this.Controls.Add(this.btnAssociaPalmare);
			this.Controls.Add(this.btnAnnulla);
			this.Controls.Add(this.btnSalva);
			this.Controls.Add(this.txtPsw);
			this.Controls.Add(this.lblPsw);
			this.Controls.Add(this.txtUserId);
			this.Controls.Add(this.lblUserId);
			this.Controls.Add(this.lblCognomeUtente);
			this.Controls.Add(this.txtCognomeUtente);
			this.Controls.Add(this.txtNomeUtente);
			this.Controls.Add(this.lblNomeUtente);
			this.Name = "frmNuovoUtente";
			this.Text = "Nuovo Utente";
			this.ResumeLayout(false);

		}
		#endregion

		private void btnAnnulla_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btnAssociaPalmare_Click(object sender, System.EventArgs e)
		{
			// Without a saved user there is no code to give frmNuovoPalmare, so the dialog is
			// refused.
			if(this.STATOFORM == STATI.SALVATO)
			{
				frmNuovoPalmare frm=new frmNuovoPalmare();
				frm.CodUtente=m_codUtente;
				// A form shown with ShowDialog is not disposed when it closes, hence the explicit
				// Dispose after the modal call returns.
				frm.ShowDialog();
				frm.Dispose();
				frm=null;
			}
			else
				MessageBox.Show("E' necessario inserire un utente prima di associarvi un palmare!");
		}

		private void btnSalva_Click(object sender, System.EventArgs e)
		{
			// Guards against inserting the same user a second time after a successful save.
			if(m_statoForm==STATI.SALVATO)
				MessageBox.Show("Operazione di registrazione Utente già effettuata");
			else
			{
				//Preparo la stored
				System.Data.SqlClient.SqlCommand comando=new System.Data.SqlClient.SqlCommand();
				comando.CommandText="dbo.[spNuovoUtente]";
				comando.CommandType = System.Data.CommandType.StoredProcedure;

				// Captures the procedure's integer return value, which decides the outcome below:
				// 0 means saved, anything else means @p_stringaErrore holds the message to show.
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4,System.Data.ParameterDirection.ReturnValue,false,((System.Byte)(0)),((System.Byte)(0)), "", System.Data.DataRowVersion.Current, null));
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@p_stringaErrore", System.Data.SqlDbType.NVarChar,255,System.Data.ParameterDirection.Output,false,((System.Byte)(0)),((System.Byte)(0)), "", System.Data.DataRowVersion.Current, null));
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@p_nomeUtente", System.Data.SqlDbType.NVarChar,50));
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@p_cognomeUtente", System.Data.SqlDbType.NVarChar,50));
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@p_userId", System.Data.SqlDbType.NVarChar,20));
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@p_psw", System.Data.SqlDbType.NVarChar,20));
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@p_tipoUtente", System.Data.SqlDbType.SmallInt,2));
				comando.Parameters.Add(new System.Data.SqlClient.SqlParameter("@p_codUtente", System.Data.SqlDbType.Int, 4,System.Data.ParameterDirection.Output,false,((System.Byte)(0)),((System.Byte)(0)), "", System.Data.DataRowVersion.Current, null));

				comando.Connection=m_connessione;

				comando.Parameters["@p_userId"].Value=this.txtUserId.Text;
				comando.Parameters["@p_psw"].Value=this.txtPsw.Text;
				comando.Parameters["@p_cognomeUtente"].Value=this.txtCognomeUtente.Text;
				comando.Parameters["@p_nomeUtente"].Value=this.txtNomeUtente.Text;
				// This form always sends the user type as 1.
				comando.Parameters["@p_tipoUtente"].Value=1;

				//--------

				string msgErrore="";
				bool ok=false;

				try
				{
					// Opening only for this call and closing in finally keeps the connection
					// closed between saves, even when Open or ExecuteNonQuery throws.
					m_connessione.Open();
					comando.ExecuteNonQuery();
					ok=true;
				}
				catch(Exception ex)
				{
					msgErrore="Errore imprevisto durante l'inserimento dell'Utente.\nErrore: "+ex.Message;
					MessageBox.Show(msgErrore);
				}
				finally
				{
					m_connessione.Close();
				}

				// After an exception the user sees two messages, the detailed one from the catch
				// and this generic one, and the output parameters are never read.
				if(!ok)
				{
					MessageBox.Show("Problemi con il collegamento al Database!");
					return;
				}

				//---------

				if((int)comando.Parameters["@RETURN_VALUE"].Value!=0)
				{
					ok=false;
					msgErrore=(string)comando.Parameters["@p_stringaErrore"].Value;
					MessageBox.Show(msgErrore);
				}
				else
				{
					// Read only on a 0 return; on any other return m_codUtente and the state stay
					// unchanged, so Salva can be pressed again after correcting the fields.
					m_codUtente=(int)comando.Parameters["@p_codUtente"].Value;
					m_statoForm=STATI.SALVATO;
					MessageBox.Show("Inserimento del palmare Effettuato con successo!");
				}
			}
		}
		/// <summary>
		/// Nothing in the form sets NON_SALVATO again, so SALVATO is final for a given form
		/// instance.
		/// </summary>
		public enum STATI
		{
			SALVATO,
			NON_SALVATO
		}
	}
}
