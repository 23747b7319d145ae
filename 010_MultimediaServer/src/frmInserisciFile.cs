using System;
using System.Drawing;
using System.Data.SqlClient;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.IO;

namespace MultimediaServer
{
	/// <summary>
	/// Summary description for frmInserisciFile.
	/// </summary>
	public class frmInserisciFile : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblNomeFile;
		private System.Windows.Forms.TextBox txtNomeFile;
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		private System.Windows.Forms.Button btnSalva;
		private System.Windows.Forms.Label lblPathFile;
		private System.Windows.Forms.TextBox txtPathFile;
		private System.Windows.Forms.Button btnBrowseFile;
		private System.Windows.Forms.Label lblTipoFile;
		private System.Windows.Forms.TextBox txtTipoFile;
		private System.Windows.Forms.Button btnAnnulla;

		private SqlConnection m_connessione;


		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmInserisciFile()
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
			this.lblNomeFile = new System.Windows.Forms.Label();
			this.txtNomeFile = new System.Windows.Forms.TextBox();
			this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.btnSalva = new System.Windows.Forms.Button();
			this.lblPathFile = new System.Windows.Forms.Label();
			this.txtPathFile = new System.Windows.Forms.TextBox();
			this.btnBrowseFile = new System.Windows.Forms.Button();
			this.lblTipoFile = new System.Windows.Forms.Label();
			this.txtTipoFile = new System.Windows.Forms.TextBox();
			this.btnAnnulla = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblNomeFile
			// 
			this.lblNomeFile.Location = new System.Drawing.Point(16, 16);
			this.lblNomeFile.Name = "lblNomeFile";
			this.lblNomeFile.Size = new System.Drawing.Size(88, 24);
			this.lblNomeFile.TabIndex = 0;
			this.lblNomeFile.Text = "Nome File";
			// 
			// txtNomeFile
			// 
			this.txtNomeFile.Location = new System.Drawing.Point(120, 16);
			this.txtNomeFile.Name = "txtNomeFile";
			this.txtNomeFile.Size = new System.Drawing.Size(160, 20);
			this.txtNomeFile.TabIndex = 1;
			this.txtNomeFile.Text = "";
			// 
			// btnSalva
			// 
			this.btnSalva.Location = new System.Drawing.Point(232, 152);
			this.btnSalva.Name = "btnSalva";
			this.btnSalva.Size = new System.Drawing.Size(88, 24);
			this.btnSalva.TabIndex = 2;
			this.btnSalva.Text = "Salva";
			this.btnSalva.Click += new System.EventHandler(this.btnSalva_Click);
			// 
			// lblPathFile
			// 
			this.lblPathFile.Location = new System.Drawing.Point(16, 56);
			this.lblPathFile.Name = "lblPathFile";
			this.lblPathFile.Size = new System.Drawing.Size(88, 24);
			this.lblPathFile.TabIndex = 3;
			this.lblPathFile.Text = "Path";
			// 
			// txtPathFile
			// 
			this.txtPathFile.Location = new System.Drawing.Point(120, 56);
			this.txtPathFile.Name = "txtPathFile";
			this.txtPathFile.Size = new System.Drawing.Size(160, 20);
			this.txtPathFile.TabIndex = 4;
			this.txtPathFile.Text = "";
			// 
			// btnBrowseFile
			// 
			this.btnBrowseFile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnBrowseFile.Location = new System.Drawing.Point(288, 56);
			this.btnBrowseFile.Name = "btnBrowseFile";
			this.btnBrowseFile.Size = new System.Drawing.Size(32, 24);
			this.btnBrowseFile.TabIndex = 5;
			this.btnBrowseFile.Text = "...";
			this.btnBrowseFile.Click += new System.EventHandler(this.btnBrowseFile_Click);
			// 
			// lblTipoFile
			// 
			this.lblTipoFile.Location = new System.Drawing.Point(16, 96);
			this.lblTipoFile.Name = "lblTipoFile";
			this.lblTipoFile.Size = new System.Drawing.Size(88, 16);
			this.lblTipoFile.TabIndex = 6;
			this.lblTipoFile.Text = "Tipo File";
			// 
			// txtTipoFile
			// 
			this.txtTipoFile.Location = new System.Drawing.Point(120, 96);
			this.txtTipoFile.Name = "txtTipoFile";
			this.txtTipoFile.Size = new System.Drawing.Size(160, 20);
			this.txtTipoFile.TabIndex = 7;
			this.txtTipoFile.Text = "";
			// 
			// btnAnnulla
			// 
			this.btnAnnulla.Location = new System.Drawing.Point(16, 152);
			this.btnAnnulla.Name = "btnAnnulla";
			this.btnAnnulla.Size = new System.Drawing.Size(75, 24);
			this.btnAnnulla.TabIndex = 8;
			this.btnAnnulla.Text = "Annulla";
			this.btnAnnulla.Click += new System.EventHandler(this.btnAnnulla_Click);
			// 
			// frmInserisciFile
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(336, 190);
			this.Controls.Add(this.btnAnnulla);
			this.Controls.Add(this.txtTipoFile);
			this.Controls.Add(this.lblTipoFile);
			this.Controls.Add(this.btnBrowseFile);
			this.Controls.Add(this.txtPathFile);
			this.Controls.Add(this.lblPathFile);
			this.Controls.Add(this.btnSalva);
			this.Controls.Add(this.txtNomeFile);
			this.Controls.Add(this.lblNomeFile);
			this.Name = "frmInserisciFile";
			this.Text = "Inserisci File";
			this.ResumeLayout(false);

		}
		#endregion

		// converts a file into byte[]
		private static byte[] GetMediaFile(string filePath)
		{
			// Reads the whole file into memory in one call. If the path is missing or unreadable
			// it says why and gives back null.
			FileStream fStream;
			try
			{
				fStream = new FileStream(filePath, FileMode.Open, FileAccess.Read);
			}
			catch(Exception eX)
			{
				MessageBox.Show("Errore imprevisto durante la lettura del File.\nErrore: "+eX.Message);
				return null;
			}
			BinaryReader binReader = new BinaryReader(fStream);
			byte[] mediaArr = binReader.ReadBytes((int)fStream.Length);
			binReader.Close();
			fStream.Close(); 
			return mediaArr;
		}

		/// <summary>
		/// Match on the extension without its dot, in any case: "jpg", "JPG" and "png" count as
		/// images.
		/// </summary>
		private bool isImageFile(string tipoFile)
		{
			bool retValue = false;
			tipoFile = tipoFile.ToLowerInvariant();
			if(tipoFile.CompareTo("gif")==0
				||tipoFile.CompareTo("png")==0
				||tipoFile.CompareTo("jpeg")==0
				||tipoFile.CompareTo("tiff")==0
				||tipoFile.CompareTo("jpg")==0
				||tipoFile.CompareTo("bmp")==0)
				retValue = true;
			return retValue;
		}

		private void btnSalva_Click(object sender, System.EventArgs e)
		{
			this.AddFileSP();
		}


		private void btnBrowseFile_Click(object sender, System.EventArgs e)
		{
			// instanzia il dialog box
			OpenFileDialog file = new OpenFileDialog();
			// imposta le proprietà

			// directory iniziale
			file.InitialDirectory = "c:\\Shared Files";
			// setta i filtri
			file.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"; 
			// imposta il filtro iniziale
			file.FilterIndex = 2;
			// Puts the current directory back after the dialog closes. FilterIndex is 1-based, so
			// 2 opens on "All files".
			file.RestoreDirectory = true;
			// titolo della finestra
			file.Title = "Seleziona il File da inserire nel Database";

			//apre il dialog box
			if(file.ShowDialog() == DialogResult.OK)
			{
				// proc ha successo
				// seleziona il file
				Stream myStream;
				// The stream is opened only to confirm the chosen file can be read, then closed.
				// The path, not the stream, is what gets saved.
				if( (myStream = file.OpenFile()) != null)
				{
					// setta il path del file
					txtPathFile.Text = file.FileName;
					//estrae il nome del file e la sua estensione
					txtTipoFile.Text = Path.GetExtension(file.FileName).TrimStart('.');
					txtNomeFile.Text = Path.GetFileName(file.FileName);
					// chiude lo stream
					myStream.Close();
				}
			}
		}

		private void AddFile()
		{
			// quale tipo di contenuto?
			bool isImage = isImageFile(this.txtTipoFile.Text);
			byte[] bMedia = GetMediaFile(this.txtPathFile.Text);
			if(bMedia == null) return;
			// costruisce la query con parametri
			string paramQuery = "INSERT INTO FILES(NOME_FILE,PATH,TIPO_FILE";
			// se l'oggetto è un immagine salva il campo nella colonna BINARY_CODE_IMG
			if(isImage)
				paramQuery +=",BINARY_CODE_IMG)";
			else
				paramQuery+=",BINARY_CODE_FILE)";
			// completa la query	
			paramQuery+= " VALUES(@nomeFile,@path,@tipoFile,@binaryFile)";					

			// costruisce il comando e gli passa la stringa di connessione al database.
			SqlCommand sqlcmdFile = new SqlCommand(paramQuery, m_connessione);

			//associa i parametri con i valori definiti in fase di designer
			sqlcmdFile.Parameters.Add("@nomeFile", SqlDbType.VarChar,255).Value = this.txtNomeFile.Text;
			sqlcmdFile.Parameters.Add("@path", SqlDbType.VarChar,1000).Value = this.txtPathFile.Text;
			sqlcmdFile.Parameters.Add("@tipoFile", SqlDbType.VarChar,10).Value = this.txtTipoFile.Text;
			if(isImage)
				sqlcmdFile.Parameters.Add("@binaryFile", SqlDbType.Image,bMedia.Length).Value = bMedia;
			else
				sqlcmdFile.Parameters.Add("@binaryFile", SqlDbType.Text,bMedia.Length).Value = bMedia;

			string msg="";
			try
			{
				//apre la conessione
				this.m_connessione.Open();
				// esegue un SqlCommand
				sqlcmdFile.ExecuteNonQuery();
				//notifica il successo dell'operazione
				MessageBox.Show("Inserimento del file Effettuato con successo!");
			}
			catch(Exception ex) 
			{
				msg = "Errore imprevisto durante l'inserimento del file.\nErrore: "+ex.Message;
				System.Windows.Forms.MessageBox.Show(msg);			
			}
			finally
			{
				// chiude la connessione
				this.m_connessione.Close();
			}
			
		}


		private void AddFileSP()
		{
			// quale tipo di contenuto?
			bool isImage = isImageFile(this.txtTipoFile.Text);
			byte[] bMedia = GetMediaFile(this.txtPathFile.Text);
			if(bMedia == null) return;
			string msg="";

			// Componenti che ho in input per la stored procedure: 
			// NOME_FILE,PATH,TIPO_FILE,BINARY_CODE_IMG,BINARY_CODE_FILE
			// stored procedure da eseguire
			SqlCommand sqlCommand = new SqlCommand();
			sqlCommand.CommandText = "dbo.[spNuovoFile]";
			sqlCommand.CommandType = CommandType.StoredProcedure;
			// A non-zero return value means the procedure refused the insert, and its reason comes
			// back in @p_stringaErrore. Both are read only after execution.
			sqlCommand.Parameters.Add( new SqlParameter("@RETURN_VALUE",SqlDbType.Int, 4, ParameterDirection.ReturnValue, false, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Current, null ));
			sqlCommand.Parameters.Add( new SqlParameter("@p_stringaErrore",SqlDbType.VarChar, 255, ParameterDirection.Output, false, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Current, null ));
			sqlCommand.Parameters.Add( new SqlParameter("@p_nomeFile",SqlDbType.VarChar, 255));
			sqlCommand.Parameters.Add( new SqlParameter("@p_path",SqlDbType.VarChar, 1000));
			sqlCommand.Parameters.Add( new SqlParameter("@p_tipoFile",SqlDbType.VarChar, 10));
			sqlCommand.Parameters.Add( new SqlParameter("@p_imageObject",SqlDbType.Image));
			sqlCommand.Parameters.Add( new SqlParameter("@p_textObject",SqlDbType.Text));
			sqlCommand.Parameters.Add( new SqlParameter("@p_isImmagine",SqlDbType.Bit, 1));
			sqlCommand.Connection = m_connessione;
			sqlCommand.Parameters["@p_nomeFile"].Value = this.txtNomeFile.Text;
			sqlCommand.Parameters["@p_path"].Value = this.txtPathFile.Text;
			sqlCommand.Parameters["@p_tipoFile"].Value = this.txtTipoFile.Text;
			if(isImage)
			{
				sqlCommand.Parameters["@p_imageObject"].Value = bMedia;
				sqlCommand.Parameters["@p_textObject"].Value = null;
				sqlCommand.Parameters["@p_isImmagine"].Value = 1;
			}
			else
			{
				sqlCommand.Parameters["@p_imageObject"].Value = null;
				sqlCommand.Parameters["@p_textObject"].Value = System.Text.Encoding.Default.GetString(bMedia);
				sqlCommand.Parameters["@p_isImmagine"].Value = 0;
			}

			bool ok = false;
			try
			{
				this.m_connessione.Open();
				sqlCommand.ExecuteNonQuery();
				ok = true;
			}
			catch(Exception eX)
			{
				msg = "Errore imprevisto durante l'inserimento del File.\nErrore: "+eX.Message;
				MessageBox.Show(msg);
			}
			finally
			{
				m_connessione.Close();
			}

			if(!ok)
				MessageBox.Show("Problemi con il collegamento al Database!");

			// se la stored  ha generato errori li mostra
			try
			{
				// When execution failed the return value is never filled in, so this cast throws.
				// The surrounding try keeps that exception from escaping the click handler.
				if((int)sqlCommand.Parameters["@RETURN_VALUE"].Value != 0)
				{
					ok = false;
					msg = (string)sqlCommand.Parameters["@p_stringaErrore"].Value;
					MessageBox.Show(msg);
				}
				else
					// notifica il successo dell'operazione
					MessageBox.Show("Inserimento del palmare Effettuato con successo!");
			}
			catch(Exception eX)
			{
				MessageBox.Show(eX.ToString());
			}


		}

		private void btnAnnulla_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

	}
}
