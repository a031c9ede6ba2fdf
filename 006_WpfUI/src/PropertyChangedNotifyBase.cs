using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Media;
using System.Windows.Controls;
using System.Windows;

namespace WpfUI
{
  /// <summary>
  /// ViewModel base class.
  /// <para>
  /// This class provides INotifyPropertyChanged-derived support for ViewModel classes used with MVVM. 
  /// </para>
  /// </summary>
  /// 
  public abstract class PropertyChangedNotifyBase : INotifyPropertyChanged
  {

    /// <summary>
    /// Use this to directly notify when a property changes. You can can call this or trigger a notification by setting a property to a new value.
    /// </summary>
    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Calls to this method are removed from builds without the DEBUG symbol, so release code must
    /// not depend on anything it does.
    /// </summary>
    [DebuggerStepThrough]
    [Conditional("DEBUG")]
    public void VerifyPropertyName(string propertyName)
    {
      var propertyDescriptor = TypeDescriptor.GetProperties(this)[propertyName];
    }

    /// <summary>
    /// Does the grunt work of raising PropertyChanged.
    /// </summary>
    /// <param name="propertyName"></param>
    protected virtual void OnPropertyChanged(string propertyName)
    {
      // The handler is copied to a local first, so a subscriber leaving between the null check and
      // the call cannot cause a null reference.
      var setPropertyEvent = PropertyChanged;
      if (setPropertyEvent != null)
        setPropertyEvent(this, new PropertyChangedEventArgs(propertyName));
    }

  }

}
