/*
 * Exposes the result of the post-install step to data binding: which of the two components were
 * planned, whether each install succeeded, and the texts and icons that follow from these. It
 * listens to the shared InstallStep and, when its InstallState becomes kPostIntall, announces all
 * the result properties at once, so bindings re-read them together. The planned flags come from
 * the selections held in m_step.m_preInstall. The success flags are plain fields whose setters
 * raise no change event, so they need their final values before that state is reached.
 */
using System;
using System.ComponentModel;
using System.Media;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Media.Imaging;

namespace WpfUI
{
  public class Step_PostInstall : PropertyChangedNotifyBase
  {
    /// <summary>
    /// The step whose InstallState drives this object and whose m_preInstall supplies the component
    /// selections.
    /// </summary>
    InstallStep m_step;
    public Step_PostInstall(InstallStep step)
    {
      m_step = step;
      // The step's event keeps a reference to this object for as long as the step lives; a null
      // step throws here.
      m_step.PropertyChanged += new PropertyChangedEventHandler(StepPropertyChanged);
      // Starts with the active selector image; going through the property also raises its change
      // event.
      ImgUISelector = ZwRes.ZwResInstance.ImgUIActive;
    }
    public void StepPropertyChanged(object sender, PropertyChangedEventArgs args)
    {

      // Only InstallState changes matter; other property names raised by the step are ignored.
      if (args.PropertyName == "InstallState")
      {
        OnPropertyChanged("Step_PostInstall_Enabled");
        // Tested for equality, unlike the bit test in Step_PostInstall_Enabled, so the results are
        // announced only when the state is exactly kPostIntall.
        if (m_step.InstallState == InstallStep.InstallStateType.kPostIntall)
        {
          OnPropertyChanged("IsInstallZALDELIXSucceed");
          OnPropertyChanged("IsInstallNlmSucceed");
          OnPropertyChanged("ImgResult");
          OnPropertyChanged("ImgZALDELIXResult");
          OnPropertyChanged("ImgNLMResult");
          OnPropertyChanged("ZALDELIXResultText");
          OnPropertyChanged("NLMResultText");
          OnPropertyChanged("ResultText");
          OnPropertyChanged("IsConfigureZALDELIX");
          OnPropertyChanged("ShowExtendResult");
        }
      }
    }

    public BitmapImage ImgUISelector
    {
      get
      {
        return m_biUISelector;
      }
      set
      {
        m_biUISelector = value;
        OnPropertyChanged("ImgUISelector");

      }
    }
    public Boolean Step_PostInstall_Enabled
    {
      get
      {
        // True when the kPostIntall bit is set in InstallState, since Convert.ToBoolean turns any
        // nonzero enum value into true.
        return Convert.ToBoolean(m_step.InstallState & InstallStep.InstallStateType.kPostIntall);

      }
    }
    #region IsZALDELIXPlaned
    public bool IsZALDELIXPlaned
    {
      get
      {
        // A component counts as planned only when it is both selected and installable in the
        // pre-install step.
        return m_step.m_preInstall.IsInstallZALDELIX && m_step.m_preInstall.IsInstallZALDELIXEnable;
      }
    }
    #endregion
    #region IsNLMPlaned
    public bool IsNLMPlaned
    {
      get
      {
        return m_step.m_preInstall.IsInstallNLM && m_step.m_preInstall.IsInstallNLMEnable;
      }
    }
    #endregion
    #region IsInstallZALDELIXSucceed
    bool m_bIsInstallZALDELIXSucceed;
    
    public bool IsInstallZALDELIXSucceed
    {
      get
      {
        return m_bIsInstallZALDELIXSucceed;
      }
      set
      {
        // No change event is raised here; bindings see the new value only when StepPropertyChanged
        // announces it.
        if (m_bIsInstallZALDELIXSucceed != value)
        {
          m_bIsInstallZALDELIXSucceed = value;
        }
      }
    }
    #endregion

    #region IsInstallNlmSucceed
    bool m_IsInstallNlmSucceed;
    
    public bool IsInstallNlmSucceed
    {
      get
      {
        return m_IsInstallNlmSucceed;
      }
      set
      {
        // Like the ZALDELIX flag, this raises no event of its own.
        if (m_IsInstallNlmSucceed != value)
        {
          m_IsInstallNlmSucceed = value;
        }
      }
    }
    #endregion

    #region ZALDELIXResultText
    public string ZALDELIXResultText
    {
      get
      {
        return ZwRes.StrInstallZALDELIX;
      }
    }
    #endregion
  
    #region NLMResultText

    public string NLMResultText
    {
      get
      {
        return ZwRes.StrInstallNLM;
      }
    }
    #endregion
    #region ResultText

