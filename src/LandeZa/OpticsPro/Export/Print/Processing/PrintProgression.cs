/*
 * Tracks print progress on a 0 to 100 scale split between image processing and page writing. The
 * processing share is spread evenly over the images and the rest over the pages, and the exporter
 * advances each part as images finish and pages are written.
 */
using System;
using LandeZa.OpticsPro.DopCommon.Progression;
using LandeZa.OpticsPro.Interfaces.Progression;
using DxONET.Common.Extension;

namespace LandeZa.OpticsPro.Export.Print.Processing
{
	/// <summary>
	///   The class responsible for the print session progression.
	/// </summary>
	internal class PrintProgression : Progression
	{
		private readonly uint imageCount;
		private readonly double imageProcessingRatio;

		private double processingStep;
		private double printPageStep;

		/// <summary>
		/// progressRatio is the part of the scale given to processing. For example, 0.75 with 10
		/// images and 2 pages gives 7.5 per image and 12.5 per page.
		/// </summary>
		public PrintProgression(double progressRatio, uint imageCount, uint pagesCount)
			: base(0, 100, true)
		{
			imageProcessingRatio = progressRatio;
			this.imageCount = imageCount;
			PagesCount = pagesCount;
			ComputeStepsAndReadjustProgression();
		}

		public override ProgressionStatus Status
		{
			get { return base.Status; }
			set
			{
				// Completed and Error are final: once either is reached, any later status,
				// including Cancelling, is ignored.
				if (Status == ProgressionStatus.Completed ||
					Status == ProgressionStatus.Error)
					return;
				base.Status = value;
			}
		}

		public ErrorType ErrorType { get; private set; }

		public uint CurrentPage { get; private set; }

		public uint PagesCount { get; private set; }

		public void IncrementProcessed()
		{
			Current = Current + processingStep;
		}

		/// <summary>
		/// The last page adds no step. In the example, 10 images reach 75, page 1 reaches 87.5,
		/// page 2 stays at 87.5, and the exporter sets Maximum when writing completes.
		/// </summary>
		public void IncrementPage()
		{
			CurrentPage++;
			if (CurrentPage < PagesCount)
				Current = Current + printPageStep;
		}

		/// <summary>
		/// With an exception, only Error is stored. Without one, the status becomes Error directly,
		/// which is what releases the exporter's blocking wait.
		/// </summary>
		public void SetError(ErrorType errorType, Exception error)
		{
			ErrorType = errorType;
			if (error != null)
				Error = error;
			else
				Status = ProgressionStatus.Error;
		}

		private void ComputeStepsAndReadjustProgression()
		{
			processingStep = (Maximum * imageProcessingRatio) / imageCount;
			printPageStep = (Maximum * (1.0 - imageProcessingRatio)) / PagesCount;
		}
	}
}
