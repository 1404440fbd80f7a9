using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using VELDATIX.Ribbon.Common;

namespace VELDATIX.Ribbon
{
    /// <summary>
    /// Класс, реализующий панель на ленте
    /// </summary>
   [LicenseProvider(typeof(VELDATIXLicenseProvider))]
    public class RibbonBar: RibbonBaseItemsHost
    {
        #region Константы, команды

        /// <summary>
        /// The routed command that raises OpenPopup on the bar it targets.
        /// </summary>
        public static RoutedCommand OpenPopupCommand = new RoutedCommand(Properties.Resources.strCommandOpenPopup, typeof(RibbonBar));

        #endregion
        #region Конструкторы, методы
            /// <summary>
            /// Конструктор класса
            /// </summary>
            static RibbonBar()
            {
                FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RibbonBar), new FrameworkPropertyMetadata(typeof(RibbonBar)));
                // The class binding makes every RibbonBar handle OpenPopupCommand without
                // per-instance bindings.
                CommandManager.RegisterClassCommandBinding(typeof(RibbonBar),new CommandBinding( OpenPopupCommand,OnOpenPopupHandle));
          
            }
            /// <summary>
            /// Конструктор класса
            /// </summary>
            public RibbonBar() 
                : base()
            {

            }
            
            /// <summary>
        /// Метод обработки команды раскрытия окна
        /// </summary>
        /// <param name="sender">Контрол</param>
        /// <param name="e">Аргументы события</param>
            public static void OnOpenPopupHandle(object sender, ExecutedRoutedEventArgs e)
            {
                // The sender is expected to be a RibbonBar because the binding is registered for
                // that class.
                var ribbonBar = sender as RibbonBar;
                ribbonBar.RaiseOpenPopupEvent();
            }
        #endregion
        #region Переопределенные методы



        #region Свойства, DependencyProperty
            
            /// <summary>
            /// Свойтсво, определяющее свернута ли панель 
            /// </summary>
            public bool Minimize
            {
                get { return (bool)GetValue(MinimizeProperty); }
                // Changing this value re-measures the parent through AffectsParentMeasure.
                // RibbonGroup.MinimizeItems sets it several times per bar while measuring.
                set { SetValue(MinimizeProperty, value); }
            }
            /// <summary>
            /// Свойство, определяющее необходимо ли показывать кноп для раскрытия панели
            /// </summary>
            public bool ShowPopupButton
            {
                get { return (bool)GetValue(ShowPopupButtonProperty); }
                // Defaults to true.
                set { SetValue(ShowPopupButtonProperty, value); }
            }
            /// <summary>
            /// Свойство, определяющее свернута ли панель
            /// </summary>


            public static readonly DependencyProperty MinimizeProperty = DependencyProperty.Register("Minimize", typeof(bool), typeof(RibbonBar),
                                                                         new FrameworkPropertyMetadata(false,FrameworkPropertyMetadataOptions.AffectsParentMeasure));
            
            /// <summary>
            /// Свойтсво, определяющее необходимо ли показывать кноп для раскрытия панели
            /// </summary>
            public static readonly DependencyProperty ShowPopupButtonProperty = DependencyProperty.Register("ShowPopupButton", typeof(bool), typeof(RibbonBar),
                                                                    new PropertyMetadata(true));

            /// <summary>
            /// Регистрация маршрутизируемого события
            /// </summary>
            public static readonly RoutedEvent OpenPopupEvent = EventManager.RegisterRoutedEvent("OpenPopup",
                                                                                 RoutingStrategy.Bubble,
                                                                                 typeof(RoutedEventHandler), typeof(RibbonBar));

            /// <summary>
            /// Событие раскрывающихся окна
            /// </summary>
            public event RoutedEventHandler OpenPopup
            {
                add { AddHandler(OpenPopupEvent, value); }
                remove { RemoveHandler(OpenPopupEvent, value); }
            }
            #endregion
            #endregion
            #region Методы, вызывающие событие
            /// <summary>
            /// Метод, вызывающий событие раскытия окна
            /// </summary>
            private void RaiseOpenPopupEvent()
            {
                // The event bubbles, so handlers on the RibbonGroup or higher up receive it.
                RoutedEventArgs newEventArgs = new RoutedEventArgs(OpenPopupEvent);
                RaiseEvent(newEventArgs);
            }
            #endregion

    }
}
