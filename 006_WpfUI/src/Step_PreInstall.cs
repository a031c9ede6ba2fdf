/*
 * Holds the pre-install choices for binding: whether each component is selected, whether it can be
 * installed, and whether the agreement is checked. IsAgreeEnabled and IsInstallEnabled are derived
 * from these flags and read the backing fields directly. Every setter that feeds them therefore
 * also raises their change events. It follows the shared InstallStep only to refresh
 * Step_PreInstall_Enabled when InstallState changes.
 */
using System;
using System.ComponentModel;
using System.Media;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Media;

namespace WpfUI
{
  public class Step_PreInstall : PropertyChangedNotifyBase
  {
    InstallStep m_step;
    Brush m_DeployFG;
    public Step_PreInstall(InstallStep step)
    {
      m_step = step;
      m_step.PropertyChanged += new PropertyChangedEventHandler(StepPropertyChanged);
      // The deploy button brush is built once from the resource color and never rebuilt.
      m_DeployFG = new SolidColorBrush(ZwRes.ZwResInstance.ColorDeployBtnFG);
    }
    public void StepPropertyChanged(object sender, PropertyChangedEventArgs args)
    {

      if (args.PropertyName == "InstallState")
      {
        OnPropertyChanged("Step_PreInstall_Enabled");
      }
    }
    public Boolean Step_PreInstall_Enabled
    {
      get
      {
        // True when the kPreInstall bit is set in InstallState; its change event comes from
        // StepPropertyChanged.
        return Convert.ToBoolean(m_step.InstallState & InstallStep.InstallStateType.kPreInstall);
      }
    }

    #region IsAgreeChecked
    /// <summary>
    /// Starts checked, so installing is allowed as soon as a component is both selected and
    /// installable.
    /// </summary>
    bool m_bIsAgreeChecked = true;
    public bool IsAgreeChecked
    {
      get
      {
        return m_bIsAgreeChecked;
      }
      set
      {
        
          // With no equality check, both events are raised on every set, even for the same value.
          // IsAgreeEnabled is not raised because it does not read this flag.
          m_bIsAgreeChecked = value;
          OnPropertyChanged("IsAgreeChecked");
          OnPropertyChanged("IsInstallEnabled");
      }
    }

    #endregion

    #region IsAgreeEnabled
    public bool IsAgreeEnabled
    {
      get
      {
        // && binds tighter than ||, so this is true when at least one component is both selected
        // and installable. Example: ZALDELIX selected but not installable, and NLM selected and
        // installable, gives true.
        return m_bIsInstallZALDELIX && m_bIsInstallZALDELIXEnable || m_IsInstallNLM&& m_IsInstallNLMEnable;
      }
    }

    #endregion

    #region IsInstallZALDELIX
    bool m_bIsInstallZALDELIX;
    
    public bool IsInstallZALDELIX
    {
      get
      {
        return m_bIsInstallZALDELIX;
      }
      set
      {
        if (m_bIsInstallZALDELIX != value)
        {
          m_bIsInstallZALDELIX = value;
          OnPropertyChanged("IsInstallZALDELIX");
          // Raised here because both derived properties read this field.
          OnPropertyChanged("IsInstallEnabled");
          OnPropertyChanged("IsAgreeEnabled");
        }
      }
    }
    #endregion

    #region IsInstallNLM
    bool m_IsInstallNLM;
    public bool IsInstallNLM
    {
      get
      {
        return m_IsInstallNLM;
      }
      set
      {
        if (m_IsInstallNLM != value)
        {
          m_IsInstallNLM = value;
          OnPropertyChanged("IsInstallNLM");
          OnPropertyChanged("IsInstallEnabled");
          OnPropertyChanged("IsAgreeEnabled");
        }
      }
    }
    #endregion

    #region IsInstallNLMEnable
    bool m_IsInstallNLMEnable;
    public bool IsInstallNLMEnable
    {
      get
      {
        return m_IsInstallNLMEnable;
      }
      set
      {
        if (m_IsInstallNLMEnable != value)
        {
          m_IsInstallNLMEnable = value;
          OnPropertyChanged("IsInstallNLMEnable");
          OnPropertyChanged("IsInstallEnabled");
          OnPropertyChanged("IsAgreeEnabled");
        }
      }
    }
    #endregion

    #region IsInstallZALDELIXEnable
    bool m_bIsInstallZALDELIXEnable;
      
    public bool IsInstallZALDELIXEnable
    {
      get
      {
        return m_bIsInstallZALDELIXEnable;
      }
      set
      {
        if (m_bIsInstallZALDELIXEnable != value)
        {
          m_bIsInstallZALDELIXEnable = value;
          OnPropertyChanged("IsInstallZALDELIXEnable");
          OnPropertyChanged("IsInstallEnabled");
          OnPropertyChanged("IsAgreeEnabled");
        }
      }
    }
    #endregion

    #region DeployFG
    public Brush DeployBrush
    {
      get
      {
        return m_DeployFG;
      }
    }
    #endregion

    #region IsInstallEnabled
    public bool IsInstallEnabled
    {
      get
      {
        // Example: ZALDELIX selected and installable, NLM not selected, agreement checked gives true.
        // Unchecking the agreement gives false whatever the components are.
        return (m_bIsInstallZALDELIX&& m_bIsInstallZALDELIXEnable|| m_IsInstallNLM && m_IsInstallNLMEnable)&&IsAgreeChecked;
      }
    }
    #endregion
  }
}
