// Stand-in for DevExpress.XtraSplashScreen, DevExpress.XtraWaitForm, DevExpress.XtraTab and
// DevExpress.XtraReports.UI (DevExpress WinForms): the wait-form manager, the wait form base, the tab
// control and a plain report that shows the rows of its XML data file.
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraWaitForm
{
    /// <summary>Base of a wait form: SplashScreenManager passes caption and description to it.</summary>
    public class WaitForm : Form
    {
        public WaitForm()
        {
            FormBorderStyle = FormBorderStyle.FixedSingle;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
        }

        public virtual void SetCaption(string caption) { }
        public virtual void SetDescription(string description) { }
    }
}

namespace DevExpress.XtraSplashScreen
{
    using DevExpress.XtraWaitForm;

    /// <summary>
    /// Shows a wait form (an instance of the given type) over a parent form without blocking,
    /// passes caption and description to it and closes it.
    /// </summary>
    public class SplashScreenManager : Component
    {
        private readonly Form parent;
        private readonly Type formType;
        private Form waitForm;

        public SplashScreenManager() { }

        /// <summary>
        /// useFadeIn and useFadeOut are ignored: the form appears and closes at once, whereas
        /// DevExpress fades it when asked.
        /// </summary>
        public SplashScreenManager(Form parentForm, Type splashFormType, bool useFadeIn, bool useFadeOut)
        {
            parent = parentForm;
            formType = splashFormType;
        }

        public SplashScreenManager(IContainer container) { container?.Add(this); }

        public bool IsSplashFormVisible => waitForm != null && !waitForm.IsDisposed && waitForm.Visible;

        /// <summary>Creates and shows the wait form; throws when one is already shown, as the original does.</summary>
        public void ShowWaitForm()
        {
            if (IsSplashFormVisible) throw new InvalidOperationException("Splash Form has already been displayed. Only one splash form can be opened at a time.");
            var type = formType ?? typeof(WaitForm);
            // The form is created and shown on the calling thread, not on a separate splash thread
            // as DevExpress does, so it repaints only when this thread pumps messages or Refresh
            // runs.
            waitForm = (Form)Activator.CreateInstance(type);
            if (parent != null && !parent.IsDisposed && parent.Visible)
            {
                waitForm.StartPosition = FormStartPosition.Manual;
                var p = parent.Bounds;
                waitForm.Location = new Point(p.Left + (p.Width - waitForm.Width) / 2, p.Top + (p.Height - waitForm.Height) / 2);
                waitForm.Show(parent);
            }
            else
            {
                waitForm.StartPosition = FormStartPosition.CenterScreen;
                waitForm.Show();
            }
            waitForm.Refresh();
        }

        public void SetWaitFormCaption(string caption) => OnWaitForm(wf => wf.SetCaption(caption));

        public void SetWaitFormDescription(string description) => OnWaitForm(wf => wf.SetDescription(description));

        /// <summary>Runs an action on the wait form's thread (callers may be worker threads).</summary>
        private void OnWaitForm(Action<WaitForm> action)
        {
            if (!(waitForm is WaitForm wf) || wf.IsDisposed) return;
            Action run = () => { action(wf); wf.Refresh(); };
            if (wf.InvokeRequired) wf.Invoke(run); else run();
        }

        public void CloseWaitForm()
        {
            if (waitForm == null) throw new InvalidOperationException("Splash Form is not displayed.");
            var f = waitForm;
            waitForm = null;
            Action close = () => { f.Close(); f.Dispose(); };
            if (f.InvokeRequired) f.Invoke(close); else close();
            if (parent != null && !parent.IsDisposed && parent.Visible && !parent.InvokeRequired) parent.Activate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && waitForm != null && !waitForm.IsDisposed) { waitForm.Close(); waitForm.Dispose(); waitForm = null; }
            base.Dispose(disposing);
        }
    }
}

namespace DevExpress.XtraTab
{
    public class PageAppearance
    {
        public AppearanceObject PageClient { get; } = new AppearanceObject();
        public AppearanceObject Header { get; } = new AppearanceObject();
    }

    public class XtraTabPage : TabPage
    {
        public PageAppearance Appearance { get; } = new PageAppearance();

        protected override void OnHandleCreated(EventArgs e)
        {
            if (!Appearance.PageClient.BackColor.IsEmpty && Appearance.PageClient.Options.UseBackColor) BackColor = Appearance.PageClient.BackColor;
            base.OnHandleCreated(e);
        }
    }

    public class XtraTabPageCollection
    {
        private readonly TabControl owner;
        internal XtraTabPageCollection(TabControl owner) { this.owner = owner; }
        public int Count => owner.TabPages.Count;
        public XtraTabPage this[int index] => (XtraTabPage)owner.TabPages[index];
        public void Add(XtraTabPage page) => owner.TabPages.Add(page);
        public void AddRange(XtraTabPage[] pages) { foreach (var p in pages) owner.TabPages.Add(p); }
    }

    public class XtraTabControl : TabControl, ISupportInitialize
    {
        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); }

        public new XtraTabPageCollection TabPages { get; }
        /// <summary>
        /// Stored but never used for drawing, unlike in DevExpress; of all the appearances here,
        /// only a page's PageClient back colour takes effect.
        /// </summary>
        public new AppearanceObject Appearance { get; } = new AppearanceObject();

        public XtraTabPage SelectedTabPage
        {
            get => SelectedTab as XtraTabPage;
            set => SelectedTab = value;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraReports.UI
{
    public class Watermark
    {
        public string Text { get; set; } = "";
    }

    /// <summary>
    /// A report: its layout text (FromStream) is kept, and the preview shows the tables of the XML data
    /// file (XmlDataPath) in plain grids, titled with the watermark.
    /// </summary>
    public class XtraReport : Component
    {
        public string XmlDataPath { get; set; } = "";
        public Watermark Watermark { get; } = new Watermark();
        internal string LayoutText { get; private set; } = "";

        /// <summary>
        /// loadState is ignored and the layout is kept as raw text that is never parsed, whereas
        /// DevExpress builds the report's bands and controls from the layout.
        /// </summary>
        public static XtraReport FromStream(Stream stream, bool loadState)
        {
            if (stream.CanSeek) stream.Position = 0;
            var report = new XtraReport();
            using (var r = new StreamReader(stream, System.Text.Encoding.UTF8, true, 1024, true)) report.LayoutText = r.ReadToEnd();
            return report;
        }

        /// <summary>The report's data: the DataSet read from XmlDataPath.</summary>
        private DataSet LoadData()
        {
            var set = new DataSet();
            if (!string.IsNullOrEmpty(XmlDataPath) && File.Exists(XmlDataPath)) set.ReadXml(XmlDataPath);
            return set;
        }

        private Form BuildPreview()
        {
            var data = LoadData();
            var form = new Form { Text = string.IsNullOrEmpty(Watermark.Text) ? "Vista previa" : Watermark.Text, Size = new Size(800, 600), StartPosition = FormStartPosition.CenterScreen };
            var tabs = new TabControl { Dock = DockStyle.Fill };
            foreach (DataTable table in data.Tables)
            {
                var page = new TabPage(table.TableName);
                page.Controls.Add(new DataGridView { Dock = DockStyle.Fill, DataSource = table, ReadOnly = true, AllowUserToAddRows = false });
                tabs.TabPages.Add(page);
            }
            form.Controls.Add(tabs);
            return form;
        }

        public void ShowPreview() => BuildPreview().Show();

        public void ShowPreviewDialog()
        {
            using (var f = BuildPreview()) f.ShowDialog();
        }
    }
}
