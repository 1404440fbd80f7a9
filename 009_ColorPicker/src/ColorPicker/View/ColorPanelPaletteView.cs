/*
 * Extends the titled color panel with ten more color lists, each shown by its own items control in
 * the template. Each list is created empty in the constructor and stays the same object for the
 * control's lifetime. Colors added through the AddPalettecolors methods before the template is
 * applied still appear once OnApplyTemplate binds each named part to its list, and later additions
 * appear through the collection's change notifications. The base class's list, title and recent
 * flag keep working alongside these lists, but the recent flag is pushed only into the base list,
 * not into these ten.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace ColorPicker.View
{
	public class ColorPanelPaletteView : ColorPanelView
	{
		/// <summary>
		/// Each list backs the template part with the matching number, e.g. list 3 feeds
		/// icPaletteColors3, so fields, properties, add methods and part names must keep the same
		/// numbering.
		/// </summary>
		private ObservableCollection<ColorView> _paletteColorView1;

		private ObservableCollection<ColorView> _paletteColorView2;

		private ObservableCollection<ColorView> _paletteColorView3;

		private ObservableCollection<ColorView> _paletteColorView4;

		private ObservableCollection<ColorView> _paletteColorView5;

		private ObservableCollection<ColorView> _paletteColorView6;

		private ObservableCollection<ColorView> _paletteColorView7;

		private ObservableCollection<ColorView> _paletteColorView8;

		private ObservableCollection<ColorView> _paletteColorView9;

		private ObservableCollection<ColorView> _paletteColorView10;

		/// <summary>
		/// Template parts stay null until OnApplyTemplate looks them up. They also stay null if the
		/// template lacks a part or the part is not an ItemsControl.
		/// </summary>
		private ItemsControl icPaletteColors1;

		private ItemsControl icPaletteColors2;

		private ItemsControl icPaletteColors3;

		private ItemsControl icPaletteColors4;

		private ItemsControl icPaletteColors5;

		private ItemsControl icPaletteColors6;

		private ItemsControl icPaletteColors7;

		private ItemsControl icPaletteColors8;

		private ItemsControl icPaletteColors9;

		private ItemsControl icPaletteColors10;

		/// <summary>
		/// These accessors expose the live lists, so callers may also add or remove items directly
		/// and the bound items controls follow.
		/// </summary>
		public ObservableCollection<ColorView> PaletteColorView1 => this._paletteColorView1;

		public ObservableCollection<ColorView> PaletteColorView2 => this._paletteColorView2;

		public ObservableCollection<ColorView> PaletteColorView3 => this._paletteColorView3;

		public ObservableCollection<ColorView> PaletteColorView4 => this._paletteColorView4;

		public ObservableCollection<ColorView> PaletteColorView5 => this._paletteColorView5;

		public ObservableCollection<ColorView> PaletteColorView6 => this._paletteColorView6;

		public ObservableCollection<ColorView> PaletteColorView7 => this._paletteColorView7;

		public ObservableCollection<ColorView> PaletteColorView8 => this._paletteColorView8;

		public ObservableCollection<ColorView> PaletteColorView9 => this._paletteColorView9;

		public ObservableCollection<ColorView> PaletteColorView10 => this._paletteColorView10;

		public ColorPanelPaletteView()
		{
            this._paletteColorView1 = new ObservableCollection<ColorView>();
            this._paletteColorView2 = new ObservableCollection<ColorView>();
            this._paletteColorView3 = new ObservableCollection<ColorView>();
            this._paletteColorView4 = new ObservableCollection<ColorView>();
            this._paletteColorView5 = new ObservableCollection<ColorView>();
            this._paletteColorView6 = new ObservableCollection<ColorView>();
            this._paletteColorView7 = new ObservableCollection<ColorView>();
            this._paletteColorView8 = new ObservableCollection<ColorView>();
            this._paletteColorView9 = new ObservableCollection<ColorView>();
            this._paletteColorView10 = new ObservableCollection<ColorView>();
            this.icPaletteColors1 = null;
            this.icPaletteColors2 = null;
            this.icPaletteColors3 = null;
            this.icPaletteColors4 = null;
            this.icPaletteColors5 = null;
            this.icPaletteColors6 = null;
            this.icPaletteColors7 = null;
            this.icPaletteColors8 = null;
            this.icPaletteColors9 = null;
            this.icPaletteColors10 = null;
			// This runs after the base constructor has set its own key, so the default style is
			// looked up for this type and must supply the numbered parts.
			this.DefaultStyleKey = typeof(ColorPanelPaletteView);
		}

		public override void OnApplyTemplate()
		{
			// The base call binds the base list and title first; the palette parts are then
			// resolved independently of it.
			base.OnApplyTemplate();
			this.icPaletteColors1 = (this.GetTemplateChild("icPaletteColors1") as ItemsControl);
			this.icPaletteColors2 = (this.GetTemplateChild("icPaletteColors2") as ItemsControl);
			this.icPaletteColors3 = (this.GetTemplateChild("icPaletteColors3") as ItemsControl);
			this.icPaletteColors4 = (this.GetTemplateChild("icPaletteColors4") as ItemsControl);
			this.icPaletteColors5 = (this.GetTemplateChild("icPaletteColors5") as ItemsControl);
			this.icPaletteColors6 = (this.GetTemplateChild("icPaletteColors6") as ItemsControl);
			this.icPaletteColors7 = (this.GetTemplateChild("icPaletteColors7") as ItemsControl);
			this.icPaletteColors8 = (this.GetTemplateChild("icPaletteColors8") as ItemsControl);
			this.icPaletteColors9 = (this.GetTemplateChild("icPaletteColors9") as ItemsControl);
			this.icPaletteColors10 = (this.GetTemplateChild("icPaletteColors10") as ItemsControl);
			// A missing part is skipped without error; its list still fills, but nothing displays
			// it.
			if (this.icPaletteColors1 != null)
			{
                this.icPaletteColors1.ItemsSource = this.PaletteColorView1;
			}
			if (this.icPaletteColors2 != null)
			{
                this.icPaletteColors2.ItemsSource = this.PaletteColorView2;
			}
			if (this.icPaletteColors3 != null)
			{
                this.icPaletteColors3.ItemsSource = this.PaletteColorView3;
			}
			if (this.icPaletteColors4 != null)
			{
                this.icPaletteColors4.ItemsSource = this.PaletteColorView4;
			}
			if (this.icPaletteColors5 != null)
			{
                this.icPaletteColors5.ItemsSource = this.PaletteColorView5;
			}
			if (this.icPaletteColors6 != null)
			{
                this.icPaletteColors6.ItemsSource = this.PaletteColorView6;
			}
			if (this.icPaletteColors7 != null)
			{
                this.icPaletteColors7.ItemsSource = this.PaletteColorView7;
			}
			if (this.icPaletteColors8 != null)
			{
                this.icPaletteColors8.ItemsSource = this.PaletteColorView8;
			}
			if (this.icPaletteColors9 != null)
			{
                this.icPaletteColors9.ItemsSource = this.PaletteColorView9;
			}
			if (this.icPaletteColors10 != null)
			{
                this.icPaletteColors10.ItemsSource = this.PaletteColorView10;
			}
		}

		/// <summary>
		/// Unlike the base AddColor, these add the item as given: there is no null check, no
		/// Margin, and no IsRecent copied from the panel.
		/// </summary>
		public void AddPalettecolors1(ColorView colors)
		{
			this.PaletteColorView1.Add(colors);
		}

		public void AddPalettecolors2(ColorView colors)
		{
			this.PaletteColorView2.Add(colors);
		}

		public void AddPalettecolors3(ColorView colors)
		{
			this.PaletteColorView3.Add(colors);
		}

		public void AddPalettecolors4(ColorView colors)
		{
			this.PaletteColorView4.Add(colors);
		}

		public void AddPalettecolors5(ColorView colors)
		{
			this.PaletteColorView5.Add(colors);
		}

		public void AddPalettecolors6(ColorView colors)
		{
			this.PaletteColorView6.Add(colors);
		}

		public void AddPalettecolors7(ColorView colors)
		{
			this.PaletteColorView7.Add(colors);
		}

		public void AddPalettecolors8(ColorView colors)
		{
			this.PaletteColorView8.Add(colors);
		}

		public void AddPalettecolors9(ColorView colors)
		{
			this.PaletteColorView9.Add(colors);
		}

		public void AddPalettecolors10(ColorView colors)
		{
			this.PaletteColorView10.Add(colors);
		}
	}
}
