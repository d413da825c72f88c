/*
 * Loads files into an editor control and saves them from it, picking the format by file extension.
 * The control is passed in as a plain object. OpenFileDlg and SaveAsFileDlg each show a file
 * dialog, then branch on the control's exact runtime type. A RichTextBox is loaded or saved as RTF
 * when the extension is .rtf and as plain text otherwise. On open, a TextBox is given the
 * cleaned-up text from ReadTextLines. No state is kept between calls, and errors are shown in a
 * message box and turned into a null or false result.
 */
using System;
using System.Windows;
using System.Windows.Documents;
using Microsoft.Win32;

namespace WPFDynamicTabExCs
{
    public class FileIO
    {
        /// <summary>
        /// Returns the chosen file's name without its folder once the content is loaded, or null on
        /// cancel, an unsupported control type or an error.
        /// </summary>
        public string OpenFileDlg(object ActiveTBox)
        {
            FileDialog OpenFile = new OpenFileDialog();

            try
            {
                OpenFile.Filter = "All Files(*.*)|*.*|RTF Files (*.rtf)|*.rtf";
                // Filter indexes count from 1, so the dialog starts on the All Files entry.
                OpenFile.FilterIndex = 1;
                OpenFile.Title = "RTE - Open File";
                OpenFile.DefaultExt = "rtf";
                OpenFile.ShowDialog();

                // The dialog's result is not checked; a cancel leaves FileName empty, which ends
                // the call here.
                if (String.IsNullOrEmpty(OpenFile.FileName)) { return null; };

                string FExt = System.IO.Path.GetExtension(OpenFile.FileName);
                // Upper-casing lets .rtf, .Rtf and .RTF all match the case below.
                FExt = FExt.ToUpper();

                //Root variable is either RichTextBox or TextBox
                if (ActiveTBox.GetType().ToString() == "System.Windows.Controls.RichTextBox")
                {
                    switch (FExt)
                    {
                        case ".RTF":   //RichTextFormat File RTF
                            System.Windows.Controls.RichTextBox rt1 = (System.Windows.Controls.RichTextBox)ActiveTBox;
                            // The range spans the whole document, so Load replaces all existing
                            // content rather than inserting at the caret.
                            TextRange Rtr1 = new TextRange(rt1.Document.ContentStart, rt1.Document.ContentEnd);
                            using (System.IO.FileStream fs1 = new System.IO.FileStream(OpenFile.FileName, System.IO.FileMode.Open))
                            {
                                Rtr1.Load(fs1, DataFormats.Rtf);
                            }
                            break;
                        default:       //Plain text file TXT or any other extention
                            System.Windows.Controls.RichTextBox rt = (System.Windows.Controls.RichTextBox)ActiveTBox;
                            TextRange Rtr = new TextRange(rt.Document.ContentStart, rt.Document.ContentEnd);
                            System.IO.FileStream fs = new System.IO.FileStream(OpenFile.FileName, System.IO.FileMode.Open);
                            Rtr.Load(fs, DataFormats.Text);
                            fs.Close();
                            break;
                    }

                    OpenFile.Title = "Editor: " + OpenFile.FileName;
                    return OpenFile.SafeFileName;
                }
                else if (ActiveTBox.GetType().ToString() == "System.Windows.Controls.TextBox")
                {
                    System.Windows.Controls.TextBox textbox = (System.Windows.Controls.TextBox)ActiveTBox;
                    // The TextBox path reads through ReadTextLines, so its text is normalized and
                    // may be null for an empty or unreadable file.
                    textbox.Text = ReadTextLines(OpenFile.FileName);
                    return OpenFile.SafeFileName;
                }

                // Any other control ends here, including one derived from RichTextBox or TextBox,
                // because type names are compared exactly.
                return null;
            }
            catch (System.Exception EX)
            {
                // Dialog, file and format errors all end here and fall through to a null result.
                MessageBox.Show(EX.Message);
            }
            return null;
        }

