/*
 * Collects folders into a one-column grid and turns each one into an ISO, ZIP or 7z archive,
 * chosen by the archive type in ClassTeldaZo.C_Ks102. Folders arrive from startup arguments or by
 * drag-drop, and RaltaLiaAddDataFromArrey checks and appends them. From there, buttonEnt leads to
 * MakeByButtonEnt, where the user picks the destination. In direct-create mode, timer1 leads
 * instead to MakeByDragDrop, which puts each archive beside its source. Both store each row's
 * destination with set_Data and then start MakeIso1, MakeIso2 or MakeZip. Those read the source
 * back with get_ValueString and the destination with get_Data, build the rows one at a time off
 * the UI thread, colour each row by its result, and finally return the form to idle. Window bounds
 * are saved when the form closes, and an update can be started at that point.
 */
namespace FendeLin.TeldaZo;

internal partial class FormMain : Form
{
    /// <summary>
    /// Paths handed to the form before it loads; null means there are none. F_Main_Load adds them
    /// to the grid after the window has been shown.
    /// </summary>
    internal string[] StrArgs = null;
    /// <summary>
    /// Keeps the ShowProgress2 polling loop alive. MakeIso2 sets it before starting the loop, and
    /// ResetForNextDrop clears it, which lets the loop end.
    /// </summary>
    bool _isMakeIso2;

    CancellationTokenSource cancellationTokenSource; // Cancel(for make iso1)

    /// <summary>
    /// Two sizes for the Eject button. SetButtonEjectSize uses the small one while buttonEnt is
    /// enabled or buttonC is visible, so those buttons have room on the bottom row. Otherwise Eject
    /// takes the wide one.
    /// </summary>
    private Size buttonEjectLsize = new(323, 46);
    private Size buttonEjectSsize = new(195, 46);

    /// <summary>
    /// Only the designer controls are built here; all state and layout setup waits for the Load
    /// event.
    /// </summary>
    internal FormMain()
    {
        InitializeComponent();
    }

    //------------------------------ private

    private void F_Main_Load(object sender, EventArgs e)
    {
        // Lets FormMain_KeyDown see Ctrl+Shift+Q even when another control has focus.
        KeyPreview = true;

        // For Update ------------------------------
        ClassTeldaZo.C_Theme = new ClassTheme();
        // Update information is fetched only when automatic updates are on and the last check is
        // old enough. In a normal run, a last check on day 10 allows a new check from day 14 (10 +
        // 4). In debug mode the offset is 0, so every launch on or after the last check day
        // fetches it.
        if (ClassTeldaZo.C_Ks102.AutomaticUpdates)
        {
            if (ClassTeldaZo.Is_in_debug_mode)
            {
                if (ClassTeldaZo.C_Ks102.LastUpdateCheck.AddDays(0) <= DateTime.Today) // For testing
                {
                    KsUpdate.ExecDownloadInf();
                }
            }
            else
            {
                if (ClassTeldaZo.C_Ks102.LastUpdateCheck.AddDays(4) <= DateTime.Today)
                {
                    KsUpdate.ExecDownloadInf();
                }
            }
        }

        // The default button is moved off-screen and made active. The handlers keep sending focus
        // back to it, so no visible button keeps the focus rectangle or reacts to Enter.
        buttonDefault.Top = -100;
        ActiveControl = buttonDefault;

        Text = ClassTeldaZo.AppFullName;
        // Restores the bounds that FormMain_FormClosed saved.
        Top = ClassTeldaZo.C_Ks102.MainTop;
        Left = ClassTeldaZo.C_Ks102.MainLeft;
        Height = ClassTeldaZo.C_Ks102.MainHeight;
        Width = ClassTeldaZo.C_Ks102.MainWidth;
        // timer1 acts as a one-shot delay. A drop in direct-create mode starts it, and its first
        // tick stops it before calling MakeByDragDrop.
        timer1.Interval = 10; // 10 ms
        timer1.Enabled = false;

        // The grid has to be set up before SetTheme, because SetTheme writes the grid's default
        // cell colours.
        IniRaltaLia1();
        SetTheme();
        labelUpdateInf.Visible = false;

        labelFolder.Visible = true;
        labelFolder.AllowDrop = true;
        progressBar1.Maximum = 100;
        progressBar1.Visible = false;
        labelInf.Visible = false;
        buttonC.Visible = false;
        buttonC.Size = buttonEnt.Size;

        // In direct-create mode a drop starts the work by itself, so both the clear button and the
        // create button are hidden. buttonEnt's visibility always mirrors whether it is enabled.
        buttonGridC.Visible = !ClassTeldaZo.C_Ks102.IsDirectCreate;
        buttonEnt.Enabled = buttonGridC.Visible;
        buttonEnt.Visible = buttonEnt.Enabled;
        buttonGridC.Width = buttonEnt.Width;

        // Runs after buttonEnt.Enabled and buttonC.Visible are set, because the Eject size is
        // chosen from those two values.
        SetButtonEjectSize();
        // Japanese cultures get a 12-point Eject font; every other culture gets 14.25 points (10.5
        // + 3.75).
        if (ClassTeldaZo.C_Ks102.ThisCulture.StartsWith("ja"))
        {
            buttonEject.Font = new Font(buttonEject.Font.Name, 12);
        }
        else
        {
            buttonEject.Font = new Font(buttonEject.Font.Name, 10.5f + 3.75f);
        }

        buttonDefault.Focus();

        // Showing and pumping messages here paints the window before the 7-Zip check and any
        // startup job, either of which can open dialogs.
        Show();
        Application.DoEvents();

        // ---------------------- This program can only be made with ISO1 or 7z. ----------------------
        ClassTeldaZo.Check7ZipExist();

        Application.DoEvents();

        // Startup paths count only if RaltaLiaAddDataFromArrey accepts the whole set. If one is
        // rejected, nothing is added and the label stays visible.
        if (StrArgs != null && RaltaLiaAddDataFromArrey(StrArgs))
        {
            // As after a drop, the label gives way to the grid so its rows show their progress.
            labelFolder.Visible = false;
            if (ClassTeldaZo.C_Ks102.IsDirectCreate) // Make a Iso. (The message is also displayed.)
            {
                MakeByDragDrop();
            }
            else
            {
                // Without direct create, more folders can be dropped onto the grid before the user
                // presses the create button.
                raltaLia1.AllowDrop = true;
            }
        }
    }

