/*
 * Runs a fixed demonstration sequence on a USBee RX device through native exports from
 * usbeerxste.dll, and writes each step and result to the OutputText box on Form1.
 * USBeeRXToolbuilderExample first calls InitializeRX and stops if it returns 0. It then sets and
 * reads signals, starts analog, PWM and digital waveform output, reads edge counters and
 * frequencies, and runs one logic capture. The capture needs this order: SetTriggersRX,
 * StartCaptureRX, CaptureStatusRX polled until Running is 0, EndCaptureRX, then SampleData.
 * AnalogCountsToVolts turns raw analog bytes into the voltages that get printed.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using USBeeRXToolbuilderExampleVisualBasic.My;

namespace USBeeRXToolbuilderExampleVisualBasic
{
	[StandardModule]
	internal sealed class USBeeRXToolbuilderExampleVisualBasic
	{
		/// <summary>
		/// Entry points are given as decorated export names, and ExactSpelling stops the runtime
		/// from trying A or W suffixed variants, so the DLL must export exactly these strings.
		/// </summary>
		[DllImport("usbeerxste.dll", EntryPoint = "?InitializeRX@@YGKXZ", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint InitializeRX();

		[DllImport("usbeerxste.dll", EntryPoint = "?FindNextEdge@@YG_J_JKK@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern long FindNextEdge(long start, uint Mask, uint direction);

		/// <summary>
		/// Each of the five bytes is written back through its ref argument; the caller must pass
		/// initialized locals.
		/// </summary>
		[DllImport("usbeerxste.dll", EntryPoint = "?GetSignalsRX@@YGKPAE0000@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint GetSignalsRX(ref byte digital0to7, ref byte digital8toF, ref byte analog1, ref byte analog2, ref byte CandT);

		[DllImport("usbeerxste.dll", EntryPoint = "?SetSignalsRX@@YGKKK@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint SetSignalsRX(uint mask, uint value);

		[DllImport("usbeerxste.dll", EntryPoint = "?GenerateAnalogWaveformRX@@YGKKEPAE@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint GenerateAnalogWaveformRX(uint SamplesPerSecond, byte SamplesPerCycle, byte[] samples);

		[DllImport("usbeerxste.dll", EntryPoint = "?GeneratePWMWaveformRX@@YGKEKE@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint GeneratePWMWaveformRX(byte channel, uint samplespersecond, byte dutycycle);

		[DllImport("usbeerxste.dll", EntryPoint = "?LoadDigitalWaveformRX@@YGKKPAE@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint LoadDigitalWaveformRX(uint numberofsamples, byte[] samples);

		[DllImport("usbeerxste.dll", EntryPoint = "?GenerateDigitalWaveformRX@@YGKEEEEEEEK@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint GenerateDigitalWaveformRX(byte channelmask, byte GenerateOn, byte tloop, byte waitT, byte Trising, byte externalclock, byte Crising, uint samplespersecond);

		[DllImport("usbeerxste.dll", EntryPoint = "?GetFrequencyAndCountsRX@@YGKPAK0000000@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint GetFrequencyAndCountsRX(ref uint edgecounts0, ref uint edgecounts1, ref uint edgecounts2, ref uint edgecounts3, ref uint freq4, ref uint freq5, ref uint freq6, ref uint freq7);

		[DllImport("usbeerxste.dll", EntryPoint = "?ClearCountsRX@@YGKXZ", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint ClearCountsRX();

		[DllImport("usbeerxste.dll", EntryPoint = "?EnableCountsRX@@YGKXZ", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint EnableCountsRX();

		[DllImport("usbeerxste.dll", EntryPoint = "?DisableCountsRX@@YGKXZ", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint DisableCountsRX();

		[DllImport("usbeerxste.dll", EntryPoint = "?SetLogicThresholdRX@@YGKM@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint SetLogicThresholdRX(float Thresh);

		[DllImport("usbeerxste.dll", EntryPoint = "?StartCaptureRX@@YGKKEMKEE@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint StartCaptureRX(uint buffersize, byte TriggerPosition, float SampleRate, uint channelmask, byte ExternalClockingOn, byte CompressionOn);

		[DllImport("usbeerxste.dll", EntryPoint = "?CaptureStatusRX@@YGKPAE00@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint CaptureStatusRX(ref byte Full, ref byte Triggered, ref byte Running);

		[DllImport("usbeerxste.dll", EntryPoint = "?StopCaptureRX@@YGKXZ", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint StopCaptureRX();

		[DllImport("usbeerxste.dll", EntryPoint = "?TriggerNowRX@@YGKXZ", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint TriggerNowRX();

		/// <summary>
		/// Reports the real sample count and the trigger's sample index through the two ref
		/// arguments once the capture has stopped.
		/// </summary>
		[DllImport("usbeerxste.dll", EntryPoint = "?EndCaptureRX@@YGKPA_J0@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint EndCaptureRX(ref long ActualNumberOfSamples, ref long TriggerPosition);

		[DllImport("usbeerxste.dll", EntryPoint = "?SampleData@@YGK_J@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint SampleData(long index);

		[DllImport("usbeerxste.dll", EntryPoint = "?SetTriggersRX@@YGKHHHHHHHHHHHHHHHHHHHHHHJJJHHHHHHHHHHHHHHHHJJJ@Z", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern uint SetTriggersRX(uint TrigXEnabled, uint TrigYEnabled, uint TrigXorYEnabled, uint TrigXandYEnabled, uint TrigXthenYEnabled, uint TrigYthenXEnabled, uint TrigX_DigitalEdgeEnabled, uint TrigX_AnalogEdgeEnabled, uint TrigX_QualifyDigitalEnabled, uint TrigX_QualifyAnalogEnabled, uint TrigX_QualifyTimeEnabled, uint TrigX_InvertDigitalQualifierEnabled, uint TrigX_InvertAnalogQualifierEnabled, uint TrigX_InvertTimeQualifierEnabled, uint TrigX_DigitalEdgeChannel, uint TrigX_DigitalEdgeRising, uint TrigX_AnalogEdgeChannel, uint TrigX_AnalogEdgeRising, uint TrigX_AnalogQualifierChannel, uint TrigX_AnalogQualifierFrom, uint TrigX_AnalogQualifierTo, uint TrigX_AnalogTriggerLevel, uint TrigX_DigitalQualifierChannelMask, uint TrigX_DigitalQualifierFrom, uint TrigX_DigitalQualifierTo, uint TrigY_DigitalEdgeEnabled, uint TrigY_AnalogEdgeEnabled, uint TrigY_QualifyDigitalEnabled, uint TrigY_QualifyAnalogEnabled, uint TrigY_QualifyTimeEnabled, uint TrigY_InvertDigitalQualifierEnabled, uint TrigY_InvertAnalogQualifierEnabled, uint TrigY_InvertTimeQualifierEnabled, uint TrigY_DigitalEdgeChannel, uint TrigY_DigitalEdgeRising, uint TrigY_AnalogEdgeChannel, uint TrigY_AnalogEdgeRising, uint TrigY_AnalogQualifierChannel, uint TrigY_AnalogQualifierFrom, uint TrigY_AnalogQualifierTo, uint TrigY_AnalogTriggerLevel, uint TrigY_DigitalQualifierChannelMask, uint TrigY_DigitalQualifierFrom, uint TrigY_DigitalQualifierTo);

		public static void PrintOutput(string text)
		{
			// Appending with CRLF keeps one message per line in the text box.
			MyProject.Forms.Form1.OutputText.Text += text + "\r\n";
			// Refresh repaints the box at once, so each line appears while the rest of the
			// sequence is still running.
			MyProject.Forms.Form1.OutputText.Refresh();
		}

		/// <summary>
		/// A count of 128 maps to 0 V, and each count away from it is 0.046875 V, with higher
		/// counts giving lower voltages: 0 gives 6.0, 128 gives 0.0 and 255 gives -5.953125.
		/// </summary>
		public static float AnalogCountsToVolts(byte counts)
		{
			// The subtraction is done in int, so it cannot overflow for any byte input even inside
			// checked.
			return (float)(checked(128 - counts) * 0.046875);
		}

		public static void USBeeRXToolbuilderExample()
		{
			PrintOutput("USBee RX Toolbuilder Example in Visual Basic");
			PrintOutput("Initializing USBee RX.");
			// A return of 0 means no device was initialized; returning here keeps every later
			// native call from running without a device.
			if (InitializeRX() == 0)
			{
				PrintOutput("No USBee RX Found.");
				return;
			}
			PrintOutput("USBee RX Found and Initialized.");
			PrintOutput("Setting Digital Outputs. ");
			// Mask 255 with values 0, 255, 170 (10101010) and 85 (01010101) steps the eight masked
			// bits through all low, all high and two alternating patterns.
			SetSignalsRX(255u, 0u);
			SetSignalsRX(255u, 255u);
			SetSignalsRX(255u, 170u);
			SetSignalsRX(255u, 85u);
			PrintOutput("Reading Input Channels. ");
			byte digitalLow = 0;
			byte digitalHigh = 0;
			byte analog1 = 0;
			byte analog2 = 0;
			byte candT = 0;
			GetSignalsRX(ref digitalLow, ref digitalHigh, ref analog1, ref analog2, ref candT);
			// The two digital bytes are joined as high byte shifted left 8 OR low byte into one
			// 16-bit hex value; bit 0 of candT is printed as T and bit 1 as C.
			PrintOutput("Digital Channels:" + Conversion.Hex((ushort)((digitalHigh << 8) | digitalLow)) + " CH1:" + Conversion.Str(AnalogCountsToVolts(analog1)) + " CH2:" + Conversion.Str(AnalogCountsToVolts(analog2)) + "  T:" + Conversion.Str(candT & 1) + " C:" + Conversion.Str((candT >> 1) & 1));
			PrintOutput("Generating Analog Waveform. ");
			// 129 bytes, indexes 0 through 128, filled below with a rising ramp whose value equals
			// its index.
			byte[] samples = new byte[128+1];
			int index = 0;
			// Inside checked, the (byte)index cast would throw OverflowException for any index
			// above 255; the ramp stops at 128.
			checked
			{
				do
				{
					samples[index] = (byte)index;
					index++;
				}
				while (index <= 128);
				// The same ramp is passed with 128 as samples per cycle at 10000 samples per
				// second.
				GenerateAnalogWaveformRX(10000u, 128, samples);
				PrintOutput("Generating PWM Waveforms on D0 and D1. ");
				// Channel 0 gets 50 percent duty at 1000, and channel 1 gets 25 percent duty at
				// 20000.
				GeneratePWMWaveformRX(0, 1000u, 50);
				GeneratePWMWaveformRX(1, 20000u, 25);
				PrintOutput("Generating Digital Waveform on D2 thru D7. ");
				LoadDigitalWaveformRX(128u, samples);
				// Channel mask 252 is 0xFC, bits 2 through 7, matching the D2 to D7 message; the
				// ramp loaded just above is what gets played out.
				GenerateDigitalWaveformRX(252, 1, 1, 0, 0, 0, 0, 3000000u);
				PrintOutput("Reading Edge Counts and Frequencies. ");
				// Disabling, clearing, then enabling leaves the counters at zero and running, and
				// the 100 ms sleep is the window they count over before being read.
				DisableCountsRX();
				ClearCountsRX();
				EnableCountsRX();
				Thread.Sleep(100);
				uint edgecounts = 0;
				uint edgecounts2 = 0;
				uint edgecounts3 = 0;
				uint edgecounts4 = 0;
				uint freq = 0;
				uint freq2 = 0;
				uint freq3 = 0;
				uint freq4 = 0;
				// The first four outputs are edge counts for channels 0 to 3 and the last four are
				// frequencies for channels 4 to 7, as the printed labels show.
				GetFrequencyAndCountsRX(ref edgecounts, ref edgecounts2, ref edgecounts3, ref edgecounts4, ref freq, ref freq2, ref freq3, ref freq4);
				PrintOutput("Edge Counts 0:" + Conversion.Str(edgecounts));
				PrintOutput("Edge Counts 1:" + Conversion.Str(edgecounts2));
				PrintOutput("Edge Counts 2:" + Conversion.Str(edgecounts3));
				PrintOutput("Edge Counts 3:" + Conversion.Str(edgecounts4));
				PrintOutput("Frequency 4:" + Conversion.Str(freq));
				PrintOutput("Frequency 5:" + Conversion.Str(freq2));
				PrintOutput("Frequency 6:" + Conversion.Str(freq3));
				PrintOutput("Frequency 7:" + Conversion.Str(freq4));
				PrintOutput("Setting Logic Threshold. ");
				SetLogicThresholdRX(1.7f);
				PrintOutput("Starting a Capture. ");
				// Every argument whose name ends in Enabled is 0, while the X and Y blocks receive
				// the same channel, rising, range, level and digital qualifier values (1, 0, 1, 1,
				// 3, 2, 65535, 0, 65535).
				SetTriggersRX(0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 1u, 0u, 1u, 1u, 3u, 2u, 65535u, 0u, 65535u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 0u, 1u, 0u, 1u, 1u, 3u, 2u, 65535u, 0u, 65535u);
				// 268435455 is 0x0FFFFFFF, so the low 28 channel bits are set.
				uint channelmask = 268435455u;
				// Buffer of 4194304 (4 x 1024 x 1024) samples, trigger position 50, sample rate
				// 100000000, with external clocking and compression both off.
				StartCaptureRX(4194304u, 50, 100000000f, channelmask, 0, 0);
				// Starting at 1 makes the loop run at least once; it ends only when
				// CaptureStatusRX writes 0 to running.
				byte running = 1;
				while (running != 0)
				{
					byte full = 0;
					byte triggered = 0;
					CaptureStatusRX(ref full, ref triggered, ref running);
					PrintOutput("CaptureStatus Full:" + Conversion.Str(full) + "  Triggered:" + Conversion.Str(triggered) + "  Running:" + Conversion.Str(running));
				}
				long numberOfSamples = 0L;
				long triggerPosition = 0L;
				// EndCaptureRX must follow the polling loop, because SampleData below reads from
				// the finished capture.
				EndCaptureRX(ref numberOfSamples, ref triggerPosition);
				PrintOutput("Number Of Samples:" + Conversion.Str(numberOfSamples) + " Trigger Sample Position:" + Conversion.Str(triggerPosition));
				// The bounds are inclusive, so samples 0 through 4, five in all, are printed in
				// hex.
				for (long sample = 0L; sample <= 4L; sample++)
				{
					PrintOutput("Sample " + sample.ToString() + " =" + Conversion.Hex(SampleData(sample)));
				}
				// Searches from sample 1234567 with mask 65535, the low 16 bits, and direction 1.
				FindNextEdge(1234567L, 65535u, 1u);
			}
		}
	}
}
