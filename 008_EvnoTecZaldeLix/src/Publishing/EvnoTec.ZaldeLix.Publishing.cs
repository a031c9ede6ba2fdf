/*
 * Read-only carriers for publishing data: a result from the publishing options dialog and three
 * event argument types. Each holds values supplied when it is built inside this assembly and
 * exposes them through getters only.
 */
using System;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;

namespace EvnoTec.ZaldeLix.Publishing
{
   /// <summary>
   /// Its fields are internal, so only this assembly fills them in. A default instance reports
   /// DialogResult.None and null DsdData and PlotConfig.
   /// </summary>
   public struct OptionsDialogResult
   {
      internal DialogResult m_DRdlgRes;
      internal EvnoTec.ZaldeLix.PlottingServices.DsdData m_DDdsdData;
      internal EvnoTec.ZaldeLix.PlottingServices.PlotConfig m_PCplotConfig;

      public System.Windows.Forms.DialogResult Status
      {
         get
         {
            return m_DRdlgRes;
         }
      }
      public EvnoTec.ZaldeLix.PlottingServices.DsdData DsdData
      {
         get
         {
            return m_DDdsdData;
         }
      }
      public EvnoTec.ZaldeLix.PlottingServices.PlotConfig PlotConfig
      {
         get
         {
            return m_PCplotConfig;
         }
      }
   }

   public class AboutToBeginBackgroundPublishingEventArgs : EventArgs
   {
      private EvnoTec.ZaldeLix.PlottingServices.DsdData m_DDdsddata;
      private bool m_Bjobwillpublishinbackground;
      private IntPtr m_IPublishBeforeJobInfo;

      /// <summary>
      /// Takes no ownership: it just reinterprets the stored IntPtr as the native before-job info
      /// pointer.
      /// </summary>
      private unsafe ZcPublishBeforeJobInfo* GetImpObj()
      {
         return (ZcPublishBeforeJobInfo*)((IntPtr)m_IPublishBeforeJobInfo).ToPointer();
      }
      internal AboutToBeginBackgroundPublishingEventArgs(EvnoTec.ZaldeLix.PlottingServices.DsdData dsddata, IntPtr publishBeforeJobInfo, bool jobwillpublishinbackground)
      {
         m_DDdsddata = dsddata;
         m_IPublishBeforeJobInfo = publishBeforeJobInfo;
         m_Bjobwillpublishinbackground = jobwillpublishinbackground;
      }
      /// <summary>
      /// The parameterless constructor leaves null DsdData, false and IntPtr.Zero.
      /// </summary>
      internal AboutToBeginBackgroundPublishingEventArgs(){}

      public EvnoTec.ZaldeLix.PlottingServices.DsdData DsdData
      {
         get
         {
            return m_DDdsddata;
         }
      }
      public bool JobWillPublishInBackground
      {
         get
         {
            return m_Bjobwillpublishinbackground;
         }
      }
   }

   public class AboutToBeginPublishingEventArgs : EventArgs
   {
      private EvnoTec.ZaldeLix.PlottingServices.DsdData m_DDdsddata;
      private bool m_Bjobwillpublishinbackground;
      private EvnoTec.ZaldeLix.PlottingServices.PlotLogger m_PLplotlogger;
      private IntPtr m_IPpPublishBeginJobInfo;

      private unsafe ZcPublishBeginJobInfo* GetImpObj()
      {
         return (ZcPublishBeginJobInfo*)((IntPtr)m_IPpPublishBeginJobInfo).ToPointer();
      }
      /// <summary>
      /// Arguments arrive as DsdData, job info, logger, background flag, which differs from the
      /// field declaration order.
      /// </summary>
      internal AboutToBeginPublishingEventArgs(EvnoTec.ZaldeLix.PlottingServices.DsdData dsddata, IntPtr publishBeginJobInfo, EvnoTec.ZaldeLix.PlottingServices.PlotLogger plotlogger, bool jobwillpublishinbackground)
      {
         m_DDdsddata = dsddata;
         m_PLplotlogger = plotlogger;
         m_Bjobwillpublishinbackground = jobwillpublishinbackground;
         m_IPpPublishBeginJobInfo = publishBeginJobInfo;
      }
      /// <summary>
      /// The parameterless constructor leaves every property null or false.
      /// </summary>
      internal AboutToBeginPublishingEventArgs() {}

      public EvnoTec.ZaldeLix.PlottingServices.DsdData DsdData
      {
         get
         {
            return m_DDdsddata;
         }
      }
      public bool JobWillPublishInBackground
      {
         get
         {
            return m_Bjobwillpublishinbackground;
         }
      }
      public EvnoTec.ZaldeLix.PlottingServices.PlotLogger PlotLogger
      {
         get
         {
            return m_PLplotlogger;
         }
      }
   }

   public class PublishEventArgs : EventArgs
   {
      private string m_Sdwffilename;
      private string m_Sdwfpassword;
      private bool m_Bismultisheetdwf;
      private string m_Stemporarydwffilename;

      /// <summary>
      /// The password comes before the file name. Both are strings, so swapping them still compiles
      /// and silently exchanges DwfPassword and DwfFileName.
      /// </summary>
      internal PublishEventArgs(string dwfpassword, string dwffilename, bool ismultisheetdwf, string temporarydwffilename)
      {
         m_Sdwfpassword = dwfpassword;
         m_Sdwffilename = dwffilename;
         m_Bismultisheetdwf = ismultisheetdwf;
         m_Stemporarydwffilename = temporarydwffilename;
      }
      internal PublishEventArgs() { }

      public string DwfFileName
      {
         get
         {
            return m_Sdwffilename;
         }
      }
      public string DwfPassword
      {
         get
         {
            return m_Sdwfpassword;
         }
      }
      public bool IsMultiSheetDwf
      {
         get
         {
            return m_Bismultisheetdwf;
         }
      }
      public string TemporaryDwfFileName
      {
         get
         {
            return m_Stemporarydwffilename;
         }
      }
   }
}
