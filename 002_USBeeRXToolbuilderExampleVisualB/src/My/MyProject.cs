/*
 * Program entry point that enables visual styles and runs the default Form1. Form1 comes from a
 * per-thread forms provider that builds the form on first use and builds a new one after the old
 * one is disposed.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace USBeeRXToolbuilderExampleVisualBasic.My
{
	[StandardModule]
	[HideModuleName]
	internal sealed class MyProject
	{
		[EditorBrowsable(EditorBrowsableState.Never)]
		[MyGroupCollection("System.Windows.Forms.Form", "Create__Instance__", "Dispose__Instance__", "My.MyProject.Forms")]
		internal sealed class MyForms
		{
			public Form1 m_Form1;

			public Form1 Form1
			{
				[DebuggerNonUserCode]
				get
				{
					// The field is overwritten on every read, so after Form1 is closed and
					// disposed the next read yields a fresh form with empty output.
					m_Form1 = Create__Instance__(m_Form1);
					return m_Form1;
				}
			}

			[DebuggerHidden]
			private static T Create__Instance__<T>(T Instance) where T : Form, new()
			{
				if (Instance == null || Instance.IsDisposed)
				{
					return new T();
				}
				return Instance;
			}
		}

		/// <summary>
		/// Each thread gets its own provider and therefore its own Form1, so a test thread never
		/// sees the form created on another thread.
		/// </summary>
		[ThreadStatic]
		private static MyForms m_MyFormsObjectProvider;

		internal static MyForms Forms
		{
			[DebuggerHidden]
			get
			{
				if (m_MyFormsObjectProvider == null)
				{
					m_MyFormsObjectProvider = new MyForms();
				}
				return m_MyFormsObjectProvider;
			}
		}

		[STAThread]
		[DebuggerHidden]
		internal static void Main(string[] Args)
		{
			Application.EnableVisualStyles();
			// Run blocks until Form1 closes.
			Application.Run(Forms.Form1);
		}
	}
}
