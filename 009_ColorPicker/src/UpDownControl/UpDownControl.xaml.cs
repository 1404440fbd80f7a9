/*
 * Numeric spin box: a text box holds the number, up and down buttons step it, and Value mirrors
 * the last text that parsed inside MinValue..MaxValue. _prevString remembers that last accepted
 * text so out-of-range or non-numeric input can be rolled back. Typed text is checked on each
 * change, but an out-of-range entry is only rolled back through UpdateValue: when the box loses
 * focus, the pointer leaves it, or a button is pressed. Both bounds default to 0, so until they
 * are set the only accepted value is 0.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace UpDownControl
{
	public partial class UpDownControl : UserControl
	{
		public static readonly DependencyProperty MinValueProperty = DependencyProperty.Register("MinValue", typeof(int), typeof(UpDownControl), new UIPropertyMetadata(0, MinValuePropertyChangedCallback));

		public static readonly DependencyProperty MaxValueProperty = DependencyProperty.Register("MaxValue", typeof(int), typeof(UpDownControl), new UIPropertyMetadata(0));

		public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(int), typeof(UpDownControl), new UIPropertyMetadata(0, ValuePropertyChangedCallback));

        /// <summary>
        /// This is the last text accepted as in range. Every rollback returns to it, and it must
        /// always parse as an int.
        /// </summary>
        private string _prevString = "0";
        private System.Timers.Timer setValueTimer = new System.Timers.Timer(500.0);
        [method: MethodImpl(MethodImplOptions.Synchronized)]
        public event EventHandler ValueChanged;

        private DateTime time = DateTime.Now;

		public int MinValue
		{
			get
			{
				return (int)this.GetValue(MinValueProperty);
			}
			set
			{
				this.SetValue(MinValueProperty, value);
			}
		}

		public int MaxValue
		{
			get
			{
				return (int)this.GetValue(MaxValueProperty);
			}
			set
			{
				this.SetValue(MaxValueProperty, value);
			}
		}

		public int Value
		{
			get
			{
				return (int)this.GetValue(ValueProperty);
			}
			set
			{
				this.SetValue(ValueProperty, value);
			}
		}

		public UpDownControl()
		{
            this.ValueChanged = null;
            this.InitializeComponent();
            // Properties from markup are applied after the constructor runs, so this sees the
            // defaults and the box starts at 0.
            this.txtNumber.Text = this.Value.ToString();
            ButtonDown buttonDown = new ButtonDown();
            this._prevString = this.MinValue.ToString();
		}

		private void UpDownControl_OnValueChanged(int value)
		{
			this.ChangedValue(value);
		}

		/// <summary>
		/// The text is replaced with value only while the current text parses to a number below
		/// MaxValue; value itself is not range-checked.
		/// </summary>
		private void ChangedValue(int value)
		{
			if (int.Parse(this.txtNumber.Text) < this.MaxValue)
			{
				this.txtNumber.Text = value.ToString();
			}
		}

		private void txtNumber_TextChanged(object sender, TextChangedEventArgs e)
		{
            // Empty text is left alone so the user can clear the box before typing.
            if (!string.IsNullOrEmpty(this.txtNumber.Text))
            {
                int num;
                // Non-numeric input reverts to the last accepted text. num is then 0, so the range
                // test below checks 0, not the reverted value.
                if (!int.TryParse(this.txtNumber.Text, out num))
                {
                    this.txtNumber.Text = this._prevString;
                }
                else
                {
                    // Rewriting the parsed number normalizes input such as 007 to 7.
                    this.txtNumber.Text = num.ToString();
                }
                // In-range text is accepted at once. Out-of-range text, e.g. 300 with a 0..255
                // range, stays visible while Value keeps its old number.
                if (num >= this.MinValue && num <= this.MaxValue)
                {
                    this._prevString = this.txtNumber.Text;
                    this.Value = int.Parse(this.txtNumber.Text);
                }
                // ValueChanged is raised on every non-empty edit, whether or not Value changed.
                if (this.ValueChanged != null)
                {
                    this.ValueChanged(this, EventArgs.Empty);
                }
                // Rewriting Text resets the caret, so it is moved back to the end.
                this.txtNumber.Select(this.txtNumber.Text.Length, 0);
            }
		}

		private static void MinValuePropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			UpDownControl upDownControl = d as UpDownControl;
            if (upDownControl != null)
            {
            }
		}

		/// <summary>
		/// Values set from code bypass the range checks and overwrite both the text and the
		/// rollback text. The text change then also runs txtNumber_TextChanged.
		/// </summary>
		private static void ValuePropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
            UpDownControl upDownControl = d as UpDownControl;
            if (upDownControl != null)
            {
                int num;
                if (int.TryParse(e.NewValue.ToString(), out num))
                {
                    upDownControl.txtNumber.Text = num.ToString();
                    upDownControl._prevString = num.ToString();
                }
            }
		}

		private void btnUp_Click(object sender, EventArgs e)
		{
			// Steps only while below MaxValue, so with a 0..10 range the value 10 stays 10.
			// Non-numeric or empty text is left as it is.
			int num;
			if (int.TryParse(this.txtNumber.Text, out num) && num < this.MaxValue)
			{
				this.txtNumber.Text = (num + 1).ToString();
			}
            this.UpdateValue();
		}

		private void btnDown_Click(object sender, EventArgs e)
		{
			// This mirrors btnUp_Click: it steps only while above MinValue, so with a 0..10 range
			// the value 0 stays 0.
			int num;
			if (int.TryParse(this.txtNumber.Text, out num) && num > this.MinValue)
			{
				this.txtNumber.Text = (num - 1).ToString();
			}
            this.UpdateValue();
		}

		private void txtNumber_GotFocus(object sender, RoutedEventArgs e)
		{
		}

		private void txtNumber_LostFocus(object sender, RoutedEventArgs e)
		{
            this.UpdateValue();
		}

		/// <summary>
		/// Moving the pointer off the box commits the text, the same as losing focus.
		/// </summary>
		private void txtNumber_MouseLeave(object sender, MouseEventArgs e)
		{
            this.UpdateValue();
		}

		/// <summary>
		/// Commits the text. In range, it becomes Value; out of range, both the text and Value roll
		/// back, e.g. with range 0..255, last accepted 25 and typed 300, both return to 25.
		/// Non-numeric text is left untouched.
		/// </summary>
		private void UpdateValue()
		{
            int value;
            if (int.TryParse(this.txtNumber.Text, out value))
            {
                if (value < this.MinValue || value > this.MaxValue)
                {
                    this.txtNumber.Text = this._prevString;
                    this.Value = int.Parse(this._prevString);
                }
                else
                {
                    this.Value = value;
                }
            }
		}
	}
}