        /// <summary>
        /// Returns the file's text with line endings unified and blank lines squeezed out, or null
        /// when the file is empty, missing or unreadable.
        /// </summary>
        public string ReadTextLines(string FileName)
        {
            System.IO.FileInfo f = new System.IO.FileInfo(FileName);
            try
            {
                // An empty file skips reading and ends at the null return below; a missing file
                // throws from Length and is reported by the catch.
                if (f.Length > 0)
                {
                    using (System.IO.StreamReader mysr1 = new System.IO.StreamReader(FileName))
                    {
                        // Worked example on Windows: "a \r\n\n\nb" loses the space before the
                        // first break, becomes "a\r\r\rb", then three newlines, which the triple
                        // collapse turns into "a\r\nb".
                        string FileText = mysr1.ReadToEnd();
                        // Remove trailing spaces before line breaks
                        FileText = FileText.Replace(" " + Environment.NewLine, Environment.NewLine);
                        // Remove Space and Tab
                        FileText = FileText.Replace(" \t", "");
                        // Turn CRLF and lone Line-feeds into Carriage returns, then Carriage returns into LineBreaks for text consolidation
                        FileText = FileText.Replace("\r\n", "\r").Replace("\n", "\r");
                        // Each CR now becomes a full newline, so CRLF, lone CR and lone LF endings
                        // all end up as one line break each.
                        FileText = FileText.Replace("\r", Environment.NewLine);
                        // Collapse triple line breaks
                        FileText = FileText.Replace(Environment.NewLine + Environment.NewLine + Environment.NewLine, Environment.NewLine);
                        // Remove ends
                        FileText = FileText.Trim();
                        // A final pass drops remaining blank lines, so "x\r\n\r\ny" becomes
                        // "x\r\ny"; long runs can keep one, since five breaks reduce to three and
                        // then two.
                        FileText = FileText.Replace(Environment.NewLine + Environment.NewLine, Environment.NewLine);
                        return FileText;
                    };
                };
            }
            
            catch (System.Exception exc)
            {
                MessageBox.Show(exc.Message);
            }
            return null;
        }

        /// <summary>
        /// Writes the whole document as RTF or plain text by extension; returns true once the file
        /// is saved, false on cancel, another control type or an error.
        /// </summary>
        public bool SaveAsFileDlg(object ActiveTBox)
        {
            FileDialog SaveAsFile = new SaveFileDialog();

            SaveAsFile.Filter = "All Files(*.*)|*.*|RTF Files (*.rtf)|*.rtf";
            SaveAsFile.FilterIndex = 1;
            try
            {
                // As on open, the result is ignored and a cancel is detected by the empty FileName
                // below.
                SaveAsFile.ShowDialog();

                if (String.IsNullOrEmpty(SaveAsFile.FileName)) { return false; };

                string FExt = System.IO.Path.GetExtension(SaveAsFile.FileName);
                FExt = FExt.ToUpper();

                //Root variable is either RichTextBox or TextBox
                if (ActiveTBox.GetType().ToString() == "System.Windows.Controls.RichTextBox")
                {
                    switch (FExt)
                    {
                        case ".RTF":   //RichTextFormat File RTF
                            System.Windows.Controls.RichTextBox rt1 = (System.Windows.Controls.RichTextBox)ActiveTBox;
                            TextRange Rtr1 = new TextRange(rt1.Document.ContentStart, rt1.Document.ContentEnd);
                            // FileMode.Create overwrites an existing file, truncating it first.
                            System.IO.FileStream fs1 = new System.IO.FileStream(SaveAsFile.FileName, System.IO.FileMode.Create);
                            Rtr1.Save(fs1, DataFormats.Rtf);
                            fs1.Close();
                            break;
                        default:       //Plain text file TXT or any other extention
                            System.Windows.Controls.RichTextBox rt = (System.Windows.Controls.RichTextBox)ActiveTBox;
                            TextRange Rtr = new TextRange(rt.Document.ContentStart, rt.Document.ContentEnd);
                            System.IO.FileStream fs = new System.IO.FileStream(SaveAsFile.FileName, System.IO.FileMode.Create);
                            Rtr.Save(fs, DataFormats.Text);
                            fs.Close();
                            break;
                    }

                    SaveAsFile.Title = "Editor: " + SaveAsFile.FileName;
                    return true;
                }
                return false;
            }
            catch (System.Exception EX)
            {
                MessageBox.Show(EX.Message);
            }
            return false;
        }
    }
}