    /// <summary>
    /// Sets up the grid as a single non-focusable column of one-line text rows. It starts empty,
    /// and an empty grid means no folder has been chosen yet.
    /// </summary>
    private void IniRaltaLia1()
    {
        // Initial height of 5 rows of 20 px plus 1 px, giving 101 px. AdjustLayout replaces it with
        // Height − 160 once the form is shown.
        raltaLia1.Height = 20 * 5 + 1;

        // If it's too small, it blinks. (Inconvenient when controlling)
        raltaLia1.User.Scrolling = FendeLin.Grid.ScrollMethods.Vertical;
        // Cells can be edited only by double-click; the context menu, the tips and focus movement
        // are all switched off.
        raltaLia1.User.EnterEditableMethod = FendeLin.Grid.EnterEditableMethods.EnterEditableByDoubleClick;
        raltaLia1.User.UseContextMenu = false;
        raltaLia1.Mouse.ScrollBarTipVisible = false;
        raltaLia1.Mouse.SizeAdjusterTipVisible = false;
        raltaLia1.Focusing.MovingDirectionOfFocus = FendeLin.Grid.MovingDirectionFocus.none;

        // The make methods divide the grid height by this 24 px cell height to decide how many
        // rows fit when they scroll the current row into view.
        raltaLia1.DefaultCell.Height = 24;
        raltaLia1.DefaultCell.Resizing = FendeLin.Grid.ResizingMethods.Rows;
        raltaLia1.DefaultCell.CanFocus = false;
        raltaLia1.DefaultCell.TextStyle.Alignment = FendeLin.Grid.StringAlignmentHV.NearNear;
        // EllipsisPath trims long paths in the middle, so both the drive and the last folder name
        // stay visible.
        raltaLia1.DefaultCell.TextStyle.StringTrimming = StringTrimming.EllipsisPath;
        raltaLia1.DefaultCell.MultiLine = false;
        raltaLia1.DefaultCell.TextStyle.FontSize = 12;
        raltaLia1.Rows = 0;
        raltaLia1.Cols = 1;
        raltaLia1.FixedRows = 0;
        raltaLia1.DefaultCell.AllFrameStyle.Width = 0;
    }

    /// <summary>
    /// In direct-create mode this button is disabled and hidden anyway, and the guard also ignores
    /// the click here.
    /// </summary>
    private void buttonEnt_Click(object sender, EventArgs e)
    {
        buttonDefault.Focus();

        if (ClassTeldaZo.C_Ks102.IsDirectCreate)
        {
            return;
        }

        MakeByButtonEnt();
    }

    /// <summary>
    /// Asks for the destination and starts the job. A single row gets a save dialog with a
    /// suggested file name. Several rows get a folder dialog, and each destination is built from
    /// that folder plus the last element of the row's source. Only the several-row path checks for
    /// existing files here.
    /// </summary>
    private void MakeByButtonEnt()
    {
        bool isOverWrite = false;

        buttonDefault.Focus();

        // An empty grid only shows a warning and returns; no dialog or job follows.
        if (raltaLia1.Rows == 0)
        {
            FormInf.ShowDialog(Properties.Resources.Please_select_the_folder, MessageBoxIcon.Warning, 1500);
            raltaLia1.AllowDrop = false;
            return;
        }

        // Only the first row is used here, and only to choose the folder the dialog opens in.
        DirectoryInfo dir1 = new(raltaLia1.Values.get_ValueString(0, 0));

        if (raltaLia1.Rows == 1)
        {
            // The extension follows the archive type: Iso gives .iso; Zip, Zip_7 and EncZip_7 give
            // .zip; every other type gives .7z. For example, C:\Data\Photos with Zip suggests
            // Photos.zip, and the dialog opens in C:\Data.
            if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Iso)
            {
                saveFileDialog1.FileName = Path.GetFileName(raltaLia1.Values.get_ValueString(0, 0)) + ".iso";
                saveFileDialog1.Filter = "iso files (*.iso)|*.iso|All files (*.*)|*.*";
            }
            else if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Zip ||
                     ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Zip_7 ||
                     ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.EncZip_7)
            {
                saveFileDialog1.FileName = Path.GetFileName(raltaLia1.Values.get_ValueString(0, 0)) + ".zip";
                saveFileDialog1.Filter = "zip files (*.zip)|*.zip|All files (*.*)|*.*";
            }
            else
            {
                saveFileDialog1.FileName = Path.GetFileName(raltaLia1.Values.get_ValueString(0, 0)) + ".7z";
                saveFileDialog1.Filter = "7z files (*.7z)|*.7z|All files (*.*)|*.*";
            }

            saveFileDialog1.Title = Properties.Resources.Set_the_file_name;
            saveFileDialog1.InitialDirectory = dir1.Parent?.FullName ?? dir1.FullName; // a drive root has no parent
            saveFileDialog1.FilterIndex = 1;

            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                // The chosen file becomes the row's destination data. The source is still read
                // from the row's value string when the job runs.
                raltaLia1.Values.set_Data(0, 0, saveFileDialog1.FileName);

