using System;
using System.Drawing;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Asks for a whole number between <see cref="MinimumValue"/> and <see cref="MaximumValue"/>
	/// (the page to go to, the zoom). On OK a value outside them is an error the user must mend,
	/// or, with <see cref="ForceInvalidValue"/>, is forced to the nearest of them.
	/// </summary>
	internal class SetValueForm : HelpForm
	{
		private readonly Label lblValue = new Label { Name = "lblValue", Location = new Point( 12, 15 ), Size = new Size( 120, 18 ) };
		private readonly NumericUpDownWithSelect nudValue = new NumericUpDownWithSelect { Name = "nudValue", NumericOnly = true, Location = new Point( 136, 12 ), Size = new Size( 80, 20 ), Minimum = 0, Maximum = int.MaxValue };
		private readonly Button cmdOK = new Button { Name = "cmdOK", Text = "OK", Location = new Point( 12, 46 ) };
		private readonly Button cmdCancel = new Button { Name = "cmdCancel", Text = "Cancel", Location = new Point( 93, 46 ), DialogResult = DialogResult.Cancel };
		private readonly Button cmdHelp = new Button { Name = "cmdHelp", Text = "&Help", Location = new Point( 174, 46 ) };
		private int m_nMinimum;
		private int m_nMaximum = int.MaxValue;

		public SetValueForm( string strTitle, string strLabel, ReportViewerRes.HelpIDs eHelpId ) : base( ( int )eHelpId )
		{
			Name = "SetValueForm";
			Text = strTitle;
			lblValue.Text = strLabel;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size( 261, 81 );
			Controls.AddRange( new Control[] { lblValue, nudValue, cmdOK, cmdCancel, cmdHelp } );
			AcceptButton = cmdOK;
			CancelButton = cmdCancel;
			cmdOK.Click += cmdOK_Click;
			cmdHelp.Click += delegate { ShowHelp(); };
		}

		public int Value
		{
			get { return ( int )nudValue.Value; }
			set { nudValue.Value = value; }
		}

		public int MinimumValue
		{
			get { return m_nMinimum; }
			set { m_nMinimum = value; }
		}

		public int MaximumValue
		{
			get { return m_nMaximum; }
			set { m_nMaximum = value; }
		}

		/// <summary>Forces a value outside the limits to the nearest limit instead of refusing it.</summary>
		public bool ForceInvalidValue { get; set; }

		private void cmdOK_Click( object sender, EventArgs e )
		{
			if( Value < m_nMinimum || Value > m_nMaximum )
			{
				if( !ForceInvalidValue )
				{
					ReportViewerRes.ShowInvalidValueError( m_nMinimum, m_nMaximum );
					nudValue.Focus();
					return;
				}
				Value = Math.Max( m_nMinimum, Math.Min( m_nMaximum, Value ) );
			}
			DialogResult = DialogResult.OK;
		}
	}
}
