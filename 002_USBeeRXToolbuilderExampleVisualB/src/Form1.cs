/*
 * A window with a multiline output box above one button, where clicking the button runs the
 * toolbuilder example routine once, and the tests read what that run printed from OutputText.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace USBeeRXToolbuilderExampleVisualBasic
{
	[DesignerGenerated]
	public class Form1 : Form
	{
		[AccessedThroughProperty("OutputText")]
		private TextBox _OutputText;

		[AccessedThroughProperty("Button1")]
		private Button _Button1;

		internal virtual TextBox OutputText
		{
			[DebuggerNonUserCode]
			get
			{
				return _OutputText;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode]
			set
			{
				_OutputText = value;
			}
		}

		internal virtual Button Button1
		{
			[DebuggerNonUserCode]
			get
			{
				return _Button1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode]
			set
			{
				// The handler is detached from the old button before the new one is stored, so
				// replacing Button1 never leaves Click wired to both buttons, and assigning null
				// only detaches it.
				EventHandler value2 = Button1_Click;
				if (_Button1 != null)
				{
					_Button1.Click -= value2;
				}
				_Button1 = value;
				if (_Button1 != null)
				{
					_Button1.Click += value2;
				}
			}
		}

		public Form1()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Button1 is assigned through its property, not its field, because the setter is what
		/// attaches Button1_Click.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			OutputText = new TextBox();
			Button1 = new Button();
			SuspendLayout();
			OutputText.Location = new Point(12, 12);
			OutputText.Multiline = true;
			OutputText.Name = "OutputText";
			OutputText.ScrollBars = ScrollBars.Vertical;
			OutputText.Size = new Size(560, 400);
			OutputText.TabIndex = 0;
			Button1.Location = new Point(12, 420);
			Button1.Name = "Button1";
			Button1.Size = new Size(560, 30);
			Button1.TabIndex = 1;
			Button1.Text = "Run Toolbuilder Example";
			Button1.UseVisualStyleBackColor = true;
			AutoScaleDimensions = new SizeF(6f, 13f);
			AutoScaleMode = AutoScaleMode.Font;
			ClientSize = new Size(584, 462);
			Controls.Add(Button1);
			Controls.Add(OutputText);
			Name = "Form1";
			Text = "Toolbuilder Example";
			ResumeLayout(false);
			PerformLayout();
		}

		/// <summary>
		/// The example runs synchronously on the thread raising the click, so the form stays
		/// unresponsive until it returns.
		/// </summary>
		private void Button1_Click(object sender, EventArgs e)
		{
			USBeeRXToolbuilderExampleVisualBasic.USBeeRXToolbuilderExample();
		}
	}
}