    public string ResultText
    {
      get
      {
        // A component that was not planned counts as a success. Example: ZALDELIX succeeded and NLM
        // was not planned gives the success text. ZALDELIX succeeded and a planned NLM failed gives
        // the fail text.
        return (IsInstallZALDELIXSucceed || (!IsZALDELIXPlaned))
              && (IsInstallNlmSucceed || (!IsNLMPlaned)) 
              ? ZwRes.StrInstallSucceed : ZwRes.StrInstallFail;
      }
    }
    #endregion

    #region IsLaunchZALDELIX
    /// <summary>
    /// Defaults to true until it is set to false.
    /// </summary>
    bool m_IsLaunchZALDELIX = true;
    public bool IsLaunchZALDELIX
    {
      get
      {
        return m_IsLaunchZALDELIX;
      }
      set
      {
        if (m_IsLaunchZALDELIX != value)
        {
          m_IsLaunchZALDELIX = value;
          OnPropertyChanged("IsLaunchZALDELIX");
        }
      }
    }
    #endregion

    #region Image
    public BitmapImage ImgZALDELIXResult
    {
      get
      {
        // Depends only on the success flag, not on whether ZALDELIX was planned.
        return IsInstallZALDELIXSucceed? ZwRes.ZwResInstance.ImgIconCompleteSuccess: ZwRes.ZwResInstance.ImgIconCompleteFail;
      }
    }


    public BitmapImage ImgNLMResult
    {
      get
      {
        return IsInstallNlmSucceed ?ZwRes.ZwResInstance.ImgIconCompleteSuccess: ZwRes.ZwResInstance.ImgIconCompleteFail;
      }
    }

    public BitmapImage ImgResult
    {
      get
      {
        // If ZALDELIX is planned and NLM succeeded or was not planned, the ZALDELIX result decides. If a
        // planned NLM failed, a ZALDELIX success shows a warning. If only NLM is planned, the NLM
        // result decides.
        if(IsZALDELIXPlaned
          &&((IsNLMPlaned&&IsInstallNlmSucceed)
              ||!IsNLMPlaned)
          )
        {
          return(IsInstallZALDELIXSucceed)? ZwRes.ZwResInstance.ImgIconCompleteSuccess: ZwRes.ZwResInstance.ImgIconCompleteFail;
        }
        if(IsZALDELIXPlaned
          &&(IsNLMPlaned&&!IsInstallNlmSucceed)
          )
        {
          // Both components are planned and NLM failed; a failed ZALDELIX still gives the fail
          // icon here.
          return(IsInstallZALDELIXSucceed)? ZwRes.ZwResInstance.ImgIconCompleteWarning: ZwRes.ZwResInstance.ImgIconCompleteFail;
        }
        if(!IsZALDELIXPlaned
          &&(IsNLMPlaned)
          )
        {
          return(IsInstallNlmSucceed)? ZwRes.ZwResInstance.ImgIconCompleteSuccess: ZwRes.ZwResInstance.ImgIconCompleteFail;
        }
        // Reached only when neither component is planned, because every planned case returns
        // above, so this shows the fail icon.
        return ZwRes.ZwResInstance.ImgIconCompleteFail;
      }
    }
    #endregion

    #region IsRibbonStyle
    /// <summary>
    /// Read once when the object is built; the setter can change it later without rereading
    /// ZwRes.StrUI.
    /// </summary>
    bool m_IsRibbonStyle = ZwRes.StrUI.Equals("Ribbon");

    #endregion
    public bool IsRibbonStyle
    {
      get
      {
        return m_IsRibbonStyle;
      }
      set
      {
        if (m_IsRibbonStyle != value)
        {
          m_IsRibbonStyle = value;
          OnPropertyChanged("IsRibbonStyle");
        }
      }
    }
    #region IsConfigureZALDELIX
    public bool IsConfigureZALDELIX
    {
      // Checks the selection only, not IsInstallZALDELIXEnable, unlike IsZALDELIXPlaned.
      get     
        { return m_step.m_preInstall.IsInstallZALDELIX&&IsInstallZALDELIXSucceed; }

    }
    #endregion

    #region ShowExtendResult

    public bool ShowExtendResult
    {
      get
      {
        // True only when both components are planned; if either one is not, the extended result is
        // hidden.
        if(!IsNLMPlaned ||!IsZALDELIXPlaned)
          return false;
        return true;
      }
    }
    #endregion
    /// <summary>
    /// Backing field for ImgUISelector, filled by the constructor.
    /// </summary>
    BitmapImage m_biUISelector;
  }
}
