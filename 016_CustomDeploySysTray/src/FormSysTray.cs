using System;
using System.Drawing;
using System.Windows.Forms;

namespace CustomDeploySysTray
{
	/// <summary>
	/// The notifier: a form that stays hidden while its tray icon shows the hover text. The balloon
	/// (title and text) shows for the given time when the notifier starts, and again at each
	/// timer interval when one is given. The notifier runs until the session ends.
	/// </summary>
	public class FormSysTray : Form
	{
		private readonly NotifyIcon m_oNotifyIcon = new NotifyIcon();
		private readonly Timer m_oTimer = new Timer();
		private readonly string m_strBaloonText;
		private readonly string m_strBaloonTitle;
		private readonly int m_iBaloonTimeout;

		public FormSysTray(string strHoverText, string strBaloonText, string strBaloonTitle, int iBaloonTimeout, int iTimerInterval)
		{
			m_strBaloonText = strBaloonText;
			m_strBaloonTitle = strBaloonTitle;
			m_iBaloonTimeout = iBaloonTimeout;
			ShowInTaskbar = false;
			WindowState = FormWindowState.Minimized;
			m_oNotifyIcon.Icon = SystemIcons.Information;
			m_oNotifyIcon.Text = strHoverText;
			if (iTimerInterval > 0)
			{
				m_oTimer.Interval = iTimerInterval;
				m_oTimer.Tick += delegate { ShowBaloon(); };
				m_oTimer.Start();
			}
		}

		// Application.Run shows the form: it hides at once, and its icon and balloon show.
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			BeginInvoke(new MethodInvoker(Hide));
			m_oNotifyIcon.Visible = true;
			ShowBaloon();
		}

		private void ShowBaloon()
		{
			m_oNotifyIcon.ShowBalloonTip(m_iBaloonTimeout, m_strBaloonTitle, m_strBaloonText, ToolTipIcon.Info);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				m_oTimer.Dispose();
				m_oNotifyIcon.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
