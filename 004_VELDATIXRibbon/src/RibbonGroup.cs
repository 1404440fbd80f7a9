using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using VELDATIX.Ribbon.Common;

namespace VELDATIX.Ribbon
{
  /// <summary>
  /// Класс, реализующий группу на ленте
  /// </summary>
  [LicenseProvider(typeof(VELDATIXLicenseProvider))]
  public class RibbonGroup: RibbonBaseItemsHost
  {
    #region Константы, команды
    /// <summary>
    /// Name of the template part that must be a Panel. OnApplyTemplate casts it directly, so any
    /// other element type throws there.
    /// </summary>
    private const string TEMPLATE_PART_ITEMSHOST = "PART_ItemsHost";
    /// <summary>
    /// Step in device-independent pixels for one left or right scroll. MoveLeft and MoveRight
    /// shorten it near the ends.
    /// </summary>
    private const double MOVE_OFFSET = 200.0;
    public static RoutedCommand OffsetLeftCommand = new RoutedCommand(Properties.Resources.strCommandMoveLeft, typeof(RibbonGroup));
    public static RoutedCommand OffsetRightCommand = new RoutedCommand(Properties.Resources.strCommandMoveRight, typeof(RibbonGroup));
    private Panel mItemsHost = null;
    /// <summary>
    /// True while no scroll animation is running. It is cleared when an animation starts and set
    /// again only in the Completed handlers, so only one animation runs at a time.
    /// </summary>
    private bool mFlagAnimate = true;

  
    #endregion
    #region Конструкторы, методы
      /// <summary>
    /// Конструктор класса
    /// </summary>
    static RibbonGroup()
    {
      FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RibbonGroup), new FrameworkPropertyMetadata(typeof(RibbonGroup)));
      CommandManager.RegisterClassCommandBinding(
        typeof(RibbonGroup),
        new CommandBinding(OffsetLeftCommand, OnMoveLeft));
      CommandManager.RegisterClassCommandBinding(
        typeof(RibbonGroup),
        new CommandBinding(OffsetRightCommand, OnMoveRight));
    }







    /// <summary>
    /// Конструктор класса
    /// </summary>
    public RibbonGroup()
      : base()
    {
      mItemsHost = null;
      mFlagAnimate = true;
    }

    /// <summary>
    /// Изменился размер окна. При уменьшении размера ленты, сворачиваем минимизируемые панели
    /// </summary>
    /// <param name="d">Группа</param>
    /// <param name="e">Аргументы</param>
    private void OnParentSizeChanged(object d, SizeChangedEventArgs e)
    {
      // Height-only changes are ignored. The second argument is true only when the window got
      // narrower.
      if (e.NewSize.Width != e.PreviousSize.Width)
        MinimizeItems(e.NewSize, (e.PreviousSize.Width > e.NewSize.Width));
    }


    /// <summary>
    /// Метод обработки перехода влево
    /// </summary>
    /// <param name="d">Контрол</param>
    /// <param name="e">Аргументы события</param>
    private static void OnMoveLeft(object d, ExecutedRoutedEventArgs e)
    {
      // The class binding is registered for RibbonGroup, so the sender is expected to be a
      // RibbonGroup.
      var ribbonGroup = d as RibbonGroup;
      ribbonGroup.MoveLeft();
    }

    /// <summary>
    /// Метод обработки перехода вправо
    /// </summary>
    /// <param name="d">Контрол</param>
    /// <param name="e">Аргументы события</param>
    private static void OnMoveRight(object d, ExecutedRoutedEventArgs e)
    {
      var ribbonGroup = d as RibbonGroup;
      ribbonGroup.MoveRight();
    }

    /// <summary>
    /// Метод перехода влево
    /// </summary>
    private void MoveLeft()
    {
      // Canvas.Left is zero or negative once scrolled right. Adding one step gives the position
      // after a full step left.
      double newLeftOffset = (double)mItemsHost.GetValue(Canvas.LeftProperty) + MOVE_OFFSET;
      // A full step is used while the new position is still negative; otherwise only the distance
      // back to zero. For example, Left -500 gives 200, Left -120 gives 120, and Left 0 gives 0,
      // which starts no animation.
      double toValue = (newLeftOffset < 0) ? MOVE_OFFSET : Math.Abs(newLeftOffset - MOVE_OFFSET);
      AnimateOffsetItems(toValue, (toValue > 0));
    }

    /// <summary>
    /// Метод перехода вправо
    /// </summary>
    private void MoveRight()
    {
      // This is the scrolled distance plus one step.
      double newLeftOffset = Math.Abs((double)mItemsHost.GetValue(Canvas.LeftProperty)) + MOVE_OFFSET;
      // Right edge of the host in its parent's coordinates.
      double maxOffset = (double)mItemsHost.GetValue(Canvas.LeftProperty) + mItemsHost.ActualWidth;
      // Requires both the host's parent and that parent's parent to be FrameworkElements. The
      // outer one's width is the visible area.
      double parentWidth = ((((mItemsHost.Parent as FrameworkElement).Parent) as FrameworkElement).ActualWidth);
      // A full step is used while more than the visible width remains to the right; otherwise only
      // the rest. For example, with host 1000 and visible 400, Left 0 gives 200, and Left -400
      // gives |600 - 400| = 200. The value is negated below to move left.
      double toValue = (Math.Abs(newLeftOffset - mItemsHost.ActualWidth) > parentWidth) ? MOVE_OFFSET:  Math.Abs(maxOffset - parentWidth);
      AnimateOffsetItems(-toValue, (toValue > 0));
    }

    /// <summary>
    /// Метод возвращает анимацию для перемещения влево
    /// </summary>
    /// <param name="toValue">Смещение</param>
    /// <returns>Анимация</returns>
    private DoubleAnimation GetDoubleAnimationMoveLeft(double toValue)
    {
      var animation = new DoubleAnimation();
      // By makes this a relative shift from the current Canvas.Left, which both MoveLeft and
      // MoveRight rely on.
      animation.By = toValue;
      animation.Duration = TimeSpan.FromSeconds(0.3);
      animation.DecelerationRatio = 0.1;
      animation.SpeedRatio = 0.8;
      animation.Completed += new EventHandler(OnAnimationMoveLeftCompleted   );
      return animation;
    }

    /// <summary>
    /// Метод возвращает анимацию для перемещения вправо
    /// </summary>
    /// <param name="toValue">Смещение</param>
    /// <returns>Анимация</returns>
      private DoubleAnimation GetDoubleAnimationMoveRight(double toValue)
    {
        var animation = new DoubleAnimation();
        // To makes this an absolute target. MeasureOverride uses it with 0 to snap back to the
        // start.
        animation.To = toValue;
      animation.Duration = TimeSpan.FromSeconds(0.3);
      animation.DecelerationRatio = 0.1;
      animation.SpeedRatio = 0.8;
        animation.Completed += new EventHandler(OnAnimationMoveRightCompleted  );
      return animation;
    }




    /// <summary>
    /// Метод анимирует элементы в левую или правую сторону.
    /// </summary>
    /// <param name="toValue">Смещение</param>
    /// <param name="smallChange">Нужна ли анимация</param>
    private void AnimateOffsetItems(double toValue, bool smallChange)
    {
      // The request is dropped when an animation is already running or when the shift is not
      // positive.
      if ((mFlagAnimate) && (smallChange))
      {
        mFlagAnimate = false;
        mItemsHost.BeginAnimation(Canvas.LeftProperty,GetDoubleAnimationMoveLeft(toValue));
      }
    }

    /// <summary>
    /// Метод анимирует элементы в левую или правую сторону.
    /// </summary>
    /// <param name="toValue">Смещение</param>
    /// <param name="smallChange">Нужна ли анимация</param>
    private void MoveItemsTo(double toValue, bool smallChange)
    {
      if ((mFlagAnimate) && (smallChange))
      {
        mFlagAnimate = false;
        mItemsHost.BeginAnimation(Canvas.LeftProperty, GetDoubleAnimationMoveRight(toValue));
      }
    }

    /// <summary>
    /// Метод синхронизирует cлужебные переменные, осле окончания анимации влево
    /// </summary>
    /// <param name="d">Группа</param>
    /// <param name="e">Аргументы события</param>
    private void OnAnimationMoveLeftCompleted(object d, EventArgs e)
    {
      mFlagAnimate = true;
    }


    /// <summary>
    /// Метод синхронизирует служебные переменные, после окончания анимации вправо
    /// </summary>
    /// <param name="d">Группа</param>
    /// <param name="e">Аргументы события</param>
    private void OnAnimationMoveRightCompleted(object d, EventArgs e)
    {
      mFlagAnimate = true;
    }
    #endregion


    #region Переопределенные методы

    /// <summary>
    /// Переопределенный метод, вызываемый при применении шаблона
    /// </summary>
    public override void OnApplyTemplate()
    {
      base.OnApplyTemplate();
      mItemsHost = (Panel)GetTemplateChild(TEMPLATE_PART_ITEMSHOST);
      // A fresh transform is given to the host. Scrolling itself animates Canvas.Left, not this
      // transform.
      mItemsHost.RenderTransform = new TranslateTransform();
      // The window subscription is made only if the group is already in a window when the template
      // is applied.
      Window w = Window.GetWindow(this);
      if (w != null)
        w.SizeChanged += new SizeChangedEventHandler(OnParentSizeChanged);
    }
    /// <summary>
    /// Метод измеряет размеры
    /// </summary>
    /// <param name="constraint">Ограничения разинов</param>
    /// <returns>Размер</returns>
    protected override Size MeasureOverride(Size constraint)
    {
      Size s = base.MeasureOverride(constraint);
      // The slider is shown only when the host's content is wider than the measured group width.
      ShowSlider = s.Width < mItemsHost.ActualWidth;
      if (!ShowSlider)
        MoveItemsTo(0, true);
      if (s.Width > this.ActualWidth)
      {
        // Right edge of the content; a positive gap to the measured width is closed by shifting
        // right.
        double maxOffset = (double)mItemsHost.GetValue(Canvas.LeftProperty) + mItemsHost.ActualWidth;
        AnimateOffsetItems(s.Width - maxOffset, ((s.Width - maxOffset) > 0));
      }
      return s;
    }

    #region Свойства, DependencyProperty

    public bool ShowSlider
    {
      get { return (bool)GetValue(ShowSliderProperty); }
      internal set { SetValue(ShowSliderProperty, value); }
    }

    public static readonly DependencyProperty ShowSliderProperty = DependencyProperty.Register("ShowSlider", typeof(bool), typeof(RibbonGroup),
                                                                    new PropertyMetadata(false));
    #endregion
    #endregion

    #region Методы, связанные с минимизацией панели
    /// <summary>
    /// Метод возвраищает минимальну панель
    /// </summary>
    /// <param name="min">Параметр минимальности</param>
    /// <returns>Панель панели</returns>
    private RibbonBar GetMinimalRibbonBar(bool min)
    {
      // The result is the narrowest bar by DesiredSize whose Minimize equals min. It is null when
      // none match, and the first match wins ties.
      RibbonBar minPanel = null;
      foreach (var item in Items)
      {
        RibbonBar ribbonBar = item as RibbonBar;
        if (ribbonBar != null)
        {
          if (ribbonBar.Minimize.Equals(min))
          {
            if (minPanel == null)
              minPanel = ribbonBar;
            if (ribbonBar.DesiredSize.Width < minPanel.DesiredSize.Width)
              minPanel = ribbonBar;
          }
        }
      }

      return minPanel;
    }

    /// <summary>
    /// Метод минимизирует панели,если она не помещаются в размер ленты
    /// </summary>
    /// <param name="s">Размер</param>
    /// <param name="minimize">Минимизировать</param>
    private void MinimizeItems(Size s, bool minimize)
    {
      Dictionary<int, double> collapsedWidthPanel = new Dictionary<int, double>();
      Dictionary<int, double> expandedWidthPanel = new Dictionary<int, double>();
      List<int> minimizedParnels = new List<int>();
      double normWidth = 0.0;
      double totalNormWidth = 0.0;
      double totalMinWidth = 0.0;
      // First pass: sum the widths of all bars in their current state.
      for (int i = 0; i < Items.Count; i++)
      {
        var ribbonBar = Items[i] as RibbonBar;
        if (ribbonBar != null)
        {
          ribbonBar.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
          totalMinWidth += ribbonBar.DesiredSize.Width;
        }
      }
      // When shrinking and the current widths already fit, nothing changes.
      if ((totalMinWidth < s.Width) && (minimize))
        return;
      for (int i = 0; i < Items.Count; i++)
      {
        var ribbonBar = Items[i] as RibbonBar;
        if (ribbonBar != null)
        {
          // Each bar is measured collapsed, then expanded. The collapsed width goes into
          // collapsedWidthPanel and the expanded width into expandedWidthPanel, and every bar is
          // left with Minimize false.
          ribbonBar.Minimize = true;
          ribbonBar.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
          collapsedWidthPanel.Add(i, ribbonBar.DesiredSize.Width);
          ribbonBar.Minimize = false;
          ribbonBar.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
          expandedWidthPanel.Add(i, ribbonBar.DesiredSize.Width);
          normWidth += ribbonBar.DesiredSize.Width;
        }
      }
      totalNormWidth = normWidth;
      // A positive value means the expanded bars overflow the given width.
      if (normWidth - s.Width > 0)
      { 
        while (true)
      {
        int i = -1;
        double k = double.MaxValue;
        // This picks the narrowest expanded bar not yet chosen. Because the comparison is <=, a
        // tie goes to the later index.
        foreach (int j in expandedWidthPanel.Keys)
        {
          int p = j;
          if ((expandedWidthPanel[p] <= k) && (!minimizedParnels.Contains(p)))
          {
            k = expandedWidthPanel[p];
            i = p;
          }
        }
         if (i == -1)
         {
           break;
         }
        // Example: expanded widths 300, 200 and 250 (750) with a width of 500. Bar 1 is chosen
        // first, and the width saved by collapsing it is subtracted. The loop stops once the total
        // is at most 500, and the bar that got it there is added to the list too.
        normWidth -= expandedWidthPanel[i] - collapsedWidthPanel[i];
        minimizedParnels.Add(i);
        if (normWidth <= s.Width)
        {
          break;
        }
      }
      }
      // Only the listed bars are collapsed; all others stay expanded from the second pass.
      foreach (int j in minimizedParnels)
      {
        int p = j;
        if (p >= 0)
        {
          RibbonBar ribbonBar = Items[p] as RibbonBar;
          if (ribbonBar != null)
            ribbonBar.Minimize = true;
        }
      }
    }
    #endregion
  }
}
