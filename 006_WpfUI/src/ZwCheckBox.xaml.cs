/*
 * A check box that draws its own checked and unchecked images and grays its text when disabled. It
 * registers its own IsChecked and IsEnabled dependency properties and hides the CheckBox ones with
 * new, so code holding the control as a CheckBox reaches the base properties instead. The change
 * callbacks restyle the control, and a left mouse release flips IsChecked only while this
 * IsEnabled is true.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

using Microsoft.Win32;

namespace WpfUI
{
  /// <summary>
  /// Interaction logic for ZwCheckBox.xaml
  /// </summary>
  public partial class ZwCheckBox : CheckBox
  {
    /// <summary>
    /// Defaults to false; the callback runs only when the value actually changes.
    /// </summary>
    public static readonly DependencyProperty IsCheckedProperty =
    DependencyProperty.Register
    ("IsChecked",
    typeof(bool),
    typeof(ZwCheckBox),
    new PropertyMetadata(false, OnIsCheckedChanged));

    public static readonly DependencyProperty IsEnabledProperty =
     DependencyProperty.Register
     ("IsEnabled",
     typeof(bool),
     typeof(ZwCheckBox),
     new PropertyMetadata(false, OnIsEnabledChanged));

    public new bool IsChecked
    {
      get { return (bool)GetValue(IsCheckedProperty); }
      set { SetValue(IsCheckedProperty, value); }
    }

    public new bool IsEnabled
    {
      get { return (bool)GetValue(IsEnabledProperty); }
      set { SetValue(IsEnabledProperty, value); }

    }
    private static void OnIsCheckedChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
    {
      ZwCheckBox control = obj as ZwCheckBox;

      if (control != null)
      {
        control.OnIsCheckedChanged();
      }

    }

    private void OnIsCheckedChanged()
    {

      // Swaps between the two brushes built in the constructor.
      Background = IsChecked ? m_ibChecked : m_ibUnCheck;
    }
    ImageBrush m_ibUnCheck;
    ImageBrush m_ibChecked;
    public ZwCheckBox()
    {
      InitializeComponent();
      m_ibUnCheck = new ImageBrush(ZwRes.ZwResInstance.ImgChkBoxUnCheck);
      m_ibChecked = new ImageBrush(ZwRes.ZwResInstance.ImgChkBoxChecked);
      // Callbacks do not run for the default false values, so the starting background and
      // foreground are set here.
      Background = IsChecked ? m_ibChecked : m_ibUnCheck;
      Foreground = IsEnabled ? Brushes.Black : Brushes.Gray;
    }

    protected override void OnMouseLeftButtonUp(MouseButtonEventArgs args)
    {
      args.Handled = true;
      // Tests this control's IsEnabled, not the base one.
      if (IsEnabled)
        IsChecked = !IsChecked;
      base.OnMouseLeftButtonUp(args);
    }

    private static void OnIsEnabledChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
    {
      ZwCheckBox control = obj as ZwCheckBox;

      if (control != null)
      {
        control.OnIsEnabledChanged();
      }

    }

    private void OnIsEnabledChanged()
    {

      Foreground = IsEnabled ? Brushes.Black : Brushes.Gray;
    }
  }
}
