using System;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// A NumericUpDown that selects its whole value when it gets the focus, so that typing
	/// replaces it, and that with <see cref="NumericOnly"/> takes digits only.
	/// </summary>
	public class NumericUpDownWithSelect : System.Windows.Forms.NumericUpDown
	{
		private bool m_bNumericOnly;

		public bool NumericOnly
		{
			get
			{
				return m_bNumericOnly;
			}
			set
			{
				m_bNumericOnly = value;
			}
		}

		protected override void OnEnter( EventArgs e )
		{
			Select( 0, Text.Length );
			base.OnEnter( e );
		}

		protected override void OnTextBoxKeyPress( object source, KeyPressEventArgs e )
		{
			if( m_bNumericOnly && !char.IsDigit( e.KeyChar ) && !char.IsControl( e.KeyChar ) )
			{
				e.Handled = true;
				return;
			}
			base.OnTextBoxKeyPress( source, e );
		}
	}
}
