/*
 * Two xUnit facts compare the full printed transcript, one with sample input and one with none.
 * Both go through Run, which reuses the thread's default form.
 */
using System;
using System.IO;
using USBeeRXToolbuilderExampleVisualBasic.My;
using Xunit;

namespace USBeeRXToolbuilderExample.Tests
{
	// Clicks the example's button on its default Form1 with the pod library stand-in, which
	// takes its inputs from POD_SAMPLE_FILE, and reads what the run printed.
	public class ExampleTests
	{
		private static string[] Run(string sampleFile)
		{
			// The variable is process-wide, and passing null removes it.
			Environment.SetEnvironmentVariable("POD_SAMPLE_FILE", sampleFile);
			var form = MyProject.Forms.Form1;
			// PerformClick raises Click only when the button can be selected, which requires the
			// form to be visible.
			form.Show();
			// The same form instance is returned on every call on this thread, so earlier output
			// is cleared to keep only this run's lines.
			form.OutputText.Text = "";
			form.Button1.PerformClick();
			// Output ending in a line break leaves an empty last element, hence the trailing "" in
			// the expected arrays.
			return form.OutputText.Text.Split(new[] { "\r\n" }, StringSplitOptions.None);
		}

		[Fact]
		public void RunPrintsWhatThePodReadsFromTheSampleFile()
		{
			// bits 0-15 digital, 16-23 CH1 counts, 24-31 CH2 counts
			string file = Path.GetTempFileName();
			// All eight values count toward Number Of Samples, yet only samples 0 through 4 are
			// printed.
			File.WriteAllLines(file, new[] { "0x40200000", "0x40200013", "0x40200000", "0x40200023", "0x40200002", "0x40200012", "0x40200044", "0x4020FF00" });
			try
			{
				Assert.Equal(new[]
				{
					"USBee RX Toolbuilder Example in Visual Basic",
					"Initializing USBee RX.",
					"USBee RX Found and Initialized.",
					"Setting Digital Outputs. ",
					"Reading Input Channels. ",
					"Digital Channels:55 CH1: 4.5 CH2: 3  T: 0 C: 0",
					"Generating Analog Waveform. ",
					"Generating PWM Waveforms on D0 and D1. ",
					"Generating Digital Waveform on D2 thru D7. ",
					"Reading Edge Counts and Frequencies. ",
					"Edge Counts 0: 4",
					"Edge Counts 1: 4",
					"Edge Counts 2: 2",
					"Edge Counts 3: 0",
					"Frequency 4: 250000",
					"Frequency 5: 125000",
					"Frequency 6: 125000",
					"Frequency 7: 0",
					"Setting Logic Threshold. ",
					"Starting a Capture. ",
					"CaptureStatus Full: 0  Triggered: 1  Running: 1",
					"CaptureStatus Full: 1  Triggered: 1  Running: 0",
					"Number Of Samples: 8 Trigger Sample Position: 4",
					"Sample 0 =40200000",
					"Sample 1 =40200013",
					"Sample 2 =40200000",
					"Sample 3 =40200023",
					"Sample 4 =40200002",
					""
				}, Run(file));
			}
			finally
			{
				// Runs even when the assertion fails, so the temporary file is always removed.
				File.Delete(file);
			}
		}

		[Fact]
		public void RunStopsWhenNoPodIsFound()
		{
			// With the variable removed, initialization finds no pod, and the run stops after
			// three lines.
			Assert.Equal(new[] { "USBee RX Toolbuilder Example in Visual Basic", "Initializing USBee RX.", "No USBee RX Found.", "" }, Run(null));
		}
	}
}
