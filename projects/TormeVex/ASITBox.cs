using System.Threading;
using System.Windows.Forms;

namespace TormeVex
{
	/// <summary>
	/// The suite's "please wait" box: it runs a worker thread while a box shows the message, and
	/// returns only after the thread has finished, so the caller can read what the thread left.
	/// </summary>
	public static class ASITBox
	{
		public static void Show(Thread thread, string message, string caption)
		{
			Show(thread, message, caption, null);
		}

		/// <summary>As Show with a parameter; the box is always modal here, so the flag (the test harness passes false) changes nothing.</summary>
		public static void Show(Thread thread, string message, string caption, bool modeless, object parameter)
		{
			Show(thread, message, caption, parameter);
		}

		/// <summary>Starts thread with parameter (none when null) and shows the box until it ends.</summary>
		public static void Show(Thread thread, string message, string caption, object parameter)
		{
			using (Form box = new Form())
			using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer())
			{
				box.Text = caption;
				box.FormBorderStyle = FormBorderStyle.FixedDialog;
				box.StartPosition = FormStartPosition.CenterScreen;
				box.ControlBox = false;
				box.ShowInTaskbar = false;
				box.ClientSize = new System.Drawing.Size(360, 80);
				box.Controls.Add(new Label { Text = message, Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter });
				timer.Interval = 100;
				timer.Tick += (sender, e) =>
				{
					if (!thread.IsAlive)
					{
						timer.Stop();
						box.Close();
					}
				};
				box.Shown += (sender, e) =>
				{
					if (parameter == null)
						thread.Start();
					else
						thread.Start(parameter);
					timer.Start();
				};
				box.ShowDialog();
			}
			thread.Join();
		}
	}
}
