/*
 * Contract for a progress window run by a worker thread: start and abort it, close it with a
 * success flag, and drive two progress bars. Each bar is set up with min, max and step, then
 * advanced by its step or by a given amount. Separate setters fill in file, status, time-left,
 * rate, percent and application name, logo and icon text.
 */
using System.Windows.Forms;

namespace ZALDETIA.AutoloaderLib
{
	public interface IAutoloaderThread
	{
		void InitializeThread();

		void AbortThread();

		void CloseFormByDelegateOnly(bool bDownloadSuccess);

		void SetupProgressBarByDelegateOnly(int nMin, int nMax, int nStep);

		void SetupTotalProgressBarByDelegateOnly(int nMin, int nMax, int nStep);

		void UpdateProgressBarByDelegateOnly();

		void UpdateProgressBarByDelegateOnly(int nStep);

		void UpdateTotalProgressBarByDelegateOnly();

		int GetCurrentProcessBarValue();
		
		/// <summary>
		/// Returns object, while the plain bar's getter returns int.
		/// </summary>
		object GetCurrentTotalProgressBarValue();

		// Properties
		int MaxProgressBarValue
		{
			get;
		}

		int MaxTotalProgressBarValue
		{
			get;
		}

		string ImageDirectory
		{
			set;
		}

		string[] ExtraParameters 
		{
			get;
			set;
		}

		DialogResult StatusResult
		{
			get;
		}

		// Methods	
		void SetFileType(string value);

		void SetFileName(string value);

		void SetStatus(string value);

		void SetEstTimeLeft(string value);

		void SetTransferRate(string value);

		void SetPercentCompleted(string value);

		void SetApplicationName(string value);

		void SetApplicationLogo(string value);

		void SetApplicationIcon(string value);
	}
}