                if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Iso)
                {
                    // UseMakeIso2 picks the ISO engine. buttonC_Click reads the same setting to
                    // choose the matching cancel path.
                    if (ClassTeldaZo.C_Ks102.UseMakeIso2)
                    {
                        MakeIso2();
                    }
                    else
                    {
                        MakeIso1();
                    }
                }
                else if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.EncZip_7 ||
                         ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Enc7z)
                {
                    // A null or empty key from the password form counts as cancellation, and no
                    // job starts.
                    FormPwdInput f1 = new();
                    f1.ShowDialog();
                    if (string.IsNullOrEmpty(f1.StrKey))
                    {
                        FormInf.ShowDialog(Properties.Resources.Canceled_by_the_user, MessageBoxIcon.Warning, 1500);
                        saveFileDialog1.FileName = string.Empty;
                        return;
                    }

                    // MakeZip is async void and returns at its first await. The lines after this
                    // call run while the archive is still being built, and the password has
                    // already been handed over by then.
                    MakeZip(f1.StrKey);
                    f1.Dispose();
                }
                else
                {
                    MakeZip(string.Empty);
                }

                // New drops onto the grid stop while the job runs. The make methods show
                // labelFolder again when they finish, and it still accepts drops.
                raltaLia1.AllowDrop = false;
            }
            saveFileDialog1.FileName = string.Empty;
        }
        else
        {
            // The folder dialog opens in the parent of the first source, or in the source itself
            // when that is a drive root.
            folderBrowserDialog1.InitialDirectory = dir1.Parent?.FullName ?? dir1.FullName; // a drive root has no parent
            if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
            {
                string destFilePath;

                if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Iso)
                {
                    // For each row, the destination is the chosen folder plus the source's last
                    // path element, passed through AddExtension with .iso. For example, a selected
                    // folder D:\Out and a row C:\A\Photos build D:\Out\Photos before the extension
                    // is applied.
                    for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
                    {
                        destFilePath = folderBrowserDialog1.SelectedPath;
                        destFilePath = KsFunc.AddDirectorySeparatorChar(destFilePath);
                        destFilePath += Path.GetFileName(raltaLia1.Values.get_ValueString(i1, 0));
                        destFilePath = ClassTeldaZo.AddExtension(destFilePath, ".iso");

                        // A single existing destination is enough to set the flag, and one prompt
                        // below then covers all rows.
                        if (File.Exists(destFilePath))
                        {
                            isOverWrite = true;
                        }

                        raltaLia1.Values.set_Data(i1, 0, destFilePath);
                    }
                }
                else if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Zip ||
                         ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Zip_7 ||
                         ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.EncZip_7)
                {
                    for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
                    {
                        destFilePath = folderBrowserDialog1.SelectedPath;
                        destFilePath = KsFunc.AddDirectorySeparatorChar(destFilePath);
                        destFilePath += Path.GetFileName(raltaLia1.Values.get_ValueString(i1, 0));
                        destFilePath = ClassTeldaZo.AddExtension(destFilePath, ".zip");

                        if (File.Exists(destFilePath))
                        {
                            isOverWrite = true;
                        }

                        raltaLia1.Values.set_Data(i1, 0, destFilePath);
                    }
                }
                else
                {
                    for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
                    {
                        destFilePath = folderBrowserDialog1.SelectedPath;
                        destFilePath = KsFunc.AddDirectorySeparatorChar(destFilePath);
                        destFilePath += Path.GetFileName(raltaLia1.Values.get_ValueString(i1, 0));
                        destFilePath = ClassTeldaZo.AddExtension(destFilePath, ".7z");

                        if (File.Exists(destFilePath))
                        {
                            isOverWrite = true;
                        }

                        raltaLia1.Values.set_Data(i1, 0, destFilePath);
                    }
                }

                // Answering No cancels the whole batch. The rows keep the destination data already
                // written into them.
                if (isOverWrite)
                {
                    if (MsgBox.ShowDialog(Properties.Resources.Do_you_want_to_overwrite1 + "\r\n" + Properties.Resources.Do_you_want_to_overwrite2,
                                        "TeldaZo", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.No)
                    {
                        FormInf.ShowDialog(Properties.Resources.The_process_has_been_cancelled, MessageBoxIcon.Warning, 1500);
                        return;
                    }
                }

                if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Iso)
                {
                    if (ClassTeldaZo.C_Ks102.UseMakeIso2)
                    {
                        MakeIso2();
                    }
                    else
                    {
                        MakeIso1();
                    }
                }
                else if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.EncZip_7 ||
                         ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Enc7z)
                {
                    FormPwdInput f1 = new();
                    f1.ShowDialog();
                    if (string.IsNullOrEmpty(f1.StrKey))
                    {
                        FormInf.ShowDialog(Properties.Resources.Canceled_by_the_user, MessageBoxIcon.Warning, 1500);
                        folderBrowserDialog1.SelectedPath = string.Empty;
                        return;
                    }

                    MakeZip(f1.StrKey);
                    f1.Dispose();
                }
                else
                {
                    MakeZip(string.Empty);
                }

                raltaLia1.AllowDrop = false;
            }
            folderBrowserDialog1.SelectedPath = string.Empty;
        }

        buttonEnv.Enabled = true;
    }

    // ---------------------------------------------------------------------------------
    private void MakeByDragDrop()
    {
        string destFilePath;
        bool isOverWrite = false;

        buttonDefault.Focus();

        // No Make method runs on the early returns below, so each calls ResetForNextDrop itself, as
        // the Make methods' finally blocks do.
        if (raltaLia1.Rows == 0)
        {
            FormInf.ShowDialog(Properties.Resources.Please_select_the_folder, MessageBoxIcon.Warning, 1500);
            ResetForNextDrop();
            FormInf.ShowDialog(Properties.Resources.Canceled_by_the_user, MessageBoxIcon.Warning, 1500);
            return;
        }

        // ---------------------------
        if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Iso)
        {
            for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
            {
                // The source comes from the row's value string, and the new destination is stored
                // as the row's data; the loop never changes the value string.
                destFilePath = ClassTeldaZo.AddExtension(raltaLia1.Values.get_ValueString(i1, 0), ".iso");
                if (File.Exists(destFilePath))
                {
                    isOverWrite = true;
                }
                raltaLia1.Values.set_Data(i1, 0, destFilePath);
            }
        }
        else if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Zip ||
                        ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Zip_7 ||
                        ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.EncZip_7)
        {
            for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
            {
                destFilePath = ClassTeldaZo.AddExtension(raltaLia1.Values.get_ValueString(i1, 0), ".zip");
                if (File.Exists(destFilePath))
                {
                    isOverWrite = true;
                }
                raltaLia1.Values.set_Data(i1, 0, destFilePath);
            }
        }
        else
        {
            for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
            {
                destFilePath = ClassTeldaZo.AddExtension(raltaLia1.Values.get_ValueString(i1, 0), ".7z");
                if (File.Exists(destFilePath))
                {
                    isOverWrite = true;
                }
                raltaLia1.Values.set_Data(i1, 0, destFilePath);
            }
        }

        // A No answer clears the grid first, so the form is ready for the next drop before the
        // notice appears.
        if (isOverWrite)
        {
            if (MsgBox.ShowDialog(Properties.Resources.Do_you_want_to_overwrite1 + "\r\n" + Properties.Resources.Do_you_want_to_overwrite2,
                                "TeldaZo", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.No)
            {
                ResetForNextDrop();
                FormInf.ShowDialog(Properties.Resources.The_process_has_been_cancelled, MessageBoxIcon.Warning, 1500);
                return;
            }
        }

        if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Iso)
        {
            if (ClassTeldaZo.C_Ks102.UseMakeIso2)
            {
                MakeIso2();
            }
            else
            {
                MakeIso1();
            }
        }
        else if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.EncZip_7 ||
                    ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Enc7z)
        {
            FormPwdInput f1 = new();
            f1.ShowDialog();
            if (string.IsNullOrEmpty(f1.StrKey))
            {
                // An empty password counts as cancellation; no job is started.
                ResetForNextDrop();
                FormInf.ShowDialog(Properties.Resources.Canceled_by_the_user, MessageBoxIcon.Warning, 1500);
                return;
            }

            MakeZip(f1.StrKey);
            f1.Dispose();
        }
        else
        {
            MakeZip(string.Empty);
        }
    }

    /// <summary>
    /// Returns the form to its idle state: empty grid, drop label shown, create and clear buttons
    /// restored, Cancel hidden. Clearing _isMakeIso2 ends the ShowProgress2 loop after its current
    /// pass.
    /// </summary>
    private void ResetForNextDrop()
    {
        buttonEnt.Visible = buttonEnt.Enabled;
        buttonC.Visible = false;
        // Comes after buttonC is hidden, because the Eject size depends on buttonC.Visible.
        SetButtonEjectSize();
        labelFolder.Visible = true;
        labelInf.Visible = false;
        progressBar1.Visible = false;
        buttonGridC.Visible = !ClassTeldaZo.C_Ks102.IsDirectCreate;
        raltaLia1.Rows = 0;
        raltaLia1.Draw();
        _isMakeIso2 = false;
    }

    /// <summary>
    /// Builds one ISO per row with KsIso.MakeIsoFile. Each build is awaited on the thread pool, so
    /// the UI keeps running and buttonC can cancel. Per-row failures are collected and reported
    /// together. A cancel ends the batch, and the rows after it are skipped.
    /// </summary>
    private async void MakeIso1()
    {
        buttonDefault.Focus();
        buttonEnt.Visible = false;
        buttonC.Visible = true;
        SetButtonEjectSize();
        labelInf_Visible(Properties.Resources.Now_Loading);
        progressBar1.Value = 0;
        progressBar1.Visible = true;

        bool isCanceled = false;
        bool isFailed;
        string message = string.Empty;

        // -----
        ClassTeldaZo.C_KsIso = new KsIso();
        string strResult, volumeName, srcPath, destFile;
        Progress<int> progress;

        try
        {
            for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
            {
                isFailed = false;
                labelInf_Visible(Properties.Resources.Now_Loading);

                // ---------------------
                // Adjusts rows to be displayed.
                int vRows = (raltaLia1.Height / raltaLia1.DefaultCell.Height);
                int topRow = i1 - vRows + 1;
                raltaLia1.TopRow = topRow < 0 ? 0 : topRow;

                // Row colours: yellow while building, cyan when it succeeded, red when it failed.
                raltaLia1.get_Cell(i1, 0).BackColor = Color.Yellow;
                raltaLia1.Draw();

                // ----------------------------------
                cancellationTokenSource = new();
                CancellationToken cancellationToken = cancellationTokenSource.Token;

                // A Progress<int> made on the UI thread posts each report back to that thread, so
                // ShowProgress can safely touch the progress bar.
                progress = new(ShowProgress);

                //source, dest are Directory Full name
                srcPath = raltaLia1.Values.get_ValueString(i1, 0);
                destFile = raltaLia1.Values.get_Data(i1, 0);

                volumeName = ClassTeldaZo.MakeVolumeNameFromSrcPath(srcPath);

                strResult = await Task.Run(() => ClassTeldaZo.C_KsIso.MakeIsoFile(destFile, volumeName, srcPath, progress, cancellationToken));

                // The result string is classified by its prefix. "Complete" means success. The
                // known failures add a line to the summary and let the batch continue. Any other
                // text is logged and shown at once, and the row is marked failed.
                if (!strResult.StartsWith("Complete"))
                {
                    if (strResult.StartsWith("Canceled by the user"))
                    {
                        isCanceled = true;
                        break;
                    }
                    else if (strResult.StartsWith("Directory(File) does not exist"))
                    {
                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }

                        message += volumeName + ": " + Properties.Resources.The_folder_is_invalid;
                        isFailed = true;
                    }
                    else if (strResult.StartsWith("The process cannot access the file"))
                    {
                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }

                        message += volumeName + ": " + Properties.Resources.The_Iso_file_is_being_used_by_another_process;
                        isFailed = true;
                    }
                    else if (strResult.StartsWith("Access to the path"))
                    {
                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }

                        message += volumeName + ": " + Properties.Resources.Cannot_create_a_file_that_directory;
                        isFailed = true;
                    }
                    else
                    {
                        ClassTeldaZo.C_KsLog.WriteLog(strResult);
                        MsgBox.ShowDialog(strResult, ClassTeldaZo.AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        isFailed = true;
                    }
                }

                if (isFailed)
                {
                    raltaLia1.get_Cell(i1, 0).BackColor = Color.Red;
                    raltaLia1.Draw();
                }
                else
                {
                    raltaLia1.get_Cell(i1, 0).BackColor = Color.Cyan;
                    raltaLia1.Draw();
                }
            }

            // The collected failures are shown first, then the cancel notice. The success notice
            // appears only when neither of those happened.
            if (!string.IsNullOrEmpty(message))
            {
                MsgBox.ShowDialog(message, ClassTeldaZo.AppFullName, MessageBoxIcon.Warning);
            }

            if (isCanceled)
            {
                FormInf.ShowDialog(Properties.Resources.Canceled_by_the_user, MessageBoxIcon.Information, 1500);
            }

            if (isCanceled == false && string.IsNullOrEmpty(message))
            {
                FormInf.ShowDialog(Properties.Resources.The_process_was_successful, MessageBoxIcon.Information, 1500);
            }
        }
        catch (Exception e1)
        {
            ClassTeldaZo.C_KsLog.WriteLog(e1);
            MsgBox.ShowDialog(e1.Message, ClassTeldaZo.AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Stop);
        }
        finally
        {
            // Repeats the steps of ResetForNextDrop inline; _isMakeIso2 is not set on this path.
            buttonEnt.Visible = buttonEnt.Enabled;
            buttonC.Visible = false;
            SetButtonEjectSize();
            labelFolder.Visible = true;
            labelInf.Visible = false;
            progressBar1.Visible = false;
            buttonGridC.Visible = !ClassTeldaZo.C_Ks102.IsDirectCreate;
            raltaLia1.Rows = 0;
            raltaLia1.Draw();
            // Each finished batch checks again for update information and shows the notice label
            // if there is any.
            labelUpdateInf.Visible = KsUpdate.CheckUpdateInf();
            Application.DoEvents();
        }
    }

    /// <summary>
    /// Builds the ISOs with KsIso.MakeIsoFile2, which is given the name of the memory-mapped area
    /// made by CreateKsMmf. The form writes into C_KsMmfDown and reads from C_KsMmfUp.
    /// ShowProgress2 reads percentages from C_KsMmfUp, CancelMakeIso2 writes "Cancel" into
    /// C_KsMmfDown, and the text in C_KsMmfUp is logged when a result is not recognised.
    /// </summary>
    private async void MakeIso2()
    {
        // This must be set before the poller starts. Its do-while checks the flag after the first
        // pass and would otherwise stop at once.
        _isMakeIso2 = true;

        buttonDefault.Focus();
        buttonEnt.Visible = false;
        buttonC.Visible = true;
        SetButtonEjectSize();
        labelInf_Visible(Properties.Resources.Now_Loading);
        progressBar1.Value = 0;
        progressBar1.Visible = true;

        bool isCanceled = false;
        bool isFailed;
        string message = string.Empty;

        // -----
        string strResult, volumeName, srcPath, destFile, mapName;
        ClassTeldaZo.C_KsIso = new KsIso();
        mapName = ClassTeldaZo.C_KsIso.CreateKsMmf();

        // The poller is not awaited. It keeps running on the thread pool until ResetForNextDrop
        // clears the flag.
        Task.Run(() => ShowProgress2());

        try
        {
            for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
            {
                isFailed = false;
                labelInf_Visible(Properties.Resources.Now_Loading);

                // ---------------------
                // Adjusts rows to be displayed.
                int vRows = (raltaLia1.Height / raltaLia1.DefaultCell.Height);
                int topRow = i1 - vRows + 1;
                raltaLia1.TopRow = topRow < 0 ? 0 : topRow;

                raltaLia1.get_Cell(i1, 0).BackColor = Color.Yellow;
                raltaLia1.Draw();

                // Both channels are emptied before each row, so an old "Cancel" or percentage does
                // not carry over into the next build.
                ClassTeldaZo.C_KsIso.C_KsMmfDown.Write(string.Empty);
                ClassTeldaZo.C_KsIso.C_KsMmfUp.Write(string.Empty);
                Application.DoEvents();

                //source, dest are Directory Full name
                srcPath = raltaLia1.Values.get_ValueString(i1, 0);
                destFile = raltaLia1.Values.get_Data(i1, 0);

                volumeName = ClassTeldaZo.MakeVolumeNameFromSrcPath(srcPath);

                strResult = await Task.Run(() => ClassTeldaZo.C_KsIso.MakeIsoFile2(destFile, volumeName, srcPath, mapName));

                // isCanceled  Cancel,  message  Gives an error message if it is not null. Both can occur at the same time.
                if (!strResult.StartsWith("Complete"))
                {
                    if (strResult.StartsWith("Canceled by user"))
                    {
                        isCanceled = true;
                        break;
                    }
                    else if (strResult.StartsWith("Directory(File) does not exist"))
                    {
                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }
                        message += volumeName + ": " + Properties.Resources.The_folder_is_invalid;

                        isFailed = true;
                    }
                    else if (strResult.StartsWith("Failed because Marshal.ReadInt32(pcbRead)"))
                    {
                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }
                        message += volumeName + ": " + Properties.Resources.The_Iso_file_is_being_used_by_another_process;

                        isFailed = true;
                    }
                    else if (strResult.StartsWith("The process cannot access the file"))
                    {
                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }
                        message += volumeName + ": " + Properties.Resources.The_Iso_file_is_being_used_by_another_process;

                        isFailed = true;
                    }
                    else
                    {
                        ClassTeldaZo.C_KsLog.WriteLog(ClassTeldaZo.C_KsIso.C_KsMmfUp.Read());

                        // NUL characters are stripped before the text goes into the message box
                        // and the summary.
                        strResult = strResult.Replace("\0", "");

                        MsgBox.ShowDialog(strResult, ClassTeldaZo.AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Stop);

                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }

                        // Unrecognised errors appear twice: once at once in a message box, and
                        // again in the summary at the end.
                        message += volumeName + ": " + strResult;
                        isFailed = true;
                    }
                }

                if (isFailed)
                {
                    raltaLia1.get_Cell(i1, 0).BackColor = Color.Red;
                    raltaLia1.Draw();
                }
                else
                {
                    raltaLia1.get_Cell(i1, 0).BackColor = Color.Cyan;
                    raltaLia1.Draw();
                }
            }

            if (!string.IsNullOrEmpty(message))
            {
                MsgBox.ShowDialog(message, ClassTeldaZo.AppFullName, MessageBoxIcon.Warning);
            }

            if (isCanceled)
            {
                FormInf.ShowDialog(Properties.Resources.Canceled_by_the_user, MessageBoxIcon.Information, 1500);
            }

            if (isCanceled == false && string.IsNullOrEmpty(message))
            {
                FormInf.ShowDialog(Properties.Resources.The_process_was_successful, MessageBoxIcon.Information, 1500);
            }
        }
        catch (Exception e1)
        {
            ClassTeldaZo.C_KsLog.WriteLog(e1);
            MsgBox.ShowDialog(e1.Message, ClassTeldaZo.AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Stop);
        }
        finally
        {
            // ResetForNextDrop also clears _isMakeIso2, which stops the poller.
            ResetForNextDrop();
            labelUpdateInf.Visible = KsUpdate.CheckUpdateInf();
            Application.DoEvents();
        }
    }

    /// <summary>
    /// Delegate type used to marshal ProgressSub onto the UI thread.
    /// </summary>
    private delegate void delegateProgressSub();

    /// <summary>
    /// Runs on a thread-pool thread. Every 100 ms it calls ProgressSub through Invoke, which waits
    /// until the UI thread has run it, and it stops once _isMakeIso2 is false.
    /// </summary>
    public void ShowProgress2()
    {
        do
        {
            Thread.Sleep(100);
            Invoke(new delegateProgressSub(ProgressSub));
        }
        while (_isMakeIso2);
    }

    private void ProgressSub()
    {
        // Only text that parses as a whole number moves the bar; empty or other text leaves it
        // unchanged. For example, "42" sets the bar to 42.
        int percent = 0;
        if (int.TryParse(ClassTeldaZo.C_KsIso.C_KsMmfUp.Read(), out percent))
        {
            ShowProgress(percent);
        }
    }

    /// <summary>
    /// Builds one archive per row. The Zip type uses KsIso.MakeZip. Every other type goes to
    /// MakeZip2 together with the 7-Zip path and the password, which is empty for unencrypted
    /// types. A failed row clears isSuccess, which suppresses the final success notice.
    /// </summary>
    private async void MakeZip(string pwd)
    {
        buttonDefault.Focus();
        buttonEnt.Visible = false;
        // Cancel stays hidden: only the ISO jobs take a cancellation, and a ZIP or 7z job runs to its end.
        buttonC.Visible = false;
        SetButtonEjectSize();
        SetButtonEjectSize();
        progressBar1.Value = 0;
        progressBar1.Visible = false;

        bool isSuccess = true;
        bool isFailed;
        string message = string.Empty;

        // -----
        ClassTeldaZo.C_KsIso = new KsIso();
        string strResult, srcPath, destFile, sevenZipPath;
        Progress<string> progress;

        // The 7-Zip path is read once for the whole batch.
        sevenZipPath = ClassTeldaZo.C_Ks102.SevenZipPath;

        try
        {
            for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
            {
                isFailed = false;
                labelInf_Visible(Properties.Resources.Now_Loading);

                // ---------------------
                // Adjusts rows to be displayed.
                int vRows = (raltaLia1.Height / raltaLia1.DefaultCell.Height);
                int topRow = i1 - vRows + 1;
                raltaLia1.TopRow = topRow < 0 ? 0 : topRow;

                raltaLia1.get_Cell(i1, 0).BackColor = Color.Yellow;
                raltaLia1.Draw();

                //source, dest are Directory Full name
                srcPath = raltaLia1.Values.get_ValueString(i1, 0);
                destFile = raltaLia1.Values.get_Data(i1, 0);

                // ZIP/7z jobs report phase names rather than percentages; the bar stays hidden for them.
                progress = new(ShowPhase);

                if (ClassTeldaZo.C_Ks102.ArcFileType == ClassTeldaZo.ArchiveFileType.Zip)
                {
                    strResult = await Task.Run(() => ClassTeldaZo.C_KsIso.MakeZip(destFile, srcPath, progress));
                }
                else
                {
                    strResult = await Task.Run(() => ClassTeldaZo.C_KsIso.MakeZip2(destFile, srcPath, sevenZipPath, progress, pwd));
                }

                if (!strResult.StartsWith("Complete"))
                {
                    // Only a missing source folder is collected into the summary. Every other
                    // failure is logged and shown immediately.
                    if (strResult.StartsWith("Directory(File) does not exist"))
                    {
                        if (message != string.Empty)
                        {
                            message += Environment.NewLine;
                        }

                        message += srcPath + ": " + Properties.Resources.The_folder_is_invalid;
                        isFailed = true;
                    }
                    else
                    {
                        ClassTeldaZo.C_KsLog.WriteLog(strResult);
                        MsgBox.ShowDialog(strResult, ClassTeldaZo.AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        isFailed = true;
                    }
                }

                if (isFailed)
                {
                    raltaLia1.get_Cell(i1, 0).BackColor = Color.Red;
                    raltaLia1.Draw();
                    isSuccess = false;
                }
                else
                {
                    raltaLia1.get_Cell(i1, 0).BackColor = Color.Cyan;
                    raltaLia1.Draw();
                }
            }

            if (!string.IsNullOrEmpty(message))
            {
                MsgBox.ShowDialog(message, ClassTeldaZo.AppFullName, MessageBoxIcon.Warning);
            }

            if (isSuccess && string.IsNullOrEmpty(message))
            {
                FormInf.ShowDialog(Properties.Resources.The_process_was_successful, MessageBoxIcon.Information, 1500);
            }
        }
        catch (Exception e1)
        {
            ClassTeldaZo.C_KsLog.WriteLog(e1);
            MsgBox.ShowDialog(e1.Message, ClassTeldaZo.AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Stop);
        }
        finally
        {
            ResetForNextDrop();
            labelUpdateInf.Visible = KsUpdate.CheckUpdateInf();
            Application.DoEvents();
        }
    }

    /// <summary>
    /// The status label sits exactly on top of the bar (see AdjustLayout), so it is hidden to
    /// reveal the bar. ProgressBar rejects values outside 0 to Maximum (100) with an exception.
    /// </summary>
    private void ShowProgress(int percent)
    {
        labelInf.Visible = false;
        progressBar1.Value = percent;
        Application.DoEvents();
    }

    /// <summary>
    /// Maps the phase names "Processing" and "Copying" to status texts. Any other name hides the
    /// label and returns without pumping messages.
    /// </summary>
    private void ShowPhase(string phase)
    {
        if (phase == "Processing")
        {
            labelInf_Visible(Properties.Resources.Processing);
        }
        else if (phase == "Copying")
        {
            labelInf_Visible(Properties.Resources.Now_Loading);
        }
        else
        {
            labelInf.Visible = false;
            return;
        }

        Application.DoEvents();
    }

    //---------------------
    private void buttonC_Click(object sender, EventArgs e)
    {
        buttonDefault.Focus();

        if (ClassTeldaZo.C_Ks102.UseMakeIso2)
        {
            CancelMakeIso2();
        }
        else
        {
            CancelMakeIso1();
        }
    }

    /// <summary>
    /// The source is null until MakeIso1 has run at least once.
    /// </summary>
    private void CancelMakeIso1()
    {
        if (cancellationTokenSource != null)
        {
            cancellationTokenSource.Cancel();
        }
    }

    /// <summary>
    /// Asks the running MakeIsoFile2 to stop. MakeIso2 breaks out of its loop when the result
    /// starts with "Canceled by user".
    /// </summary>
    private void CancelMakeIso2()
    {
        if (ClassTeldaZo.C_KsIso.C_KsMmfDown != null)
        {
            ClassTeldaZo.C_KsIso.C_KsMmfDown.Write("Cancel");
        }
    }

    //---------------------
    private void FormMain_FormClosed(object sender, FormClosedEventArgs e)
    {
        // buttonC is visible only while an ISO job is running. It is set true by MakeIso1 and
        // MakeIso2 and false in their finally blocks.
        if (buttonC.Visible)
        {
            // The 200 ms pause gives the running row a moment to react to the cancel before
            // settings are saved and the application exits.
            CancelMakeIso1();
            Thread.Sleep(200);
        }

        // The bounds are written out with the other settings, and F_Main_Load restores them on the
        // next start.
        ClassTeldaZo.C_Ks102.MainTop = Top;
        ClassTeldaZo.C_Ks102.MainLeft = Left;
        ClassTeldaZo.C_Ks102.MainHeight = Height;
        ClassTeldaZo.C_Ks102.MainWidth = Width;
        ClassTeldaZo.C_Ks102.WriteXml();

        labelUpdateInf.Visible = KsUpdate.CheckUpdateInf();
        // When update information is present, the user is asked once on close; Yes starts
        // KsUpdate.ExecUpdate before the application exits.
        if (labelUpdateInf.Visible && MsgBox.ShowDialog(Properties.Resources.Do_you_want_to_update, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
        {
            ClassTeldaZo.C_KsLog.WriteLog("Update started.");
            KsUpdate.ExecUpdate();
        }

        Application.Exit();
    }

    /// <summary>
    /// A drop on the empty-state label replaces the grid's contents. If the data is missing or the
    /// set is rejected, the grid is left empty.
    /// </summary>
    private void labelSouceFolder_DragDrop(object sender, DragEventArgs e)
    {
        if (e.Data == null)
        {
            raltaLia1.Rows = 0;
            raltaLia1.Draw();
            return;
        }

        raltaLia1.Rows = 0;   // 複数選択を不可にするため

        // File-drop data is cast to the array of dropped paths and checked as one set.
        if (!RaltaLiaAddDataFromArrey((string[])e.Data.GetData(DataFormats.FileDrop, false)))
        {
            raltaLia1.Rows = 0;
            raltaLia1.Draw();
            return;
        }

        labelFolder.Visible = false;
        // In direct-create mode the grid stops taking drops, and timer1 runs MakeByDragDrop once
        // this handler has returned.
        if (ClassTeldaZo.C_Ks102.IsDirectCreate)
        {
            raltaLia1.AllowDrop = false;
            timer1.Start();
        }
        else
        {
            raltaLia1.AllowDrop = true;
        }
    }

    /// <summary>
    /// Only file-drop data gets a drop effect; anything else is refused.
    /// </summary>
    private void labelSouceFolder_DragEnter(object sender, DragEventArgs e)
    {
        if (e.Data == null)
        {
            e.Effect = DragDropEffects.None;
            return;
        }

        if (e.Data.GetDataPresent(DataFormats.FileDrop))
        {
            e.Effect = DragDropEffects.All;
        }
        else
        {
            e.Effect = DragDropEffects.None;
        }
    }

    /// <summary>
    /// Unlike a drop on the label, a drop on the grid adds to the rows already there. In
    /// direct-create mode it also starts timer1.
    /// </summary>
    private void raltaLia1_DragDrop(object sender, DragEventArgs e)
    {
        if (e.Data == null)
        {
            return;
        }

        if (!RaltaLiaAddDataFromArrey((string[])e.Data.GetData(DataFormats.FileDrop, false)))
        {
            raltaLia1.AllowDrop = true;
            return;
        }

        labelFolder.Visible = false;
        if (ClassTeldaZo.C_Ks102.IsDirectCreate)
        {
            timer1.Start();
        }
        else
        {
            raltaLia1.AllowDrop = true;
        }
    }

    private void raltaLia1_DragEnter(object sender, DragEventArgs e)
    {
        if (e.Data == null)
        {
            e.Effect = DragDropEffects.None;
            return;
        }

        if (e.Data.GetDataPresent(DataFormats.FileDrop))
        {
            e.Effect = DragDropEffects.All;
        }
        else
        {
            e.Effect = DragDropEffects.None;
        }
    }

    /// <summary>
    /// Accepts all paths or none. A first pass rejects the set if any path is a .lnk or shares its
    /// last path element with a row already in the grid; a second pass appends the paths. An empty
    /// array adds nothing and still returns true.
    /// </summary>
    private bool RaltaLiaAddDataFromArrey(string[] paths)
    {
        buttonDefault.Focus();
        foreach (string path in paths)
        {
            if (path.EndsWith(".lnk"))
            {
                FormInf.ShowDialog(Properties.Resources.Link_files_cannot_be_selected, MessageBoxIcon.Warning, 1500);
                return false;
            }
            for (int i1 = 0; i1 < raltaLia1.Rows; i1++)
            {
                // Names are compared by their last path element only, because destinations are
                // built from that name. For example, C:\A\Photos and D:\B\Photos clash even though
                // they are different folders (/a/Photos and /b/Photos on Linux).
                if (KsFunc.GetLastElement(raltaLia1.Values.get_ValueString(i1, 0), Path.DirectorySeparatorChar.ToString()) == KsFunc.GetLastElement(path, Path.DirectorySeparatorChar.ToString()))
                {
                    FormInf.ShowDialog(Properties.Resources.Same_name, MessageBoxIcon.Warning, 1500);
                    return false;
                }
            }
        }

        foreach (string path in paths)
        {
            // Each path is written into a newly added last row.
            raltaLia1.Rows++;
            raltaLia1.Values[raltaLia1.Rows - 1, 0] = path;
        }

        raltaLia1.Draw();
        return true;
    }

    /// <summary>
    /// Colours are applied only when the theme object reports a change. It runs at load and on
    /// every activation.
    /// </summary>
    private void SetTheme()
    {
        ClassTeldaZo.C_Theme.GetAppsUseLightTheme();

        if (ClassTeldaZo.C_Theme.IsChanged)
        {
            BackColor = ClassTeldaZo.C_Theme.FormBackColorLightBlue;
            labelTop.ForeColor = ClassTeldaZo.C_Theme.DisplayForeColor;
            labelFolder.ForeColor = labelTop.ForeColor;
            raltaLia1.DefaultCell.ForeColor = labelTop.ForeColor;
            raltaLia1.DefaultCell.BackColor = BackColor;
            raltaLia1.Draw();
        }
    }

    private void FormMain_Activated(object sender, EventArgs e)
    {
        labelUpdateInf.Visible = KsUpdate.CheckUpdateInf();
        SetTheme();
    }

    /// <summary>
    /// Ejects disk images while showing the processing status. The clear button is hidden during
    /// the work and restored in the finally block, whether the eject succeeded or not.
    /// </summary>
    private void buttonEject_Click(object sender, EventArgs e)
    {
        buttonDefault.Focus();
        buttonGridC.Visible = false;
        labelInf_Visible(Properties.Resources.Processing);
        try
        {
            // Ejected at random.
            for (int i1 = 0; i1 < 2; i1++)
            {
                KsFunc.EjectAllDiskImage();
            }

            FormInf.ShowDialog(Properties.Resources.The_process_was_successful, MessageBoxIcon.Information, 1500);
        }
        catch (Exception e1)
        {
            ClassTeldaZo.C_KsLog.WriteLog(e1);
            labelInf.Visible = false;
            MsgBox.ShowDialog(e1.Message, ClassTeldaZo.AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Stop);
        }
        finally
        {
            labelInf.Visible = false;
            buttonGridC.Visible = !ClassTeldaZo.C_Ks102.IsDirectCreate;
        }
    }

    /// <summary>
    /// Settings can't open while a status text or the progress bar is showing, which means while a
    /// job is running.
    /// </summary>
    private void buttonEnv_Click(object sender, EventArgs e) // Settings
    {
        buttonDefault.Focus();

        if (labelInf.Visible || progressBar1.Visible)
        {
            return;
        }

        FormEnv f1 = new();
        f1.ShowDialog();
        f1.Dispose();

        SetLabelTopText(ClassTeldaZo.C_Ks102.ArcFileType);

        // In direct-create mode, rows that are already listed keep the create and clear buttons
        // available, so they can still be built or cleared.
        buttonGridC.Visible = !ClassTeldaZo.C_Ks102.IsDirectCreate || raltaLia1.Rows > 0;
        buttonEnt.Enabled = buttonGridC.Visible;
        buttonEnt.Visible = buttonEnt.Enabled;
        SetButtonEjectSize();
    }

    private void SetButtonEjectSize()
    {
        // For example, idle in direct-create mode gives the wide 323 px size; with buttonEnt
        // enabled it gives the small 195 px size.
        buttonEject.Size = buttonEnt.Enabled || buttonC.Visible ? buttonEjectSsize : buttonEjectLsize;
    }

    // ---------------------------------
    private void AdjustLayout()
    {
        Width = Width < 469 ? 469 : Width;
        Height = Height < 190 ? 190 : Height;

        raltaLia1.Width = Width - 40;
        raltaLia1.Height = Height - 160;

        raltaLia1.get_Col(0).Width = raltaLia1.Width - 21;
        raltaLia1.Draw();

        labelFolder.Size = raltaLia1.Size;
        labelFolder.Location = raltaLia1.Location;

        progressBar1.Top = Height - 122;
        progressBar1.Left = raltaLia1.Left + 1;
        progressBar1.Width = raltaLia1.Width - 2;

        labelInf.Location = progressBar1.Location;
        labelInf.Size = progressBar1.Size;

        buttonEnv.Top = Height - 94;
        buttonEject.Top = buttonEnv.Top;
        buttonEnt.Top = buttonEnv.Top;
        buttonEnt.Left = Width - 150;
        buttonC.Location = buttonEnt.Location;
        buttonGridC.Left = buttonEnt.Left;
        buttonGridC.Top = buttonEnv.Top - 30;

        Application.DoEvents();
    }

    /// <summary>
    /// Handler for both Shown and Resize, so the layout is applied once the form first appears and
    /// again on every resize.
    /// </summary>
    private void AdjustLayout(object sender, EventArgs e)
    {
        AdjustLayout();
    }

    // ------------------- 状態表示
    private void buttonGridC_Click(object sender, EventArgs e)
    {
        // Clears the folder list and shows the drop label again.
        buttonDefault.Focus();
        raltaLia1.Rows = 0;
        raltaLia1.Draw();
        labelFolder.Visible = true;
        buttonGridC.Visible = !ClassTeldaZo.C_Ks102.IsDirectCreate;
    }

    /// <summary>
    /// The clear button is hidden whenever a status text is shown. ResetForNextDrop, the make
    /// methods' finally blocks and the eject handler bring it back.
    /// </summary>
    private void labelInf_Visible(string message)
    {
        buttonGridC.Visible = false;
        labelInf.Text = message;
        labelInf.Visible = true;
    }

    /// <summary>
    /// The text follows ClassTeldaZo.C_Ks102.ArcFileType; a type not in the switch leaves the
    /// current text unchanged.
    /// </summary>
    internal void SetLabelTopText(ClassTeldaZo.ArchiveFileType Value)
    {
        switch (ClassTeldaZo.C_Ks102.ArcFileType)
        {
            case ClassTeldaZo.ArchiveFileType.Iso:
                labelTop.Text = Properties.Resources.MakeISO;
                break;

            case ClassTeldaZo.ArchiveFileType.Zip:
                labelTop.Text = Properties.Resources.MakeZip;
                break;

            case ClassTeldaZo.ArchiveFileType.Zip_7:
                labelTop.Text = Properties.Resources.MakeZip;
                break;

            case ClassTeldaZo.ArchiveFileType.EncZip_7:
                labelTop.Text = Properties.Resources.MakeZipEnc;
                break;

            case ClassTeldaZo.ArchiveFileType._7z:
                labelTop.Text = Properties.Resources.Make7z;
                break;

            case ClassTeldaZo.ArchiveFileType.Enc7z:
                labelTop.Text = Properties.Resources.Make7zEnc;
                break;
        }
        Application.DoEvents();
    }

    private void timer1_Tick(object sender, EventArgs e)                // This is for timing to display the frame.
    {                                                                          // In case of automatic creation.
        // Stopping the timer first means one drop leads to exactly one MakeByDragDrop run.
        timer1.Stop();
        MakeByDragDrop();
    }

    private void FormMain_KeyDown(object sender, KeyEventArgs e)        // fro Debugging
    {
        // Closing here goes through FormMain_FormClosed, so settings are saved as on any other
        // close.
        if (e.Control && e.Shift && e.KeyCode == Keys.Q)
        {
            Close();
        }
    }
}
