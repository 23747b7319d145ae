/*
 * Drives PowerPoint from a Windows Forms window through COM interop, with every button acting on
 * one shared PowerPoint application reference that is created on demand and cleared on quit. Most
 * handlers do nothing until that reference exists. They then work only on the first open
 * presentation, at index 1 because the collection is one-based. Added slides go into a drop-down,
 * and the sample handler takes the selected slide and adds shapes with click-started motion
 * effects to it.
 */
namespace PowerPointCs
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using PP = Microsoft.Office.Interop.PowerPoint;
	using Core=Microsoft.Office.Core;

	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btApriPP;
		/// <summary>
		/// Null until the open button runs and set back to null by close; all handlers except the
		/// sample one check it before touching PowerPoint.
		/// </summary>
		private Microsoft.Office.Interop.PowerPoint.Application pp;
		private System.Windows.Forms.Button btChiudiPP;
		private System.Windows.Forms.Button btNuovaPresPP;
		private System.Windows.Forms.Button btSave;
		private System.Windows.Forms.TextBox txtFile;
		/// <summary>
		/// Holds the last slide added or picked by the sample handler, and is only read right after
		/// being assigned.
		/// </summary>
		private Microsoft.Office.Interop.PowerPoint.Slide slide;
		private System.Windows.Forms.Button btSlideNuova;
		private System.Windows.Forms.ComboBox cboSlides;
		private System.Windows.Forms.Button btBG;
		private System.Windows.Forms.Button btRun;

		private System.ComponentModel.Container components = null;

		public Form1()
		{
			InitializeComponent();
		}

		 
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

		#region "Codice generato da Progettazione Windows Form"
		
		private void InitializeComponent()
		{
			this.btApriPP = new System.Windows.Forms.Button();
			this.btChiudiPP = new System.Windows.Forms.Button();
			this.btNuovaPresPP = new System.Windows.Forms.Button();
			this.btSave = new System.Windows.Forms.Button();
			this.txtFile = new System.Windows.Forms.TextBox();
			this.btSlideNuova = new System.Windows.Forms.Button();
			this.cboSlides = new System.Windows.Forms.ComboBox();
			this.btBG = new System.Windows.Forms.Button();
			this.btRun = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btApriPP
			// 
			this.btApriPP.Location = new System.Drawing.Point(8, 8);
			this.btApriPP.Name = "btApriPP";
			this.btApriPP.Size = new System.Drawing.Size(104, 32);
			this.btApriPP.TabIndex = 0;
			this.btApriPP.Text = "Apri Powerpoint";
			this.btApriPP.Click += new System.EventHandler(this.btApriPP_Click);
			// 
			// btChiudiPP
			// 
			this.btChiudiPP.Location = new System.Drawing.Point(120, 8);
			this.btChiudiPP.Name = "btChiudiPP";
			this.btChiudiPP.Size = new System.Drawing.Size(104, 32);
			this.btChiudiPP.TabIndex = 1;
			this.btChiudiPP.Text = "Chiudi Powerpoint";
			this.btChiudiPP.Click += new System.EventHandler(this.btChiudiPP_Click);
			// 
			// btNuovaPresPP
			// 
            this.btNuovaPresPP.Location = new System.Drawing.Point(8, 56);
            this.btNuovaPresPP.Name = "btNuovaPresPP";
            this.btNuovaPresPP.Size = new System.Drawing.Size(104, 32);
            this.btNuovaPresPP.TabIndex = 2;
            this.btNuovaPresPP.Text = "Nuova presentazione";
            this.btNuovaPresPP.Click += new System.EventHandler(this.btNuovaPresPP_Click);
            // 
            // btSave
            // 
            this.btSave.Location = new System.Drawing.Point(232, 8);
            this.btSave.Name = "btSave";
            this.btSave.Size = new System.Drawing.Size(80, 32);
            this.btSave.TabIndex = 3;
            this.btSave.Text = "Salva...";
            this.btSave.Click += new System.EventHandler(this.btSave_Click);
            // 
            // txtFile
            // 
            this.txtFile.Location = new System.Drawing.Point(320, 16);
            this.txtFile.Name = "txtFile";
            this.txtFile.Size = new System.Drawing.Size(160, 20);
            this.txtFile.TabIndex = 4;
            this.txtFile.Text = "c:\\temp\\presentazione.ppt";
            // 
            // btSlideNuova
            // 
            this.btSlideNuova.Location = new System.Drawing.Point(120, 56);
            this.btSlideNuova.Name = "btSlideNuova";
            this.btSlideNuova.Size = new System.Drawing.Size(104, 32);
            this.btSlideNuova.TabIndex = 5;
            this.btSlideNuova.Text = "Aggiungi Slide";
            this.btSlideNuova.Click += new System.EventHandler(this.btSlideNuova_Click);
            // 
            // cboSlides
            // 
            this.cboSlides.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSlides.Location = new System.Drawing.Point(232, 64);
            this.cboSlides.Name = "cboSlides";
            this.cboSlides.Size = new System.Drawing.Size(80, 21);
            this.cboSlides.TabIndex = 6;
            // 
            // btBG
            // 
            this.btBG.Location = new System.Drawing.Point(320, 56);
            this.btBG.Name = "btBG";
            this.btBG.Size = new System.Drawing.Size(80, 32);
            this.btBG.TabIndex = 7;
            this.btBG.Text = "<-Esempio";
            this.btBG.Click += new System.EventHandler(this.btBG_Click);
            // 
            // btRun
            // 
            this.btRun.Location = new System.Drawing.Point(408, 56);
            this.btRun.Name = "btRun";
            this.btRun.Size = new System.Drawing.Size(64, 32);
            this.btRun.TabIndex = 8;
            this.btRun.Text = "Run";
            this.btRun.Click += new System.EventHandler(this.btRun_Click);
            // 
            // Form1
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(488, 102);
            this.Controls.Add(this.btRun);
            this.Controls.Add(this.btBG);
            this.Controls.Add(this.cboSlides);
            this.Controls.Add(this.btSlideNuova);
            this.Controls.Add(this.txtFile);
            this.Controls.Add(this.btSave);
            this.Controls.Add(this.btNuovaPresPP);
            this.Controls.Add(this.btChiudiPP);
            this.Controls.Add(this.btApriPP);
            this.Name = "Form1";
            this.Text = "Powerpoint con C# - by T.Bianchi , RivistaEsempio";
            this.ResumeLayout(false);

		}
		#endregion

		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void btApriPP_Click(object sender, System.EventArgs e)
		{
			// The guard keeps a repeated click from starting another instance while one is held.
			if( pp == null )
			{
				pp = new PP.ApplicationClass(); 
				pp.Activate();
			}
		}

		private void btChiudiPP_Click(object sender, System.EventArgs e)
		{
			if( pp != null )
			{
				pp.Quit();
				// Clearing the reference lets the open button create a new instance later.
				pp = null;
			}
		}

		private void btNuovaPresPP_Click(object sender, System.EventArgs e)
		{
			if( pp != null )
			{	
				// msoTrue opens the new presentation in a visible window.
				pp.Presentations.Add(Core.MsoTriState.msoTrue);
			}
		}

		private void btSave_Click(object sender, System.EventArgs e)
		{
			if( pp != null )
			{
				if( pp.Presentations.Count > 0 )
				{
					// Only the first presentation is saved, to whatever path the text box holds,
					// in the standard presentation format.
					pp.Presentations[1].SaveAs( this.txtFile.Text, PP.PpSaveAsFileType.ppSaveAsPresentation, Core.MsoTriState.msoTrue);
				}
			}
		}

		private void btSlideNuova_Click(object sender, System.EventArgs e)
		{
			if( pp != null && pp.Presentations.Count > 0 )
			{
				int slidecount = pp.Presentations[1].Slides.Count;
				// Index count+1 appends after the last slide; with 3 slides, the new blank slide
				// gets index 4.
				slide = pp.Presentations[1].Slides.Add(slidecount + 1, PP.PpSlideLayout.ppLayoutBlank);
				cboSlides.Items.Add( slide );
				// The selection always returns to the first listed slide, not the one just added.
				cboSlides.SelectedIndex = 0;
			}
		}

		private void btBG_Click(object sender, System.EventArgs e)
		{
			// The cast works because the list holds Slide objects; with nothing selected the
			// handler returns.
			slide = (Microsoft.Office.Interop.PowerPoint.Slide) cboSlides.SelectedItem; 
			if( slide == null ) return;
			// The arguments are left, top, width and height in points, so each shape sits 50
			// further right and 150 further down.
			PP.Shape shape  = slide.Shapes.AddShape( Core.MsoAutoShapeType.msoShapeRectangle, 50, 0, 100, 100);
			PP.Shape shape1 = slide.Shapes.AddShape( Core.MsoAutoShapeType.msoShapeRightTriangle, 100, 150, 100, 100);
			PP.Shape shape2 = slide.Shapes.AddShape( Core.MsoAutoShapeType.msoShapeCube     , 150, 300, 100, 100);

			// An interactive sequence lets effects start on a shape click instead of in the main
			// timeline.
			PP.Sequence sequence = slide.TimeLine.InteractiveSequences.Add( 1);
			shape.TextFrame.TextRange.Text = "Cliccami"; 
			shape1.TextFrame.TextRange.Text = "No, clicca me"; 
			shape2.TextFrame.TextRange.Text = " Io sono un cubo"; 
			sequence.AddEffect( shape, PP.MsoAnimEffect.msoAnimEffectPathStairsDown, PP.MsoAnimateByLevel.msoAnimateLevelNone, PP.MsoAnimTriggerType.msoAnimTriggerOnShapeClick, 1);  
			sequence.AddEffect( shape1, PP.MsoAnimEffect.msoAnimEffectPathHorizontalFigure8 , PP.MsoAnimateByLevel.msoAnimateLevelNone, PP.MsoAnimTriggerType.msoAnimTriggerOnShapeClick, 1);  
			sequence.AddEffect( shape2, PP.MsoAnimEffect.msoAnimEffectPathSwoosh , PP.MsoAnimateByLevel.msoAnimateLevelNone, PP.MsoAnimTriggerType.msoAnimTriggerOnShapeClick, 1);  
		}
		private void btRun_Click(object sender, System.EventArgs e)
		{
			if( pp != null && pp.Presentations.Count > 0 )
				pp.Presentations[1].SlideShowSettings.Run();
		}

	}
}
