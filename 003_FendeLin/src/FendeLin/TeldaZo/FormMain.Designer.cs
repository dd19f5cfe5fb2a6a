namespace FendeLin.TeldaZo;

partial class FormMain
{
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    private Label labelTop;
    private Button buttonEnt;
    private SaveFileDialog saveFileDialog1;
    private Button buttonDefault;
    private Button buttonC;
    private ProgressBar progressBar1;
    private Label labelInf;
    private Button buttonEject;
    private Grid.RaltaLia raltaLia1;
    private Label labelFolder;
    private FolderBrowserDialog folderBrowserDialog1;
    private Button buttonEnv;
    internal Label labelUpdateInf;
    private Button buttonGridC;
    private System.Windows.Forms.Timer timer1;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
        if (disposing && (components != null))
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        components = new System.ComponentModel.Container();
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMain));
        this.labelTop = new System.Windows.Forms.Label();
        this.buttonEnt = new System.Windows.Forms.Button();
        this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
        this.buttonDefault = new System.Windows.Forms.Button();
        this.buttonC = new System.Windows.Forms.Button();
        this.progressBar1 = new System.Windows.Forms.ProgressBar();
        this.labelInf = new System.Windows.Forms.Label();
        this.buttonEject = new System.Windows.Forms.Button();
        this.raltaLia1 = new FendeLin.Grid.RaltaLia();
        this.labelFolder = new System.Windows.Forms.Label();
        this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
        this.buttonEnv = new System.Windows.Forms.Button();
        this.labelUpdateInf = new System.Windows.Forms.Label();
        this.buttonGridC = new System.Windows.Forms.Button();
        this.timer1 = new System.Windows.Forms.Timer(this.components);
        this.SuspendLayout();
        // 
        // labelTop
        // 
        resources.ApplyResources(this.labelTop, "labelTop");
        this.labelTop.Name = "labelTop";
        // 
        // buttonEnt
        // 
        resources.ApplyResources(this.buttonEnt, "buttonEnt");
        this.buttonEnt.Name = "buttonEnt";
        this.buttonEnt.TabStop = false;
        this.buttonEnt.UseVisualStyleBackColor = true;
        this.buttonEnt.Click += new System.EventHandler(this.buttonEnt_Click);
        // 
        // buttonDefault
        // 
        resources.ApplyResources(this.buttonDefault, "buttonDefault");
        this.buttonDefault.Name = "buttonDefault";
        this.buttonDefault.UseVisualStyleBackColor = true;
        // 
        // buttonC
        // 
        resources.ApplyResources(this.buttonC, "buttonC");
        this.buttonC.Name = "buttonC";
        this.buttonC.TabStop = false;
        this.buttonC.UseVisualStyleBackColor = true;
        this.buttonC.Click += new System.EventHandler(this.buttonC_Click);
        // 
        // progressBar1
        // 
        resources.ApplyResources(this.progressBar1, "progressBar1");
        this.progressBar1.Name = "progressBar1";
        // 
        // labelInf
        // 
        this.labelInf.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
        resources.ApplyResources(this.labelInf, "labelInf");
        this.labelInf.Name = "labelInf";
        // 
        // buttonEject
        // 
        resources.ApplyResources(this.buttonEject, "buttonEject");
        this.buttonEject.Name = "buttonEject";
        this.buttonEject.TabStop = false;
        this.buttonEject.UseVisualStyleBackColor = true;
        this.buttonEject.Click += new System.EventHandler(this.buttonEject_Click);
        // 
        // raltaLia1
        // 
        this.raltaLia1.Cols = 3;
        this.raltaLia1.DrawWithScrolling = true;
        this.raltaLia1.FixedCols = 0;
        this.raltaLia1.FixedRows = 0;
        this.raltaLia1.LeftCol = 0;
        resources.ApplyResources(this.raltaLia1, "raltaLia1");
        this.raltaLia1.Name = "raltaLia1";
        this.raltaLia1.Rows = 3;
        this.raltaLia1.TopRow = 0;
        this.raltaLia1.DragDrop += new System.Windows.Forms.DragEventHandler(this.raltaLia1_DragDrop);
        this.raltaLia1.DragEnter += new System.Windows.Forms.DragEventHandler(this.raltaLia1_DragEnter);
        // 
        // labelFolder
        // 
        this.labelFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        resources.ApplyResources(this.labelFolder, "labelFolder");
        this.labelFolder.Name = "labelFolder";
        this.labelFolder.DragDrop += new System.Windows.Forms.DragEventHandler(this.labelSouceFolder_DragDrop);
        this.labelFolder.DragEnter += new System.Windows.Forms.DragEventHandler(this.labelSouceFolder_DragEnter);
        // 
        // buttonEnv
        // 
        resources.ApplyResources(this.buttonEnv, "buttonEnv");
        this.buttonEnv.Name = "buttonEnv";
        this.buttonEnv.TabStop = false;
        this.buttonEnv.UseVisualStyleBackColor = true;
        this.buttonEnv.Click += new System.EventHandler(this.buttonEnv_Click);
        // 
        // labelUpdateInf
        // 
        resources.ApplyResources(this.labelUpdateInf, "labelUpdateInf");
        this.labelUpdateInf.ForeColor = System.Drawing.Color.Blue;
        this.labelUpdateInf.Name = "labelUpdateInf";
        // 
        // buttonGridC
        // 
        resources.ApplyResources(this.buttonGridC, "buttonGridC");
        this.buttonGridC.Name = "buttonGridC";
        this.buttonGridC.UseVisualStyleBackColor = true;
        this.buttonGridC.Click += new System.EventHandler(this.buttonGridC_Click);
        // 
        // timer1
        // 
        this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
        // 
        // FormMain
        // 
        resources.ApplyResources(this, "$this");
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
        this.Controls.Add(this.buttonGridC);
        this.Controls.Add(this.labelUpdateInf);
        this.Controls.Add(this.labelTop);
        this.Controls.Add(this.buttonEnv);
        this.Controls.Add(this.labelFolder);
        this.Controls.Add(this.raltaLia1);
        this.Controls.Add(this.buttonEject);
        this.Controls.Add(this.labelInf);
        this.Controls.Add(this.progressBar1);
        this.Controls.Add(this.buttonDefault);
        this.Controls.Add(this.buttonEnt);
        this.Controls.Add(this.buttonC);
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "FormMain";
        this.Activated += new System.EventHandler(this.FormMain_Activated);
        this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FormMain_FormClosed);
        this.Load += new System.EventHandler(this.F_Main_Load);
        this.Shown += new System.EventHandler(this.AdjustLayout);
        this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormMain_KeyDown);
        this.Resize += new System.EventHandler(this.AdjustLayout);
        this.ResumeLayout(false);
        this.PerformLayout();
    }

    #endregion
}
